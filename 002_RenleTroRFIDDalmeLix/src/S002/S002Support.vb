' Turns the reader's raw command and status bytes into readable text for frame descriptions.
' S002Command.ToString and S002Response.ToString name commands through CommandIdToString, and
' S002Response names error replies through ErrorIdToString. Neither function lets an unlisted byte
' throw: CommandIdToString returns the enum's numeric text, and ErrorIdToString returns a fallback
' message holding the number.
Namespace S002


  Public Module S002Support

    ''' <summary>
    ''' Function to take raw command byte and convert it a string. This overload does not indicate
    ''' whether or not the command implements a Get/Set flag in its eighth bit.
    ''' </summary>
    Public Function CommandIdToString(ByVal CmdId As Byte) As String
      Dim Result As String
      Dim SetText As String

      ' Enum ToString gives the member name, or the decimal digits when the byte matches no
      ' CommandId member; such digits never contain Get, so they are returned unchanged.
      Result = CType(CmdId, CommandId).ToString

      ' A name containing Get is checked for a Set twin, matching by ordinal and so
      ' case-sensitively. Every Get in the name is replaced by Set, and that name must parse to a
      ' CommandId with this same byte. For example, a GetX whose SetX shares its byte is shown as
      ' Get/SetX, while a GetX whose SetX has another byte stays GetX.
      If Result.IndexOf("Get", StringComparison.Ordinal) >= 0 Then
        Try
          SetText = Result.Replace("Get", "Set")
          ' Enum.Parse throws when no member has the name in SetText, and the empty Catch swallows
          ' that, so the plain Get name is returned.
          If CType(System.Enum.Parse(GetType(CommandId), SetText), Byte) = CmdId Then
            Result = Result.Replace("Get", "Get/Set")
          End If
        Catch ex As Exception
        End Try
      End If

      Return Result
    End Function

    ''' <summary>
    ''' Function to take raw error status byte and convert it a string.
    ''' </summary>
    Public Function ErrorIdToString(ByVal ErrId As Byte) As String

      ' S002Response.ToString calls this only when IsError holds, that is for frame ids above 7Fh.
      ' It writes the id in hex ahead of the text returned here, so the listed messages carry no
      ' number of their own.
      Select Case ErrId
        Case ErrorId.UNKNOWN_TAG     ' (&H80)
          Return "Unknown Tag"

        Case ErrorId.FORBIDDEN_CHIP_NUMBER_OF_PAGE     ' (&H81)
          Return "Incorrect Number Of Pages!"

        Case ErrorId.FORBIDDEN_CHIP_NUMBER_OF_PAGE_BLOCK     ' (&H82)
          Return "Invalid Number of Pages and/or Number of Blocks"

        Case ErrorId.FORBIDDEN_CHIP_PAGE_ORIGIN_AND_NUMBER_OF_PAGE     ' (&H83)
          Return "Incompatible Number Of Pages To Be Returned With The Origin"

        Case ErrorId.INVALID_PASSWORD     ' (&H85)
          Return "Either Password 0 or 1"

        Case ErrorId.INCORRECT_CHIP_CONFIGURATION     ' (&H86)
          Return "Incorrect Chip Configuration for this Command"

        Case ErrorId.SYNC_TIME_OUT     ' (&H87)
          Return "Synchronization Time Out: RF Is Not Turned On!"

        Case ErrorId.RF_IS_NOT_ON     ' (&H88)
          Return "RF is NOT On"

        Case ErrorId.STANDALONE_MODE_COMMAND_SETTING_ERROR     ' (&H8A)
          Return "Standalone Mode Command Setting Error"

        Case ErrorId.STANDALONE_MODE_IO_SETTING_ERROR     ' (&H8B)
          Return "Standalone Mode IO Setting Error"

        Case ErrorId.COMMAND_FAILED_DUE_TO_FAULTY_EEPROM     ' (&H8C)
          Return "Command Failed Because The EEPROM Is Faulty"

        Case ErrorId.RF_IN_LOW_POWER     ' (&H8D)
          Return "RF is in LOW Power"

        Case ErrorId.COMMAND_NOT_ALLOWED_IN_NETWORK_CONFIG     ' (&H8E)
          Return "Command Not Allowed in a Network Configuration"

        Case ErrorId.NO_CHIPS_TO_SCAN     ' (&H8F)
          Return "No Chip to Scan"

        Case ErrorId.NO_PINS_ALLOCATED     ' (&H96)
          Return "No Pins Allocated!"

        Case ErrorId.UNKNOWN_COMMAND     ' (&HA0)
          Return "Unknown Command"

        Case ErrorId.INVALID_SET_UP     '&HA2 
          Return "Incorrect Setup"

        Case ErrorId.COMMAND_IMPOSSIBLE_IN_TRIGGER_MODE     ' (&HA3)
          Return "Impossible In Trigger Mode"

        Case ErrorId.INCORRECT_NUM_OF_DATA     ' (&HA4)
          Return "Incorrect Number of Data"

        Case ErrorId.NO_LED_CONTROL_OPERANT     ' (&HAB)
          Return "Missing LED Control Operand Field"

        Case ErrorId.EEPROM_FAILURE     ' (&HAF)
          Return "EEPROM Failure"

        Case ErrorId.C220_INVALID_MEMORY_SIZE_BIT     ' (&HC0)
          Return "Non Valid Tag ATR: Memory Size Bits ms[2..0] Not Supported!"

        Case ErrorId.C210_NO_TAG     ' (&HC1)
          Return "No Tag Detected"

        Case ErrorId.C210_NO_CHECK_ZONE     ' (&HC2)
          Return "2 To Miller Period Superior To The Maximum Value"

        Case ErrorId.C210_CHECK_ZONE     ' (&HC3)
          Return "2 To Miller Period Superior To The Minimum Value"

        Case ErrorId.C210_NO_CHIP_IN_FIELD     ' (&HC4)
          Return "No Chip Found In The Field"

        Case ErrorId.C210_CAN_NOT_READ_CHIP     ' (&HC5)
          Return "Can NOT Read the Chip"

        Case ErrorId.C210_FRAME_DISAPPEARS     ' (&HC6)
          Return "Frame Disappeared"

        Case ErrorId.C210_INCORRECT_PASSWORD     ' (&HC7)
          Return "Incorrect Password"

        Case ErrorId.C210_ERROR_IN_CHECKING_WRITE     ' (&HC8)
          Return "Error with Write Checking"

        Case ErrorId.C210_IMPOSSIBLE_TO_WRITE_BLOCK_7_PAGE_3     ' (&HC9)
          Return "Impossible to Write Data in Block 7 Page 3 (C240)"

        Case ErrorId.C210_CHIP_IN_LOCKED_ACCESS     ' (&HCA)
          Return "Locked Access or Temporary Inhibition Chip (C240)"

        Case ErrorId.C210_TEMP_INHIB     ' (&HCB)
          Return "Error in Temporary Inhibition Wake Up (C240)"

        Case ErrorId.COLLISION     ' (&HCC)
          Return "Collision"

        Case ErrorId.C210_IMPOSSIBLE_TO_READ_AFTER_WRITE     ' (&HCD)
          Return "Impossible Read After Write"

        Case ErrorId.ID_LOCATION_FORBIDDEN     ' (&HCE)
          Return "Incorrect Location Number (C270)"

        ' The Tag-IT texts contain the ™ character, so a display or log that writes them needs a
        ' character set that includes it.
        Case ErrorId.TIT_COMMAND_UNAVAILABLE     ' (&HD0)
          Return "Tag-IT™ Command Unavailable"

        Case ErrorId.TIT_BLOCK_CAN_NOT_BE_ACCESSED     ' (&HD1)
          Return "Tag-IT™ Block Can NOT be Accessed"

        Case ErrorId.TIT_BLOCK_IS_WRFORBI_PROTECTED     ' (&HD2)
          Return "Tag-IT™ Block is Write Protected"

        Case ErrorId.TIT_ERROR_DURING_LOCK     ' (&HD3)
          Return "Failure During Tag-IT™ Block Lock"

        Case ErrorId.TOO_MANY_C220_CHIP_IN_FIELD     ' (&HE0)
          Return "Too Many C220 Chips in the Field to Write"

        Case ErrorId.FAILED_SECURITY_CHECK     ' (&HE3)
          Return "Failed Security Check"

        Case ErrorId.NO_ACCESS_RIGHT   '(&HFA)
          Return "Login Failed!"

        Case ErrorId.CLEAR_ACCESS_RIGHT  '(&HFB)
          Return "Clear Access Rights Failed!"

        Case ErrorId.WRONG_NUMBER_OF_PAGE ' &HFC
          Return "TagIT Get Chip Version Command Failed"

        ' An unlisted byte is appended in decimal by VB string concatenation. For example, a
        ' status of E1h gives "Unknown Error Id: 225", while the caller's prefix shows the same
        ' byte as E1h.
        Case Else
          Return "Unknown Error Id: " & ErrId
      End Select
    End Function

  End Module

End Namespace
