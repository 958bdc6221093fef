' Stands in for the machine-vision cart service that GarmeNex calls through the SOAP proxy
' 001_GarmeNex/src/Newton/Reference.vb (Newton.FENROZACartService, settings NMVURL, NMVUID, NMVPW).
' It serves SOAP 1.1, document/literal, namespace http://fenronor.com/, on 127.0.0.1. What the
' camera sees comes from a data file that is read again for every request (see view.txt).
'
' Usage: mono NewtonService.exe <port | prefix> <data file> [seconds]
' It stops when its standard input closes, or after the given seconds.

Module NewtonService

    Private Const ServiceNs As String = "http://fenronor.com/"
    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Private DataFile As String

    ' Tools checked in through checkInToolID and not yet checked out through checkOutToolID.
    Private CheckedIn As New HashSet(Of Integer)

    Function Main(ByVal args() As String) As Integer

        If args.Length < 2 Then
            Console.Error.WriteLine("Usage: NewtonService <port | prefix> <data file> [seconds]")
            Return 2
        End If

        Dim Prefix As String = args(0)
        If IsNumeric(Prefix) Then Prefix = "http://127.0.0.1:" & Prefix & "/"
        DataFile = Path.GetFullPath(args(1))

        Dim Listener As New HttpListener
        Listener.Prefixes.Add(Prefix)
        Listener.Start()

        Dim Server As New Thread(Sub() Serve(Listener))
        Server.IsBackground = True
        Server.Start()

        Dim Input As New Thread(Sub() ReadToEnd(Console.In))
        Input.IsBackground = True
        Input.Start()

        Console.WriteLine("NewtonService listening on " & Prefix & " (view: " & DataFile & ")")

        If args.Length > 2 Then
            Input.Join(CInt(args(2)) * 1000)
        Else
            Input.Join()
        End If

        Return 0

    End Function

    Private Sub ReadToEnd(ByVal Reader As TextReader)
        Do While Reader.ReadLine() IsNot Nothing
        Loop
    End Sub

    ' One request at a time: the body's first element names the operation. Any error becomes a
    ' SOAP fault, which the proxy throws as a SoapException.
    Private Sub Serve(ByVal Listener As HttpListener)

        Do
            Dim Context As HttpListenerContext = Listener.GetContext()
            Dim Reply As Byte()

            Try
                Dim Request As New XmlDocument
                Request.Load(Context.Request.InputStream)
                Dim Ns As New XmlNamespaceManager(Request.NameTable)
                Ns.AddNamespace("soap", SoapNs)
                Dim Operation As XmlElement = Request.SelectSingleNode("/soap:Envelope/soap:Body/*", Ns)

                Reply = Envelope(Sub(W) Answer(Operation, W))

            Catch ex As Exception
                Reply = Envelope(Sub(W)
                                     W.WriteStartElement("soap", "Fault", SoapNs)
                                     W.WriteElementString("faultcode", "soap:Server")
                                     W.WriteElementString("faultstring", ex.Message)
                                     W.WriteEndElement()
                                 End Sub)
                Context.Response.StatusCode = 500
            End Try

            Context.Response.ContentType = "text/xml; charset=utf-8"
            Context.Response.ContentLength64 = Reply.Length
            Context.Response.OutputStream.Write(Reply, 0, Reply.Length)
            Context.Response.Close()
        Loop

    End Sub

    Private Function Envelope(ByVal WriteBody As Action(Of XmlWriter)) As Byte()

        Dim Buffer As New MemoryStream
        Using W As XmlWriter = XmlWriter.Create(Buffer, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            W.WriteStartElement("soap", "Envelope", SoapNs)
            W.WriteStartElement("soap", "Body", SoapNs)
            WriteBody(W)
            W.WriteEndElement()
            W.WriteEndElement()
        End Using
        Return Buffer.ToArray()

    End Function

    Private Sub Answer(ByVal Operation As XmlElement, ByVal W As XmlWriter)

        Dim Tools As New List(Of String())
        Dim Badge As String() = Nothing
        ReadView(Tools, Badge)

        Dim Name As String = Operation.LocalName
        W.WriteStartElement(Name & "Response", ServiceNs)

        Select Case Name

            Case "GetVersion"
                W.WriteElementString("GetVersionResult", ServiceNs, "NewtonService " & GetType(NewtonService).Assembly.GetName().Version.ToString())

            Case "checkInItems"
                ' The identified objects in view that are not checked in yet: what the worker is
                ' putting into the cart.
                WriteItems(W, Tools.FindAll(Function(T) CInt(T(1)) <> -1 AndAlso Not CheckedIn.Contains(CInt(T(1)))))

            Case "checkOutItems"
                ' The checked-in objects in view, and those not identified (toolID -1). The counts
                ' cover every object in view.
                WriteItems(W, Tools.FindAll(Function(T) CInt(T(1)) = -1 OrElse CheckedIn.Contains(CInt(T(1)))))
                W.WriteElementString("totalObjects", ServiceNs, Tools.Count.ToString())
                W.WriteElementString("identifiedObjects", ServiceNs, Tools.FindAll(Function(T) CInt(T(1)) <> -1).Count.ToString())

            Case "getBadgeInfo"
                ' No result element while no badge is presented: the proxy returns Nothing.
                If Badge IsNot Nothing Then
                    W.WriteStartElement("getBadgeInfoResult", ServiceNs)
                    W.WriteElementString("userIDHash", ServiceNs, Badge(1))
                    W.WriteElementString("firstName", ServiceNs, Badge(2))
                    W.WriteElementString("lastName", ServiceNs, Badge(3))
                    WriteImage(W, "image", Badge, 4)
                    W.WriteEndElement()
                End If

            Case "checkInToolID"
                CheckedIn.Add(CInt(Operation("toolID", ServiceNs).InnerText))

            Case "checkOutToolID"
                CheckedIn.Remove(CInt(Operation("toolID", ServiceNs).InnerText))

            Case Else
                Throw New InvalidOperationException("Unknown operation: " & Name)

        End Select

        W.WriteEndElement()

    End Sub

    ' The item list is left out when it is empty, so the proxy returns Nothing.
    Private Sub WriteItems(ByVal W As XmlWriter, ByVal Items As List(Of String()))

        If Items.Count = 0 Then Exit Sub

        W.WriteStartElement("itemList", ServiceNs)
        For Each Item As String() In Items
            W.WriteStartElement("ToolObject", ServiceNs)
            W.WriteElementString("toolID", ServiceNs, Item(1))
            WriteImage(W, "toolImage", Item, 2)
            W.WriteEndElement()
        Next
        W.WriteEndElement()

    End Sub

    ' The image file is named relative to the data file's folder.
    Private Sub WriteImage(ByVal W As XmlWriter, ByVal Element As String, ByVal Fields As String(), ByVal Index As Integer)

        If Fields.Length <= Index OrElse Fields(Index) = "" Then Exit Sub

        Dim Bytes As Byte() = File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(DataFile), Fields(Index)))
        W.WriteStartElement(Element, ServiceNs)
        W.WriteBase64(Bytes, 0, Bytes.Length)
        W.WriteEndElement()

    End Sub

    ' Tab-separated lines; any other line (blank, # comment) is skipped.
    '   tool  <toolID, -1 when not identified>  <image file>
    '   badge <userIDHash>  <first name>  <last name>  <image file>
    Private Sub ReadView(ByVal Tools As List(Of String()), ByRef Badge As String())

        For Each Line As String In File.ReadAllLines(DataFile)
            Dim Fields As String() = Line.Split(ControlChars.Tab)
            Select Case Fields(0).Trim().ToLower()
                Case "tool"
                    Tools.Add(Fields)
                Case "badge"
                    Badge = Fields
            End Select
        Next

    End Sub

End Module
