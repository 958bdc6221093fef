Imports RenleTro.RFID.DalmeLix.NT
Imports RenleTro.RFID.DalmeLix.NT.Details
Imports RenleTro.RFID.DalmeLix.NT.Details.Memory
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports RenleTro.RFID.DalmeLix
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Public Module Globals
    Public IsReadOnly As Boolean
    Public VideoCam As WebCam
    Public UseCamera As Boolean = My.Settings.UseCamera

    Public CurrentState As AppState
    Public CurrentWorkGroup As String
    Public CurrentZone As String
    Public CartID As String

    Public DBMgr As DBControl

    Public AllZones As List(Of String)
    Public AllWorkGroups As List(Of String)
    Public AllRemarks As List(Of String)

    Public CurrentUsers As List(Of EmployeeRecord)
    Public CurrentUserCheckingInOut As EmployeeRecord

    Public mAsyncManager As MellelioCommon.ActiveSyncManager

    Public WithEvents ReadBadge As frmReadBadge

    Public Enum AppState As Integer
        EmployeeBadge
        CheckIn
        CheckOut
        InitializeTags
        DecommissionTags
        IDLE
    End Enum

    Public ToolTypes As System.Windows.Forms.AutoCompleteStringCollection

    Public MessageTimeOut As Integer
    Public PhotoTimeOut As Integer

    ''' <summary>
    ''' The image as PNG bytes, the form the records keep their photos in; Nothing for no image.
    ''' </summary>
    Public Function ImageToBytes(ByVal Img As Image) As Byte()
        If Img Is Nothing Then Return Nothing
        Using Stream As New MemoryStream
            Img.Save(Stream, ImageFormat.Png)
            Return Stream.ToArray()
        End Using
    End Function

    ''' <summary> 
    ''' Generate md5 hash of the string 
    ''' </summary> 
    ''' <param name="source"> String to be hashed </param> 
    ''' <returns>32 character hex string</returns> 
    Public Function GenerateMD5Hash(ByVal source As String) As String

        Try

            Dim ByteSourceText As [Byte]()

            'Instantiate an MD5 Provider object 
            Dim Md5Provider As New MD5CryptoServiceProvider()

            'Retrieve a byte array based on the UTF-8 encoding of the source text 
            ByteSourceText = Encoding.UTF8.GetBytes(source)

            'Compute the hash value from the source 
            Dim ByteHash As [Byte]() = Md5Provider.ComputeHash(ByteSourceText)

            'And then convert it to a string 
            Return ByteArrayToString(ByteHash)

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary> 
    ''' Write an array of bytes out to a string in hex format 
    ''' </summary> 
    ''' <param name="arrInput">the array to convert</param> 
    ''' <returns>string in hex format</returns> 
    Private Function ByteArrayToString(ByVal arrInput() As Byte) As String

        ' Each byte takes two hex characters, so an MD5 hash of 16 bytes gives 32 characters.
        Dim sb As New System.Text.StringBuilder(arrInput.Length * 2)

        For i As Integer = 0 To arrInput.Length - 1
            sb.Append(arrInput(i).ToString("X2"))
        Next

        ' "X2" gives uppercase, so the result is lowered; byte 0xAB becomes "AB" and then "ab".
        Return sb.ToString().ToLower()

    End Function

End Module

Public Class HttpClass
    Enum HTTPMethod As Short
        HTTP_GET
        HTTP_POST
    End Enum

    Function Send(ByVal URL As String, Optional ByVal PostData As String = "", _
                  Optional ByVal Method As HTTPMethod = HTTPMethod.HTTP_GET, _
                  Optional ByVal ContentType As String = "") As String
        Dim lxRequest As System.Net.WebRequest
        Dim lxResponse As System.Net.WebResponse
        Dim lxReader As System.IO.StreamReader = Nothing
        Dim lxWriter As System.IO.StreamWriter = Nothing
        Dim lxReply As String

        lxRequest = System.Net.WebRequest.Create(URL)
        ' This strips the "HTTP_" prefix from the enum name, so HTTP_GET becomes "GET" and
        ' HTTP_POST becomes "POST".
        lxRequest.Method = Method.ToString().Substring(5)

        ' The form-urlencoded default applies only to a POST that has data and no caller-supplied
        ' type.
        If Method = HTTPMethod.HTTP_POST AndAlso PostData <> "" AndAlso ContentType = "" Then
            ContentType = "application/x-www-form-urlencoded"
        End If

        ' The length counts the bytes that the writer below sends, in UTF-8.
        If ContentType <> "" Then
            lxRequest.ContentType = ContentType
            lxRequest.ContentLength = System.Text.Encoding.UTF8.GetByteCount(PostData)
        End If

        ' Closing the writer closes the request stream, which must happen before GetResponse is
        ' called.
        If Method = HTTPMethod.HTTP_POST Then        'Send POST data
            Try
                lxWriter = New IO.StreamWriter(lxRequest.GetRequestStream())
                lxWriter.Write(PostData)
            Catch ex As Exception
                Throw ex
            Finally
                If lxWriter IsNot Nothing Then lxWriter.Close()
            End Try
        End If

        Try  'get the response
            lxResponse = lxRequest.GetResponse()
            lxReader = New System.IO.StreamReader(lxResponse.GetResponseStream())
            lxReply = lxReader.ReadToEnd()
        Catch Wex As Net.WebException
            ' With no response, such as a connection failure, the original exception is rethrown
            ' unchanged.
            If Wex.Response Is Nothing Then Throw
            lxReader = New System.IO.StreamReader(Wex.Response.GetResponseStream())
            lxReply = lxReader.ReadToEnd()
            ' A server error reply is surfaced with its body as the exception message.
            Throw New Exception(lxReply)
        Finally
            If lxReader IsNot Nothing Then lxReader.Close()
        End Try

        Return lxReply
    End Function

End Class
