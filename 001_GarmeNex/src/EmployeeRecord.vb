' Holds one employee's identity, badge tag, badge photo, minutes in zone and current zone and work
' group. A record is built empty, from explicit values, or from an id looked up through DBMgr,
' where a failed lookup sets every identity field to "UnKnown". The photo is stored as
' BadgePhotoBytes: setting BadgePhotoImage converts the image to bytes, and reading it rebuilds an
' image from those bytes. The read-only properties join the name fields into display strings.
Imports RenleTro.Logger

Public Class EmployeeRecord
    Public Enum EmployeeBadgeType
        RFID
        BARCODE
    End Enum

    Public EmployeeId As String
    Public LastName As String
    Public FirstName As String
    Public TagID As String
    Public BadgePhotoBytes As Byte()
    Private _BadgePhotoImage As Image
    Public MinutesInZone As Integer
    Public CurrentZone As String = ""
    Public CurrentWorkGroup As String = ""
    Public Sub New()
        ' purposely do nothing
    End Sub


    'Overload
    Public Sub New(ByVal EmployeeID As String)

        ' The lookup is given a scratch record. When it succeeds, name and tag are copied from
        ' that record, while EmployeeId keeps the id passed in.
        Dim ER As New EmployeeRecord
        If DBMgr.LookupEmployeeById(EmployeeID, ER, True) = False Then
            FirstName = "UnKnown"
            LastName = "UnKnown"
            TagID = "UnKnown"
            EmployeeId = "UnKnown"
        Else
            Me.EmployeeId = EmployeeID
            Me.FirstName = ER.FirstName
            Me.LastName = ER.LastName
            Me.TagID = ER.TagID
        End If
    End Sub
    'Overload
    Public Sub New(ByVal EmployeeId As String, ByVal LastName As String, ByVal FirstName As String, ByVal TagID As String)
        Me.EmployeeId = EmployeeId
        Me.LastName = LastName
        Me.FirstName = FirstName
        Me.TagID = TagID
    End Sub
    ''' <summary>
    ''' The photo is serialized only through BadgePhotoBytes, which Set fills with the image as PNG.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> _
    Public Property BadgePhotoImage() As Image
        Get
            ' If bytes exists convert
            Dim retVal As Image = Nothing
            Try
                ' Each read decodes BadgePhotoBytes again, so every access returns a new Image.
                ' With no bytes, the result is Nothing.
                If Me.BadgePhotoBytes IsNot Nothing Then
                    Dim MemStream As New IO.MemoryStream(Me.BadgePhotoBytes)

                    retVal = Bitmap.FromStream(MemStream)
                End If
            Catch ex As Exception
                ' A decoding failure is logged, and the getter returns Nothing instead of
                ' throwing.
                AppLogger.LogMsgUncond(LogLevel.ERROR, "Couldn't convert photobytes to image", ex.Message)
            End Try
            Return retVal
        End Get
        Set(ByVal value As Image)
            _BadgePhotoImage = value
            Me.BadgePhotoBytes = ImageToBytes(value)
        End Set
    End Property


#Region "Properties"
    Public ReadOnly Property FullName() As String
        Get
            Return Me.FirstName & " " & Me.LastName
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            ' Example: FirstName "Ann" and LastName "Lee" give "Lee, Ann", while FullName and
            ' ToString give "Ann Lee".
            Return Me.LastName & ", " & Me.FirstName
        End Get
    End Property
    Public ReadOnly Property Items() As String()
        Get
            ' The declared upper bound is 2, so the array holds three entries in a fixed order:
            ' id, last name, first name.
            Dim strAryRetVal(2) As String


            strAryRetVal(0) = Me.EmployeeId
            strAryRetVal(1) = Me.LastName
            strAryRetVal(2) = Me.FirstName
            Return strAryRetVal


        End Get
    End Property

#End Region

#Region "Public Methods"
    Public Overrides Function ToString() As String

        Return Me.FirstName & " " & Me.LastName


    End Function
#End Region
End Class
