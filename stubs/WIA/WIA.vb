' Stand-in for the WIA COM library (Microsoft Windows Image Acquisition Library v2.0, wiaaut.dll),
' which this machine does not have. It holds only the types and members that clsCamera.vb calls.
' No imaging device is attached here, so the selection dialog returns no device.

Public Enum WiaDeviceType
    VideoDeviceType
End Enum

''' <summary>
''' The device selection dialog.
''' </summary>
Public Class CommonDialogClass

    ''' <summary>
    ''' Returns the device chosen for the given type, or Nothing when none is attached, which is
    ''' always the case here.
    ''' </summary>
    Public Function ShowSelectDevice(ByVal DeviceType As WiaDeviceType, ByVal AlwaysSelectDevice As Boolean, ByVal CancelError As Boolean) As Device
        Return Nothing
    End Function

End Class

''' <summary>
''' A named value that a device reports about itself.
''' </summary>
Public Class [Property]

    Public Name As String
    Public Value As Object

End Class

Public Class Device

    Private mProperties As New List(Of [Property])

    Public ReadOnly Property Properties() As List(Of [Property])
        Get
            Return mProperties
        End Get
    End Property

    ''' <summary>
    ''' Runs a device command (such as taking a picture) and returns the item it made.
    ''' </summary>
    Public Function ExecuteCommand(ByVal CommandID As String) As Item
        Throw New InvalidOperationException("The device is not connected.")
    End Function

End Class

''' <summary>
''' An image held by a device, offered in the formats listed in Formats.
''' </summary>
Public Class Item

    Private mFormats As New List(Of String)

    Public ReadOnly Property Formats() As List(Of String)
        Get
            Return mFormats
        End Get
    End Property

    ''' <summary>
    ''' Copies the image from the device in the given format; the result is an ImageFile.
    ''' </summary>
    Public Function Transfer(ByVal FormatID As String) As Object
        Throw New InvalidOperationException("The device is not connected.")
    End Function

End Class

''' <summary>
''' The bytes of a transferred image.
''' </summary>
Public Class ImageFile

    Private mFileData As New Vector

    Public ReadOnly Property FileData() As Vector
        Get
            Return mFileData
        End Get
    End Property

    Public Sub SaveFile(ByVal Filename As String)
        IO.File.WriteAllBytes(Filename, CType(mFileData.BinaryData, Byte()))
    End Sub

End Class

Public Class Vector

    ''' <summary>
    ''' The data as a Byte array.
    ''' </summary>
    Public BinaryData As Object = New Byte() {}

End Class
