' Decodes the reader's identity, hardware and firmware versions, descriptive strings and uptime
' from a system information response. Parse reads the fields strictly in sequence with one shared
' Pointer, and formats versions as dot-separated decimal text. TryParse returns Nothing if any
' step throws.
Imports RenleTro.Utility

Namespace L400

'Pg 57 of Programmer's Guide
Public Class SystemInformation
    Public HardwareReference As String
    Public HardwareVersion As String
    Public FirmwareReference As String
    Public FirmwareVersion As String
    Public ReaderName As String
    Public ReaderDescription As String
    Public ReaderLocation As String
    Public ContactEmailAddress As String
    Public ReaderUptimeSeconds As UInt32

    ''' <summary>
    ''' Converts the raw count on each call. For example, 90061 seconds gives 1 day, 1 hour, 1
    ''' minute and 1 second.
    ''' </summary>
    Public ReadOnly Property ReaderUptime() As TimeSpan
        Get
            Return TimeSpan.FromSeconds(ReaderUptimeSeconds)
        End Get
    End Property

    Friend Shared Function TryParse(ByVal Rsp As L400Response) As SystemInformation
        Try
            Return SystemInformation.Parse(Rsp)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' The field order is fixed, with a short version form for hardware and a long form for
    ''' firmware. Reordering these lines would misread every later field.
    ''' </summary>
    Friend Shared Function Parse(ByVal Rsp As L400Response) As SystemInformation
        Dim NewSystemInfo As New SystemInformation
        Dim Pointer As Integer = 0

        NewSystemInfo.HardwareReference = Rsp.ParseString(Pointer)
        NewSystemInfo.HardwareVersion = Rsp.ParseVersionShort(Pointer).AsString("D", ".")
        NewSystemInfo.FirmwareReference = Rsp.ParseString(Pointer)
        NewSystemInfo.FirmwareVersion = Rsp.ParseVersionLong(Pointer).AsString("D", ".")
        NewSystemInfo.ReaderName = Rsp.ParseString(Pointer)
        NewSystemInfo.ReaderDescription = Rsp.ParseString(Pointer)
        NewSystemInfo.ReaderLocation = Rsp.ParseString(Pointer)
        NewSystemInfo.ContactEmailAddress = Rsp.ParseString(Pointer)
        NewSystemInfo.ReaderUptimeSeconds = Rsp.ParseUInt32(Pointer)

        Return NewSystemInfo
    End Function
End Class

End Namespace
