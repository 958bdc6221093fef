Namespace Px
    ''' <summary>
    ''' Base RFID tag class 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class RFIDTag
        ''' <summary>
        ''' UID bytes as received; ToString shows them in reverse order.
        ''' </summary>
        Private mUID() As Byte
        Private mTagIDString As String = ""
        Private mTagType As TagType
        Private mFirstRead As DateTime
        Private mLastRead As DateTime
        Public ReadOnly Property FirstRead() As DateTime
            Get
                Return mFirstRead
            End Get
        End Property
        Public Property LastRead() As DateTime
            Get
                Return mLastRead
            End Get
            Set(ByVal value As DateTime)
                mLastRead = value
            End Set
        End Property
        Public ReadOnly Property RFTagType() As TagType
            Get
                Return mTagType
            End Get
        End Property
        ''' <summary>
        ''' The getter hands out a copy, so callers cannot change the stored UID through it. It
        ''' returns Nothing when no UID has been set.
        ''' </summary>
        Public Property UIDByteArray() As Byte()
            Get
                'if somehow we don't have a uid just return nothing
                If mUID Is Nothing Then Return Nothing

                'copy the uid in case stuff messes with it
                Dim UID() As Byte
                ReDim UID(0 To mUID.Length - 1)
                Array.Copy(mUID, 0, UID, 0, mUID.Length)

                Return UID
            End Get
            Set(ByVal value As Byte())
                'if the value is nothing do nothing
                If value Is Nothing Then Exit Property

                'copy array
                ReDim Preserve mUID(0 To value.Length - 1)
                Array.Copy(value, 0, mUID, 0, value.Length)
            End Set
        End Property

        ''' <summary>
        ''' Returns a default tag
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates a new tag with the given UID
        ''' </summary>
        ''' <param name="tagID">UID of tag</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal tagID() As Byte, ByVal protocol As TagType)
            'create new tag
            If tagID Is Nothing Then Exit Sub
            ' Reached only for a non-Nothing tagID. Otherwise both read times stay at
            ' DateTime.MinValue and ToString returns an empty string.
            mFirstRead = DateTime.Now
            mLastRead = DateTime.Now

            ' The tag keeps its own copy, so the caller may reuse its buffer.
            ReDim mUID(0 To tagID.Length - 1)
            Array.Copy(tagID, 0, mUID, 0, tagID.Length)

            mTagType = protocol

        End Sub

        ''' <summary>
        ''' Returns the UID as a string in Little endian format
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' Bytes 01 02 0A give "0A0201": uppercase hex, reversed, with no separators.
            If mUID Is Nothing Then Return String.Empty

            'copy the uid in case stuff messes with it
            Dim UID() As Byte
            ReDim UID(0 To mUID.Length - 1)
            Array.Copy(mUID, 0, UID, 0, mUID.Length)

            'reverse byte array
            Array.Reverse(UID)

            'return in standard HEX little endian format (for filtering)
            Return BitConverter.ToString(UID).Replace("-", "")
        End Function
        ''' <summary>
        ''' Sets the lastread date
        ''' </summary>
        Public Sub ReRead(ByVal lastread As DateTime)
            ' Same effect as setting LastRead. FirstRead never changes after construction.
            mLastRead = lastread
        End Sub
    End Class
End Namespace
