' Lets the user pick a WIA video device and then captures pictures from it as JPEG files.
' GetDevice must run first: it shows the WIA device picker, copies the chosen device's descriptive
' properties into the string properties, and stores the device in SelectedDevice. GrabPic runs a
' command on that device and looks up the JPEG format ID in the registry. It transfers the image
' in that format and saves it under SavePath with the first free numbered name. It also keeps the
' image bytes in CameraMemoryStream. Errors from either call are reported in message boxes.
Imports WIA 'Windows Image Acquisition
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Forms

Public Class clsCamera

    Public Property SelectedDevice() As WIA.Device
        Get
            Return _SelectedDevice
        End Get
        Set(ByVal value As WIA.Device)
            _SelectedDevice = value
        End Set
    End Property

    Public Property SavePath() As String
        Get
            Return _SavePath
        End Get
        Set(ByVal value As String)
            _SavePath = value
        End Set
    End Property

    Public Property DeviceName() As String
        Get
            Return _DeviceName
        End Get
        Set(ByVal value As String)
            _DeviceName = value
        End Set
    End Property


    Public Property DeviceMfg() As String
        Get
            Return _DeviceMfg
        End Get
        Set(ByVal value As String)
            _DeviceMfg = value
        End Set
    End Property

    Public Property DeviceDesc() As String
        Get
            Return _DeviceDesc
        End Get
        Set(ByVal value As String)
            _DeviceDesc = value
        End Set
    End Property

    Public Property DeviceWIAVersion() As String
        Get
            Return _DeviceWIAVersion
        End Get
        Set(ByVal value As String)
            _DeviceWIAVersion = value
        End Set
    End Property

    Public Property DeviceDriver() As String
        Get
            Return _DeviceDriver
        End Get
        Set(ByVal value As String)
            _DeviceDriver = value
        End Set
    End Property

    Public Property CameraMemoryStream() As MemoryStream
        Get
            Return _CameraMemoryStream
        End Get
        Set(ByVal value As MemoryStream)
            _CameraMemoryStream = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True once the picker returns, whether or not a device was chosen. The catch path
    ''' ends without a Return, so the Function yields its default, False.
    ''' </summary>
    Public Function GetDevice() As Boolean

        Dim dialog As CommonDialogClass = New CommonDialogClass()
        Dim theDevice As WIA.Device
        Dim deviceProperty As WIA.Property

        Try
            'Let's get our device
            theDevice = dialog.ShowSelectDevice(WIA.WiaDeviceType.VideoDeviceType, False, True)

            If theDevice IsNot Nothing Then
                ' Properties are matched by their exact WIA names. A property the device does not
                ' report leaves that field at whatever value it held before.
                For Each deviceProperty In theDevice.Properties
                    Select Case deviceProperty.Name
                        Case "Manufacturer"
                            DeviceMfg = deviceProperty.Value.ToString
                        Case "Description"
                            DeviceDesc = deviceProperty.Value.ToString
                        Case "Name"
                            DeviceName = deviceProperty.Value.ToString
                        Case "WIA Version"
                            DeviceWIAVersion = deviceProperty.Value.ToString
                        Case "Driver Version"
                            DeviceDriver = deviceProperty.Value.ToString
                    End Select
                Next

                SelectedDevice = theDevice
            Else
                DeviceName = "No WIA Devices Found!"
            End If

            Return True
        Catch ex As Exception
            ' Any exception whose message is this exact text closes the dialog without showing a
            ' message box. DeviceName is still set below.
            If Not ex.Message = "Exception from HRESULT: 0x80210015" Then
                MessageBox.Show("Problem! " + ex.Message, "Problem Loading Device", _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, _
                MessageBoxOptions.DefaultDesktopOnly)
            End If

            DeviceName = "No WIA Devices Found!"
        End Try

    End Function


    ''' <summary>
    ''' Returns True only if the device offers the JPEG format and the image is transferred. It
    ''' exits early, returning False, if the command fails or the registry key is missing. A
    ''' SelectedDevice of Nothing fails inside the first Try and is reported as a picture problem.
    ''' </summary>
    Public Function GrabPic() As Boolean

        'Create image and save path
        Dim theImage As WIA.Item
        Dim imageFormat As String
        Dim regKey As RegistryKey
        Dim imageFile As WIA.ImageFile
        Dim imageFileName As String
        Dim index As Integer
        Dim Searching As Boolean

        Try
            theImage = SelectedDevice.ExecuteCommand("{AF933CAC-ACAD-11D2-A093-00C04F72DC3C}")
        Catch e As Exception
            MessageBox.Show("Problem Taking Picture. " & _
                "Please make sure that the camera is plugged in and is not in use by another application. " + vbCrLf + _
                "Extra Info:" + e.Message, "Problem Grabbing Picture", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, _
                MessageBoxOptions.DefaultDesktopOnly)
            Exit Function
        End Try

        'Need to find the Format ID for jpg files. 
        'To do so, use Registry to find the extension for jps.
        'From that point, we can access the FormatID from
        'there. This prevents the FormatID from hard-coding
        'which freaks out some devices.
        regKey = Registry.ClassesRoot.OpenSubKey( _
          "CLSID\{D2923B86-15F1-46FF-A19A-DE825F919576}\SupportedExtension\.jpg")
        ' Without the key no JPEG format can be told: no picture.
        If regKey Is Nothing Then Exit Function
        imageFormat = regKey.GetValue("FormatGUID")
        regKey.Close()

        'Time to go through all the constraints in all the formats 
        'supported until we find jpg.
        For Each item As String In theImage.Formats
            'This is where we check for jpg.
            If item = imageFormat Then
                'Once we've found jpg, we can just transfer the image.
                imageFile = theImage.Transfer(item)
                ' File names run 1.jpg, 2.jpg and so on under SavePath. For example, if 1.jpg and
                ' 2.jpg already exist, the image is saved as 3.jpg and the loop stops.
                index = 1
                Searching = True
                While Searching = True
                    imageFileName = SavePath & index.ToString & ".jpg"
                    If File.Exists(imageFileName) = False Then
                        imageFile.SaveFile(imageFileName)
                        Searching = False
                    End If
                    Me.CameraMemoryStream = New MemoryStream(CType(imageFile.FileData.BinaryData, Byte()))
                    'reports back if successful or not
                    index += 1
                    GrabPic = True
                End While
            End If
        Next
    End Function

    Public Sub New()
        MyBase.New()
        ' The path ends with a backslash because GrabPic appends the number and extension directly
        ' to it.
        Me.SavePath = Application.LocalUserAppDataPath & "\Card Picture Files\"
    End Sub

    Private _SelectedDevice As WIA.Device
    Private _SavePath As String
    Private _DeviceName As String
    Private _DeviceDesc As String
    Private _DeviceMfg As String
    Private _DeviceWIAVersion As String
    Private _DeviceDriver As String
    Private _CameraMemoryStream As MemoryStream

End Class
