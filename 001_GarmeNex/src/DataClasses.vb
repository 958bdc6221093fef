' Holds in-memory records for tools and for tool activity entries, built from database rows, a
' machine-vision detection or plain values. ToolRecord maps columns onto its fields by
' case-insensitive name and puts 01/01/1900 in place of blank or unparsable dates. It then asks
' DBMgr for the tool's photo paths, and its photo can be kept as bytes and turned into an Image on
' demand. ActivityRecord reads a fixed set of named columns and attaches the ToolRecord it refers
' to, fetched through DBMgr. Conversion errors in both classes are logged or shown rather than
' thrown, so a caller can get a partly filled record.
Option Infer On

Imports System.IO
Imports System.Environment
Imports NapexCommon
Imports NapexCommon.Utilities
Imports RenleTro.Logger

''' <summary>
''' Public fields are filled by whichever constructor is used. A field the chosen source does not
''' supply keeps its default: Nothing, 0, False or DateTime.MinValue.
''' </summary>
Public Class ToolRecord
    Public ToolId As String
    Public TagID As String
    Public CurrentWorkGroup As String
    Public CurrentZone As String
    Public Quantity As Integer
    Public LastUser As EmployeeRecord
    Public LastSeenDateTime As DateTime
    Public Inspected As Boolean
    Public Lanyard As Boolean
    Public UTCNumber As String
    Public Description As String
    Public SerialNumber As String
    Public CatID As String
    Public MFRName As String
    Public MFRPart As String
    Public LastCalDate As DateTime
    Public CalDueDate As DateTime
    Public InServiceDate As DateTime
    Public OutServiceDate As DateTime
    Public MaxComRating As String
    Public MaxComCategory As String
    Public SAMMId As String
    Public SAMMStatus As String
    Public ShelfLife As String
    Public ToolStatus As ToolStatusEnum
    Public Remarks As String
    ''' <summary>
    ''' Paths here are relative to My.Settings.PhotoStorageLocation, and GetImage indexes into this
    ''' list.
    ''' </summary>
    Public PhotoFilePaths As List(Of String)
    Public PhotoBytes() As Byte
    Private _PhotoImage As Image

    ''' <summary>
    ''' The numeric values matter. A record whose status is never assigned holds 0, which reads as
    ''' CheckedOut; only a STATUS column matching none of the names yields UnKnown.
    ''' </summary>
    Public Enum ToolStatusEnum
        CheckedOut = 0
        CheckedIn = 1
        Consumed = 2
        Removed = 3
        Installed = 4
        UnKnown = 5
    End Enum

    Public Sub New()
    End Sub

    Public Sub New(ToolId As String, Description As String)
        Me.ToolId = ToolId
        Me.Description = Description
    End Sub

    ''' <summary>
    ''' Builds a record for an item seen by machine vision, taking zone and work group from Globals.
    ''' The tool ID equals the tag ID: a toolID of 42 gives both TagID and ToolId "MV_42". An
    ''' exception is logged and leaves the fields set so far.
    ''' </summary>
    Public Sub New(MVT As Newton.ToolObject)
        Try
            CurrentWorkGroup = Globals.CurrentWorkGroup
            CurrentZone = Globals.CurrentZone
            Description = "Object Identified via Machine Vision"
            TagID = "MV_" & MVT.toolID.ToString
            ToolId = TagID
            ' PhotoBytes stays Nothing when the detection carries no image, so PhotoImage then
            ' returns Nothing.
            If MVT.toolImage IsNot Nothing Then
                PhotoBytes = MVT.toolImage
            End If
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.ERROR, "Error creating new ToolRecord from MachineVision Item:  ", ex.Message)
        End Try
    End Sub


    Public Sub New(oDR As DataRow)
        PopulateItems(oDR)
    End Sub

    ''' <summary>
    ''' Each column of the row's table is matched by upper-cased name, so column case does not
    ''' matter and unlisted columns are ignored. A listed column that the table lacks leaves its
    ''' field at the default. DBNull values become empty strings through ToString. After the loop
    ''' the method fills LastUser and fetches PhotoFilePaths through DBMgr.GetPhotosForTool, using
    ''' the ToolId just read.
    ''' </summary>
    Private Sub PopulateItems(oDR As DataRow)
        Dim dc As DataColumn
        Dim tmpstr As String
        Try
            For Each dc In oDR.Table.Columns
                tmpstr = dc.ColumnName.ToUpper
                If tmpstr = "UTCNUMBER" Then
                    UTCNumber = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "DESCRIPTION" Then
                    Description = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "QUANTITY" Then
                    ' CInt of an empty or non-numeric value throws and jumps to the Catch below.
                    ' That leaves every later column, LastUser and PhotoFilePaths unset.
                    Quantity = CInt(oDR(dc.ColumnName).ToString & "")
                ElseIf tmpstr = "LASTACTIVITYDATETIME" Then
                    If IsDate(oDR(dc.ColumnName).ToString) Then
                        LastSeenDateTime = CDate(oDR(dc.ColumnName).ToString & "")
                    Else
                        LastSeenDateTime = "01/01/1900"
                    End If
                ElseIf tmpstr = "CURRENTZONE" Then
                    CurrentZone = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "CURRENTWORKGROUP" Then
                    CurrentWorkGroup = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "INSPECTED" Then
                    Inspected = anythingToBoolean(oDR(dc.ColumnName).ToString & "")
                ElseIf tmpstr = "LANYARD" Then
                    Lanyard = anythingToBoolean(oDR(dc.ColumnName).ToString & "")
                ElseIf tmpstr = "STATUS" Then
                    ' Status text is compared upper-cased, so "checkedIn" maps to CheckedIn. Any
                    ' other text, including an empty value, gives UnKnown.
                    Select Case oDR(dc.ColumnName).ToString.ToUpper
                        Case "CONSUMED"
                            ToolStatus = ToolStatusEnum.Consumed
                        Case "CHECKEDIN"
                            ToolStatus = ToolStatusEnum.CheckedIn
                        Case "CHECKEDOUT"
                            ToolStatus = ToolStatusEnum.CheckedOut
                        Case "INSTALLED"
                            ToolStatus = ToolStatusEnum.Installed
                        Case "REMOVED"
                            ToolStatus = ToolStatusEnum.Removed
                        Case Else
                            ToolStatus = ToolStatusEnum.UnKnown
                    End Select
                ElseIf tmpstr = "TOOLID" Then
                    ToolId = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "TAGID" Then
                    TagID = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "SERIALNUMBER" Then
                    SerialNumber = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "CATID" Then
                    CatID = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "MFRNAME" Then
                    MFRName = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "MFRPART" Then
                    MFRPart = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "LASTCALDATE" Then
                    If oDR(dc.ColumnName).ToString = "" Then
                        LastCalDate = "01/01/1900"
                    Else
                        If IsDate(oDR(dc.ColumnName).ToString) Then
                            LastCalDate = CDate(oDR(dc.ColumnName).ToString & "")
                        Else
                            LastCalDate = "01/01/1900"
                        End If
                    End If
                ElseIf tmpstr = "NEXTCALDATE" Then
                    If oDR(dc.ColumnName).ToString = "" Then
                        CalDueDate = "01/01/1900"
                    Else
                        If IsDate(oDR(dc.ColumnName).ToString) Then
                            CalDueDate = CDate(oDR(dc.ColumnName).ToString & "")
                        Else
                            CalDueDate = "01/01/1900"
                        End If
                    End If
                ElseIf tmpstr = "INSERVICEDATE" Then
                    If oDR(dc.ColumnName).ToString = "" Then
                        InServiceDate = "01/01/1900"
                    Else
                        If IsDate(oDR(dc.ColumnName).ToString) Then
                            InServiceDate = CDate(oDR(dc.ColumnName).ToString & "")
                        Else
                            InServiceDate = "01/01/1900"
                        End If
                    End If
                ElseIf tmpstr = "OUTSERVICEDATE" Then
                    If oDR(dc.ColumnName).ToString = "" Then
                        OutServiceDate = "01/01/1900"
                    Else
                        If IsDate(oDR(dc.ColumnName).ToString) Then
                            OutServiceDate = CDate(oDR(dc.ColumnName).ToString & "")
                        Else
                            OutServiceDate = "01/01/1900"
                        End If
                    End If
                ElseIf tmpstr = "MAXCOMRATING" Then
                    MaxComRating = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "MAXCOMCATEGORY" Then
                    MaxComCategory = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "SAMMID" Then
                    SAMMId = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "SAMM_STATUS" Then
                    SAMMStatus = oDR(dc.ColumnName).ToString & ""
                ElseIf tmpstr = "SHELFLIFE" Then
                    ShelfLife = oDR(dc.ColumnName).ToString & ""
                End If
            Next

            ' This column is read by exact name outside the loop, so a table without
            ' CurrentEmployeeID throws here and the Catch logs it. An empty ID gives an employee
            ' whose names, tag and ID are all "UnKnown"; otherwise the EmployeeRecord is built
            ' from the ID.
            If oDR("CurrentEmployeeID").ToString = "" Then
                LastUser = New EmployeeRecord
                LastUser.FirstName = "UnKnown"
                LastUser.LastName = "UnKnown"
                LastUser.TagID = "UnKnown"
                LastUser.EmployeeId = "UnKnown"
            Else
                LastUser = New EmployeeRecord(oDR("CurrentEmployeeID").ToString)
            End If

            ' lookup photos
            PhotoFilePaths = DBMgr.GetPhotosForTool(ToolId)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.WARNING, "Globals: Exception in DBManager.LookupToolByUTC: {0}", ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Opens the file formed by plain concatenation of PhotoStorageLocation and the relative path,
    ''' so one of the two must supply the separator. An index out of range, a Nothing list or a
    ''' missing file is logged, and Nothing is returned.
    ''' </summary>
    Public Function GetImage(ImageNumber As Integer) As Image
        Dim memstream As MemoryStream = Nothing
        GetImage = Nothing
        Try
            GetImage = New Bitmap(My.Settings.PhotoStorageLocation & PhotoFilePaths(ImageNumber))
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.ERROR, "Error in 'GetImage':  " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' XmlIgnore keeps the image out of XML serialization. Each Get decodes a new Image from
    ''' PhotoBytes, which Set fills with the image as PNG.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore>
    Public Property PhotoImage As Image
        Get
            Dim imgstream As MemoryStream
            Dim oImage As Image = Nothing

            ' make an image from the bytes
            Try
                If PhotoBytes IsNot Nothing Then
                    ' The stream is not disposed, because Image.FromStream needs its stream open
                    ' for the lifetime of the image.
                    imgstream = New MemoryStream(PhotoBytes)
                    oImage = Image.FromStream(imgstream)
                End If
            Catch ex As Exception
                ' Bytes that do not form a valid image are logged, and the getter returns Nothing.
                AppLogger.LogMsgUncond(LogLevel.ERROR, "Couldn't convert photobytes to image", ex.Message)
            End Try

            Return oImage
        End Get
        Set(value As Image)
            _PhotoImage = value
            PhotoBytes = ImageToBytes(value)
        End Set
    End Property

    ''' <summary>
    ''' Returns sixteen display strings in fixed order, from ToolId through UTCNumber. Dates use the
    ''' current culture's short date format, so the 1900 fallback shows as an ordinary-looking date.
    ''' </summary>
    Public ReadOnly Property Items() As String()
        Get
            Items = New String() {ToolId, Description, SerialNumber, CatID, MFRName, MFRPart, LastCalDate.ToShortDateString, CalDueDate.ToShortDateString, InServiceDate.ToShortDateString, OutServiceDate.ToShortDateString, MaxComRating, MaxComCategory, SAMMId, SAMMStatus, ShelfLife, UTCNumber}
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Produces text such as "{ T1, Wrench, ... }" with Items joined by comma and space.
        ' Nothing entries appear as empty text.
        Return "{ " + String.Join(", ", Me.Items) + " }"
    End Function
End Class

''' <summary>
''' Records one logged tool action and attaches the referenced ToolRecord.
''' </summary>
Public Class ActivityRecord
    Public EntryID As Integer
    Public CartId As String
    Public Zone As String
    Public ActionCode As Char
    Public EmployeeId As String
    Public LastName As String
    Public FirstName As String
    Public WorkGroup As String
    Public Timestamp As DateTime
    Public TagID As String
    Public ToolId As String
    Public Remarks As String
    Public Disposition As Integer
    Public Inspected As Boolean
    Public Lanyard As Boolean
    Public Quantity As Integer
    Public ToolRec As ToolRecord
    Public DateIN As DateTime
    Public DateOut As DateTime

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Looks up the tool by tag ID. A failure is shown in a message box rather than thrown, leaving
    ''' ToolRec as Nothing.
    ''' </summary>
    Public Sub New(TID As String)
        Try
            TagID = TID
            ToolRec = DBMgr.LookUpToolByTagID(TID)
        Catch ex As Exception
            MsgBox("Error creating new FENROZA Activity record:  " & Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    Public Sub New(ToolRec As ToolRecord)
        Me.ToolRec = ToolRec
    End Sub


    Public Sub New(oDR As DataRow)
        Try
            PopulateFields(oDR)
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.ERROR, Utilities.getFullErrorMessage(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Columns are read by exact name in order. A missing column, or a value that fails CInt, CChar
    ''' or CDate, throws and is logged by the Catch here. That leaves the field and all later ones
    ''' unset, including ToolRec. CartId comes from the StationID column.
    ''' </summary>
    Private Sub PopulateFields(oDR As DataRow)
        Try
            EntryID = CInt(oDR("EntryID").ToString)
            CartId = oDR("StationID").ToString
            Zone = oDR("Zone").ToString
            ActionCode = CChar(oDR("ActionCode").ToString)
            EmployeeId = oDR("EmployeeID").ToString
            FirstName = oDR("FirstName").ToString
            LastName = oDR("LastName").ToString
            WorkGroup = oDR("WorkGroup").ToString
            Timestamp = CDate(oDR("TimeStamp").ToString)
            ToolId = oDR("ToolID").ToString
            TagID = oDR("TagID").ToString
            Remarks = oDR("Remarks").ToString
            Inspected = anythingToBoolean(oDR("Inspected"))
            Lanyard = anythingToBoolean(oDR("Lanyard"))
            ' Quantity converts the raw value without ToString, so a DBNull here throws.
            Quantity = CInt(oDR("Quantity"))
            Disposition = CInt(oDR("Disposition").ToString)
            DateIN = CDate(oDR("DateIN").ToString)
            DateOut = CDate(oDR("DateOUT").ToString)

            ' pull in the tool record referenced
            ToolRec = DBMgr.LookupToolByToolID(ToolId)
            ' When no tool has this ID, a minimal ToolRecord carrying the ID and a not-found
            ' description keeps ToolRec non-null.
            If ToolRec Is Nothing Then
                ToolRec = New ToolRecord
                ToolRec.ToolId = ToolId
                ToolRec.Description = "Item not found in database"
            End If

        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.ERROR, Utilities.getFullErrorMessage(ex))
        End Try
    End Sub


End Class
