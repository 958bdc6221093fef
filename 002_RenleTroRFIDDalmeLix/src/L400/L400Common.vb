Imports System.Runtime.InteropServices

Namespace L400
    Public Module Misc
#Region "CommandId"
        ''' <summary>
        ''' Names that contain "Get" anywhere are checked, not only names that start with it. A name
        ''' without "Get" is returned unchanged.
        ''' </summary>
        Public Function CommandIdToString(ByVal CmdId As CommandId) As String
            Dim FullString As String = CmdId.ToString

            '
            ' Some of the commands with set/get pairs (e.g. GetPower, SetPower), share the same Command Id value.
            ' When enumerating id values, a Get command can be found before a Set command and vice versa.
            ' Thus when sharing Id values, only one (either Get or Set) can define the enumeration string.
            ' Consequently, the existing enumeration naming convention will be followed, meaning that all
            ' commands whose enumeration name starts with "Set", have Get and Set consolidated into a single
            ' string that starts with "Get/Set".
            If FullString.IndexOf("Get", StringComparison.Ordinal) >= 0 Then
                ' ### Attempt to parse Set version out of Get enumeration and determine if Id value is
                ' the same as that of the Get.  If it is, this is where two commands share the same value.
                Try
                    ' String.Replace swaps every occurrence of "Get" in the name, not just the
                    ' first.
                    Dim SetCandidateString As String = FullString.Replace("Get", "Set")
                    ' The match is case-sensitive. A name with no Set counterpart throws here and
                    ' is handled by the Catch below.
                    Dim SetCandidateValue As CommandId = [Enum].Parse(GetType(CommandId), SetCandidateString, False)
                    ' The ids are compared by value, not by name. A Set command with its own
                    ' distinct id leaves the Get name as it is, so only shared ids produce the
                    ' "Get/Set" form, for example "Get/SetPower".
                    If SetCandidateValue = CmdId Then
                        ' ## Set version of a command was found that shares the same Id value. Consolidate get/set string.
                        FullString = FullString.Replace("Get", "Get/Set")
                    End If
                Catch ex As Exception
                    ' Parse failure simply means there's no set version of the command.
                End Try
            End If

            Return FullString
        End Function
#End Region

#Region "ErrorId"
        ''' <summary>
        ''' Every ErrorId without a case of its own falls through to a generic message, so a new
        ''' code never throws here.
        ''' </summary>
        Public Function ErrorIdToString(ByVal ErrId As ErrorId) As String
            Select Case ErrId
                Case DalmeLix.L400.ErrorId.UnknownCommand : Return "Unknown command."
                Case DalmeLix.L400.ErrorId.WrongNumberOfParameters : Return "Wrong number of command parameters."
                Case DalmeLix.L400.ErrorId.CommandParameterOutOfRange : Return "Command parameter is out of range."
                Case DalmeLix.L400.ErrorId.CommandNotExecutableInContext : Return "Command is not executable in this context."
                Case DalmeLix.L400.ErrorId.AccessDenied : Return "Access denied. Please log in."
                Case DalmeLix.L400.ErrorId.WrongPassword : Return "Wrong password."
                Case DalmeLix.L400.ErrorId.RadioSubsystemStopped : Return "Radio subsystem stopped. Contact RenleTro."
                Case DalmeLix.L400.ErrorId.RadioSubsystemIsBusy : Return "Radio subsystem is busy. Try executing command again later."
                Case DalmeLix.L400.ErrorId.TooManyParameters : Return "Too many parameters for radio subsystem to handle."
                Case DalmeLix.L400.ErrorId.RadioSubsystemTimeout : Return "Radio subsystem timeout. Contact RenleTro."
                Case DalmeLix.L400.ErrorId.UnknownRadioSubsystem : Return "Unknown radio subsystem (Radio ID)."
                Case DalmeLix.L400.ErrorId.ErrorWritingReadingNVRAM : Return "Error writing/reading parameters to/from NVRAM."
                Case DalmeLix.L400.ErrorId.FrontEndError0 : Return "Front end error 0. Contact RenleTro."
                Case DalmeLix.L400.ErrorId.FrontEndError1 : Return "Front end error 1. Contact RenleTro."
                Case DalmeLix.L400.ErrorId.FrontEndError2 : Return "Front end error 2. Contact RenleTro."

                    ' Emitting Commands
                Case DalmeLix.L400.ErrorId.NoEventSelected : Return "No event selected for asynchronous read."
                Case DalmeLix.L400.ErrorId.TagNewSortingDepth : Return """Tag New"" sorting depth too high."
                Case DalmeLix.L400.ErrorId.TagInOutSortingDepth : Return """Tag In/Out"" sorting depth too high."
                Case DalmeLix.L400.ErrorId.RFFieldIsOFF : Return "RF field is OFF."
                Case DalmeLix.L400.ErrorId.CanNotReceiveEmittingChannel : Return "Can not receive on a channel that is not emitting."
                Case DalmeLix.L400.ErrorId.TagNotSupported : Return "Tag not supported."
                Case DalmeLix.L400.ErrorId.RFSynchronizationClockLost : Return "RF synchronization clock lost. Contact RenleTro."

                    ' Multiplexer Commands
                Case DalmeLix.L400.ErrorId.MultiplexerIsEmpty : Return "Multiplexer is empty."
                Case DalmeLix.L400.ErrorId.MultiplexerIsFull : Return "Multiplexer is full."
                Case DalmeLix.L400.ErrorId.TooManyReceivers : Return "Too many receivers in multiplexer pattern."
                Case DalmeLix.L400.ErrorId.TooManyEmitters : Return "Too many emitters in multiplexer pattern."

                    ' Special Commands
                Case DalmeLix.L400.ErrorId.FirmwareUpgradeError0 : Return "Firmware upgrade error 0. Contact RenleTro."
                Case DalmeLix.L400.ErrorId.FirmwareUpgradeError1 : Return "Firmware upgrade error 1. Contact RenleTro."
                Case DalmeLix.L400.ErrorId.FirmwareUpgradeError2 : Return "Firmware upgrade error 2. Contact RenleTro."
                Case DalmeLix.L400.ErrorId.FirmwareUpgradeError3 : Return "Firmware upgrade error 3. Contact RenleTro."
                Case Else
                    ' The value is converted to UInt16 so the message shows the raw code as a
                    ' decimal number rather than as an enum name.
                    Return "Unknown Error Id: " & CType(ErrId, UInt16)
            End Select
        End Function
#End Region

    End Module

    ''' <summary>
    ''' The clock year travels as a single byte counting from BASE_YEAR. For example, 2024 is stored
    ''' as 24.
    ''' </summary>
    Public Class RTCConfig
        Public Const BASE_YEAR As Integer = 2000
        Public Year As Byte
        Public Month As Byte
        Public Day As Byte
        Public Hours As Byte
        Public Minutes As Byte
        Public Seconds As Byte

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Only whole seconds are kept, and milliseconds are dropped. No other range checking is
        ''' done, because DateTime already guarantees valid fields.
        ''' </summary>
        Public Sub New(ByVal Value As DateTime)
            ' Years before BASE_YEAR are clamped to 0 rather than going negative. Years above 2255
            ' do not fit in the byte.
            If Value.Year >= BASE_YEAR Then
                Me.Year = Value.Year - BASE_YEAR
            Else
                Me.Year = 0
            End If
            Me.Month = Value.Month
            Me.Day = Value.Day
            Me.Hours = Value.Hour
            Me.Minutes = Value.Minute
            Me.Seconds = Value.Second
        End Sub

        ''' <summary>
        ''' Any exception thrown by Parse becomes Nothing, so callers must check for Nothing instead
        ''' of catching.
        ''' </summary>
        Friend Shared Function TryParse(ByVal Rsp As L400Response) As RTCConfig
            Try
                Return Parse(Rsp)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' The layout is fixed at six bytes in the order year offset, month, day, hours, minutes,
        ''' seconds. The year is left as an offset, and BASE_YEAR is not added back.
        ''' </summary>
        Friend Shared Function Parse(ByVal Rsp As L400Response) As RTCConfig
            Dim ts As New RTCConfig

            ts.Year = Rsp.Data(0)
            ts.Month = Rsp.Data(1)
            ts.Day = Rsp.Data(2)
            ts.Hours = Rsp.Data(3)
            ts.Minutes = Rsp.Data(4)
            ts.Seconds = Rsp.Data(5)

            Return ts
        End Function
    End Class

    Public Class RadioInfo
        Public HardwareReference As String
        Public HardwareVersion As String
        Public FirmwareReference As String
        Public FirmwareVersion As String
        Public AvailableRFChannels As Byte
        Public AvailableIOSets As Byte

        Friend Shared Function TryParse(ByVal Rsp As L400Response) As RadioInfo
            Try
                Return Parse(Rsp)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' The fields are read in wire order from one shared Index, which the Parse calls advance.
        ''' Reordering these lines would misread every later field.
        ''' </summary>
        Friend Shared Function Parse(ByVal Rsp As L400Response) As RadioInfo
            Dim Info As New RadioInfo
            Dim Index As Integer = 0

            Info.HardwareReference = Rsp.ParseString(Index)
            Info.HardwareVersion = RenleTro.Utility.ArrayEx.AsString(Rsp.ParseVersionLong(Index), "D", ".")
            Info.FirmwareReference = Rsp.ParseString(Index)
            Info.FirmwareVersion = RenleTro.Utility.ArrayEx.AsString(Rsp.ParseVersionShort(Index), "D", ".")
            Info.AvailableRFChannels = Rsp.ParseUInt8(Index)
            Info.AvailableIOSets = Rsp.ParseUInt8(Index)

            Return Info
        End Function

    End Class

End Namespace
