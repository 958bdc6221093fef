' Turns command and error ids into readable text for logs and frame dumps. Command names come from
' the CommandId enum member names. A Get name becomes a combined Get/Set label when its Set
' counterpart has the same numeric value. Error ids map through a fixed table of messages, and
' unknown ids fall back to their number.
Namespace Px
    Public Module PxSupport
#Region "String Conversions"
        ''' <summary>
        ''' Unknown command bytes still convert, because Enum.ToString of an undefined value yields
        ''' its number as text. That text contains no "Get", so it is returned unchanged.
        ''' </summary>
        Public Function CommandIdToString(ByVal CmdId As Byte) As String
            'if value = SetXXXX it will return GetSetXXXX

            'get base value
            Dim cmdstring As String = CType(CmdId, CommandId).ToString

            'check to see if its a Get, if so check for Set, and parse it
            If cmdstring.IndexOf("Get", StringComparison.Ordinal) >= 0 Then
                ' Enum.Parse throws when no Set counterpart exists, and the catch leaves the plain
                ' Get name in place.
                Try
                    'check for set conversion
                    Dim setstring As String = cmdstring.Replace("Get", "Set")
                    ' Parsing is case-sensitive because ignoreCase is False, so only an exact Set
                    ' name matches.
                    Dim setvalue As CommandId = CType([Enum].Parse(GetType(CommandId), setstring, False), CommandId)
                    ' The label becomes Get/Set only when both names share one numeric value, for
                    ' example a GetX and a SetX defined with the same code. A SetX with a
                    ' different code leaves the Get name alone. Both Replace calls change every
                    ' occurrence of "Get" in the name, not just the first.
                    If CType(setvalue, Byte) = CmdId Then
                        cmdstring = cmdstring.Replace("Get", "Get/Set")
                    End If
                Catch ex As Exception
                    'do nothing
                End Try
            End If

            Return cmdstring
        End Function
        Public Function ErrorIdToString(ByVal ErrId As Byte) As String
            ' The byte is cast to ErrorId and matched only against the listed members. Any other
            ' value, including bytes not defined in the enum, falls through to Case Else.
            Select Case CType(ErrId, ErrorId)
                Case ErrorId.UnknownTag : Return "Unknown Tag"
                Case ErrorId.ReadBufferFull : Return "Read Buffer Full"
                Case ErrorId.InvalidNumberOfPages : Return "Invalid Number of Pages and/or Number of Blocks"
                Case ErrorId.IncompatibleNumberOfPages : Return "Incompatible Number Of Pages To Be Returned With The Origin"
                Case ErrorId.InvalidPassword : Return "Either Password 0 or 1"
                Case ErrorId.IncorrectChipConfiguration : Return "Incorrect Chip Configuration for this Command"
                Case ErrorId.SynchronizationTimeOut : Return "Synchronization Time Out: RF Is Not Turned On!"
                Case ErrorId.RFIsNotOn : Return "RF is NOT On"
                Case ErrorId.UnstableReader : Return "Unstable Reader"
                Case ErrorId.StandaloneModeCommandSettingError : Return "Standalone Mode Command Setting Error"
                Case ErrorId.StandaloneModeIOSettingError : Return "Standalone Mode IO Setting Error"
                Case ErrorId.EEPROMFaulty : Return "Command Failed Because The EEPROM Is Faulty"
                Case ErrorId.RFIsInLowPower : Return "RF is in LOW Power"
                Case ErrorId.NotAllowedInNetwork : Return "Command Not Allowed in a Network Configuration"
                Case ErrorId.NoChipToScan : Return "No Chip to Scan"
                Case ErrorId.NoConverterValueAvailable : Return "No Converter Value Available"
                Case ErrorId.C240PasswordNotSet : Return "C240 Password not Set"
                Case ErrorId.NoPinsAlocated : Return "No Pins Allocated!"
                Case ErrorId.UnknownCommand : Return "Unknown Command"
                Case ErrorId.IncorrectSetup : Return "Incorrect Setup"
                Case ErrorId.ImpossibleInTriggerMode : Return "Impossible In Trigger Mode"
                Case ErrorId.IncorrectNumberOfData : Return "Incorrect Number of Data"
                Case ErrorId.MissingLEDControlOperandField : Return "Missing LED Control Operand Field"
                Case ErrorId.EEPROMFailure : Return "EEPROM Failure"
                Case ErrorId.NonValidTagATR : Return "Non Valid Tag ATR: Memory Size Bits ms[2..0] Not Supported!"
                Case ErrorId.NoTagDetected : Return "No Tag Detected"
                Case ErrorId.TwoToMilPeriodGTMax : Return "2 To Miller Period Superior To The Maximum Value"
                Case ErrorId.TwoToMilPeriodLTMin : Return "2 To Miller Period Superior To The Minimum Value"
                Case ErrorId.NoChipFoundInField : Return "No Chip Found In The Field"
                Case ErrorId.CanNotReadChip : Return "Can NOT Read the Chip"
                Case ErrorId.FrameDisappeared : Return "Frame Disappeared"
                Case ErrorId.IncorrectPassword : Return "Incorrect Password"
                Case ErrorId.WriteError : Return "Write Error"
                Case ErrorId.BadWriteC240 : Return "Impossible to Write Data in Block 7 Page 3 (C240)"
                Case ErrorId.LockedAccess : Return "Locked Access to a tag"
                Case ErrorId.ErrorInTemporaryInhibition : Return "Error in Temporary Inhibition Wake Up (C240)"
                Case ErrorId.Collision : Return "Collision"
                Case ErrorId.WriteReadError : Return "Impossible Read After Write"
                Case ErrorId.IncorrectLocation : Return "Incorrect Location Number (C270)"
                Case ErrorId.TooManyC220 : Return "Too Many C220 Chips in the Field to Write"
                Case ErrorId.FailedSecurityCheck : Return "Failed Security Check"
                Case ErrorId.LoginFailed : Return "Login Failed!"
                Case ErrorId.ClearAccessRightsFailed : Return "Clear Access Rights Failed!"
                Case Else
                    ' The & operator appends the byte as a decimal number, so an unknown id
                    ' appears in decimal rather than hex.
                    Return "Unknown Error Id: " & ErrId
            End Select
        End Function
#End Region

    End Module
End Namespace
