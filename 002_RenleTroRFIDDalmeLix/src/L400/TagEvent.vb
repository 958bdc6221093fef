' Holds one tag event reported by the reader: event type, timestamp, channel, tag type, signal,
' info word and data bytes. The tag data is copied in by SetTagData and copied out by GetTagData.
' DecodeTagId and DecodeTagData render the bytes as text depending on the tag type, and ToString
' returns the ID form.
Namespace L400

Public Class TagEvent

    '#### Private Class Variables ####
    Private mEventType As TagEventType
    Private mTimeStamp As ULong
    Private mChannel As Byte
    Private mTagType As TagType
    Private mTagSignal As Byte
    Private mTagInfo As UShort
    Private mTagData As Byte()

    Public Overrides Function ToString() As String
        Return DecodeTagId()
    End Function

    '#### Public Properties ####
    Public Property EventType() As TagEventType
        Get
            Return mEventType
        End Get
        Set(ByVal value As TagEventType)
            mEventType = value
        End Set
    End Property

    Public Property TimeStamp() As ULong
        Get
            Return mTimeStamp
        End Get
        Set(ByVal value As ULong)
            mTimeStamp = value
        End Set
    End Property

    ''' <summary>
    ''' Treats mTimeStamp as milliseconds after midnight on 1980-01-01. For example, 86,400,000
    ''' gives 1980-01-02 00:00.
    ''' </summary>
    Public ReadOnly Property TimeStampAsDate() As DateTime
        Get
            Dim DateZero As New DateTime(1980, 1, 1)
            With DateZero
                Return .AddMilliseconds(mTimeStamp)
            End With
        End Get
    End Property

    Public Property Channel() As Byte
        Get
            Return mChannel
        End Get
        Set(ByVal value As Byte)
            mChannel = value
        End Set
    End Property

    Public Property TagType() As TagType
        Get
            Return mTagType
        End Get
        Set(ByVal value As TagType)
            mTagType = value
        End Set
    End Property

    Public Property TagSignal() As Byte
        Get
            Return mTagSignal
        End Get
        Set(ByVal value As Byte)
            mTagSignal = value
        End Set
    End Property

    ''' <summary>
    ''' Divides by 100 as a Double, and "P0" multiplies back by 100 with no decimals. For example,
    ''' 75 becomes 0.75, shown as 75% with culture-specific spacing, and values above 100 show over
    ''' 100%.
    ''' </summary>
    Public ReadOnly Property TagSignalAsPercentage() As String
        Get
            Return (mTagSignal / 100).ToString("P0")
        End Get
    End Property

    Public Property TagInfo() As UShort
        Get
            Return mTagInfo
        End Get
        Set(ByVal value As UShort)
            mTagInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the internal array itself, so changing its bytes changes this event. Use GetTagData
    ''' for a separate copy.
    ''' </summary>
    Public ReadOnly Property TagData() As Byte()
        Get
            Return mTagData
        End Get
    End Property


    '#### Constructors ####
    Public Sub New()

    End Sub

    ''' <summary>
    ''' SetTagData takes its own copy of the source bytes, so the two events do not share data.
    ''' Value must have non-Nothing TagData, or this throws.
    ''' </summary>
    Public Sub New(ByVal Value As TagEvent)
        mChannel = Value.Channel
        mTimeStamp = Value.TimeStamp
        mEventType = Value.EventType
        mTagType = Value.TagType
        mTagInfo = Value.TagInfo
        mTagSignal = Value.TagSignal

        SetTagData(Value.TagData)
    End Sub


    '#### Public Methods ####
    Public Sub GetTagData(ByRef TagData As Byte())
        ' Replaces the caller's array through ByRef with a fresh copy. This throws if no data was
        ' ever set, because the parameterless constructor leaves mTagData as Nothing.
        ReDim TagData(mTagData.Length - 1)
        System.Array.Copy(mTagData, TagData, mTagData.Length)
    End Sub

    Public Sub SetTagData(ByVal TagData As Byte())
        ReDim mTagData(TagData.Length - 1)
        System.Array.Copy(TagData, mTagData, TagData.Length)
    End Sub

    ''' <summary>
    ''' ISO15693 and C270 tags give the bytes as uppercase hex with the dashes removed, so
    ''' {&amp;HE0, &amp;H04} becomes "E004". Any other tag type gives "".
    ''' </summary>
    Public Function DecodeTagId() As String
        Select Case mTagType
            Case TagType.ISO15693, TagType.C270
                Return BitConverter.ToString(mTagData).Replace("-", "")
        End Select

        Return ""
    End Function

    Public Function DecodeTagData() As String
        Select Case mTagType
            Case TagType.C370
                ' For C370 tags, skips the first 8 bytes and decodes the rest as ASCII. Data
                ' shorter than 8 bytes makes the negative count throw.
                Return System.Text.Encoding.ASCII.GetString(mTagData, 8, mTagData.Length - 8)
        End Select
        Return ""
    End Function

End Class
End Namespace
