' Drives an RFID reader over a byte stream, TCP or serial link through one StxE2 transport. Each
' public call becomes a PxCommand that is sent, and its single PxResponse is checked. Every
' exchange goes through TxCmdRxRsp, which throws when the transport is down, checks the echoed
' frame id and records the outcome in mError; LastStatusCode and the two message properties read
' that field back. A Connect method must run first, because it calls UpdateReaderInfo, and the
' reader type stored there decides through CheckReader whether the C240 commands may run. ISO15693
' operations build an ISO.ISO15693Command and wrap it through ISOCmdExec, except ISOInventory,
' which wraps it itself to collect one record per tag; the buffer helpers split larger reads and
' writes into chunked or per-block calls.
Imports NSN = RenleTro
Imports ISO = RenleTro.RFID.ISO15693

Namespace Px

    Public Class PxComm
        ''' <summary>
        ''' &amp;H9600 is hexadecimal, so the default rate is 38400 (9 × 4096 + 6 × 256), not 9600.
        ''' The serial Connect overload uses it when no rate is given, and mBaudRate starts from it.
        ''' </summary>
        Public Const DEFAULT_BAUD_RATE As Integer = &H9600

        ''' <summary>
        ''' Filled by UpdateReaderInfo from the 9-byte BUS_ID reply: Version is "major.minor" built
        ''' from the first two bytes, and ReaderType is the 7 ASCII characters that follow.
        ''' </summary>
        Private Structure ReaderID

            Public ReaderType As String
            Public Version As String

        End Structure

#Region " Class Variables "
        ''' <summary>
        ''' Reader type strings that CheckReader compares with mReaderInfo.ReaderType. Each has 7
        ''' characters, the same count UpdateReaderInfo decodes, so a string of any other length
        ''' could never match.
        ''' </summary>
        Private Const P101_LIBRARY As String = "LF12039"
        Private Const P101_TEXTILE As String = "LF12041"
        Private Const P101_IL As String = "LF12040"
        Private Const P013 As String = "LF11504"

#Region "SR-112 State Machine CMD Definitions"

        ''' <summary>
        ''' The single transport for this object. Every Connect variant opens it, TxCmdRxRsp sends
        ''' and receives through it, and IsConnected asks it for its state.
        ''' </summary>
        Private mStxE2 As New StxE2()

        ''' <summary>
        ''' Passed to RxResponse on every exchange in TxCmdRxRsp; when nothing usable comes back
        ''' within it, the exchange is reported as COMMAND_TIMED_OUT.
        ''' </summary>
        Private CMD_RESPONSE_TIME_OUT As Integer = 1000
        Private CMD_FRAME_TYPE As StxE2Frame.StxE2FrameType = StxE2Frame.StxE2FrameType.NOTADDRESSED
        Private mReaderInfo As ReaderID

        ''' <summary>
        ''' Sent as the value for Password0 by C240ClearAccessRights; the clearing write is
        ''' attempted only after this login succeeds.
        ''' </summary>
        Private Password1 As ULong = &HAAAAAAAAAAAAAAAAUL
        ''' <summary>
        ''' Written into block 0 page 1, the same page C240WriteProtection targets, once the login
        ''' in C240ClearAccessRights succeeds.
        ''' </summary>
        Private Password2 As ULong = 0
        Private mBaudRate As Integer = DEFAULT_BAUD_RATE

        ''' <summary>
        ''' Last status of any call. TxCmdRxRsp stores Px codes here, and the ISO methods overwrite
        ''' it with the tag's ISO error id, so the same number has to be read with ErrorMsg or
        ''' ISOErrorMsg depending on which call set it.
        ''' </summary>
        Private mError As Integer
        Private TT As TagType
        ''' <summary>
        ''' Set only by the Connect methods, from UpdateReaderInfo's result; IsConnected requires it
        ''' in addition to the transport's own state.
        ''' </summary>
        Private mConnectionStatus As Boolean = False

#End Region
#End Region ' Class Variables

#Region "Constructors"

        ''' <summary>
        ''' A link that opens but does not answer BUS_ID with a well-formed 9-byte record leaves
        ''' mConnectionStatus False, so IsConnected stays False even though the transport itself is
        ''' open.
        ''' </summary>
        Public Sub Connect(ByVal ByteStreamObject As NSN.Communications.ByteStreamIO)
            mStxE2.Connect(ByteStreamObject)
            If mStxE2.IsConnected Then
                ' UpdateReaderInfo can run here while IsConnected is still False, because
                ' TxCmdRxRsp only checks the transport's IsConnected and not mConnectionStatus.
                mConnectionStatus = UpdateReaderInfo()
            Else
                mConnectionStatus = False
            End If
        End Sub

        ''' <summary>
        ''' Same sequence as the byte-stream Connect, but over TCP; the port defaults to 4000 when
        ''' none is given.
        ''' </summary>
        Public Sub ConnectEthernet(ByVal IPAddress As String, ByVal Optional PortNumber As Integer = 4000)
            mStxE2.ConnectEthernet(IPAddress, PortNumber)
            If mStxE2.IsConnected Then
                mConnectionStatus = UpdateReaderInfo()
            Else
                mConnectionStatus = False
            End If
        End Sub

        ''' <summary>
        ''' Opens the serial port with 8 data bits, no parity and one stop bit at the given rate,
        ''' then queries the reader identity as the other Connect methods do.
        ''' </summary>
        Public Sub Connect(ByVal ComPort As String, ByVal Optional BaudRate As Integer = DEFAULT_BAUD_RATE)
            mStxE2.ConnectSerial(
               ComPort,
               BaudRate,
               System.IO.Ports.Parity.None,
               8,
               System.IO.Ports.StopBits.One
            )
            If mStxE2.IsConnected Then
                mConnectionStatus = UpdateReaderInfo()
            Else
                mConnectionStatus = False
            End If
        End Sub

        ''' <summary>
        ''' Each step has its own Try, so a failing RF-off still lets the transport close.
        ''' mConnectionStatus is not cleared here, so IsConnected turning False afterwards relies on
        ''' the transport reporting itself disconnected.
        ''' </summary>
        Public Sub Disconnect()
            Try
                ' RF is switched off only while IsConnected holds, because TxCmdRxRsp throws
                ' InvalidOperationException when the transport is down.
                If Me.IsConnected Then TurnRFOff()
            Catch ex As Exception

            End Try

            Try
                mStxE2.Disconnect()
            Catch ex As Exception

            End Try
        End Sub
#End Region


#Region "Basic Reader Commands "

        ''' <summary>
        ''' Returns False both when the exchange fails and when the first record is not exactly 9
        ''' bytes; in either case mReaderInfo keeps its previous contents. Extra records beyond the
        ''' first are ignored.
        ''' </summary>
        Public Function UpdateReaderInfo() As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.BUS_ID)
            Dim Rsp As PxResponse = Nothing

            If TxCmdRxRsp(Cmd, Rsp) Then
                ' Example: a 9-byte record starting with bytes 2 and 5 gives Version "2.5", since
                ' both bytes are formatted as decimal numbers rather than characters; bytes 2 to 8
                ' become ReaderType.
                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count > 0) AndAlso (Rsp.Data.Item(0).Length = 9) Then

                    ' Initialize
                    mReaderInfo = New ReaderID

                    ' Store the version
                    mReaderInfo.Version = String.Format(
                       "{0}.{1}",
                       Rsp.Data.Item(0)(0),
                       Rsp.Data.Item(0)(1)
                    )

                    ' Extract the type
                    mReaderInfo.ReaderType = System.Text.Encoding.ASCII.GetString(
                       Rsp.Data.Item(0),
                       2,
                       7
                    )

                    ' Response succeed
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ''' <summary>
        ''' Like TurnRFOn and TurnRFOff, sends a command with no data and succeeds exactly when
        ''' TxCmdRxRsp does; the response body is not looked at.
        ''' </summary>
        Public Function ResetReader() As Boolean
            Dim Cmd As New PxCommand(CommandId.RESET_READER)
            Dim Rsp As PxResponse = Nothing

            Return TxCmdRxRsp(Cmd, Rsp)
        End Function

        Public Function TurnRFOn() As Boolean
            Dim Cmd As New PxCommand(CommandId.RF_ON)
            Dim Rsp As PxResponse = Nothing

            Return TxCmdRxRsp(Cmd, Rsp)
        End Function

        ''' <summary>
        ''' Also called by Disconnect, where any failure is ignored so that the transport still
        ''' closes.
        ''' </summary>
        Public Function TurnRFOff() As Boolean
            Dim Cmd As New PxCommand(CommandId.RF_OFF)
            Dim Rsp As PxResponse = Nothing

            Return TxCmdRxRsp(Cmd, Rsp)
        End Function

        ''' <summary>
        ''' Sends RF_POWER without data. RangeValue is written only when the reply holds exactly one
        ''' 1-byte record; otherwise it keeps the caller's value and False is returned.
        ''' </summary>
        Public Function PowerSupplyLevel(ByRef RangeValue As Byte) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.RF_POWER)
            Dim Rsp As PxResponse = Nothing

            If TxCmdRxRsp(Cmd, Rsp) Then
                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count = 1) AndAlso (Rsp.Data.Item(0).Length = 1) Then
                    RangeValue = Rsp.Data.Item(0)(0)
                    Result = True
                End If
            End If
            Return Result
        End Function

        ''' <summary>
        ''' Sends the one Parameter byte and, for any non-zero Parameter, decodes the whole single
        ''' record as ASCII into Value. The result follows the exchange alone: a reply of the wrong
        ''' shape, or Parameter 0, still returns True and leaves Value as the caller passed it.
        ''' </summary>
        Public Function GetStandAloneSettings(ByVal Parameter As Byte, ByRef Value As String) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.STANDALONE_SETTINGS)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As New NSN.Utility.ByteWriter(False)

            tmpWriter.Write(Parameter)
            Cmd.SetData(tmpWriter.Data)

            If TxCmdRxRsp(Cmd, Rsp) Then
                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count = 1) AndAlso (Rsp.Data.Item(0).Length > 0) Then

                    If Parameter = &H0 Then
                    Else
                        Value = System.Text.Encoding.ASCII.GetString(
                           Rsp.Data.Item(0),
                           0,
                           Rsp.Data.Item(0).Length
                        )

                    End If
                End If

                ' Response succeed
                Result = True
            End If

            ' Exit
            Return Result
        End Function

        ''' <summary>
        ''' Sends a single 0x00 data byte. RFTagType is reset to NoTag first, so every failing path
        ''' reports NoTag; on success the reply byte is cast straight to TagType with no range
        ''' check.
        ''' </summary>
        Public Function DetectChipType(ByVal ReturnId As Boolean, ByRef RFTagType As TagType) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.DETECT_CHIP)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As New NSN.Utility.ByteWriter(False)

            RFTagType = TagType.NoTag
            tmpWriter.Write(CByte(&H0))
            Cmd.SetData(tmpWriter.Data)

            ' Read
            If TxCmdRxRsp(Cmd, Rsp) Then

                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count = 1) AndAlso (Rsp.Data.Item(0).Length = 1) Then

                    ' Extract the type
                    RFTagType = CType(Rsp.Data.Item(0)(0), TagType)

                    ' Response succeed
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
#End Region

#Region "IO Commands"

        ''' <summary>
        ''' GetIO and SetIO share the IO command id: the read sends no data, while the write sends
        ''' the encoded Boolean and ignores the reply body.
        ''' </summary>
        Public Function GetIO(ByRef State As Byte) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.IO)
            Dim Rsp As PxResponse = Nothing

            ' Send/receive
            If TxCmdRxRsp(Cmd, Rsp) Then
                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count = 1) AndAlso (Rsp.Data.Item(0).Length = 1) Then
                    ' State is set only for a single 1-byte record; any other reply shape returns
                    ' False and leaves the caller's value in place.
                    State = Rsp.Data.Item(0)(0)
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        Public Function SetIO(ByVal OutputState As Boolean) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.IO)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As New NSN.Utility.ByteWriter(False)

            tmpWriter.Write(OutputState)
            Cmd.SetData(tmpWriter.Data)

            ' Send/receive
            Result = TxCmdRxRsp(Cmd, Rsp)

            ' Exit
            Return Result
        End Function

#End Region

#Region "C240 TAG"

        ''' <summary>
        ''' Sends the same two bytes that C240ReadBlockPage builds for block 0, page 0, and expects
        ''' one 8-byte record. CheckReader refuses C240 commands when the reader type is
        ''' P101_LIBRARY; that refusal returns False with CMD_NOT_SUPPORTED_BY_READER before
        ''' anything is sent.
        ''' </summary>
        Public Function C240ReadTagId(ByRef TagId As ULong) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.C240_READ)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As NSN.Utility.ByteWriter
            Dim tmpReader As NSN.Utility.ByteReader

            ' Check
            If (Not CheckReader(TagType.C240)) Then
                mError = SRAD_ERROR.CMD_NOT_SUPPORTED_BY_READER
                Return Result
            End If

            ' Set
            tmpWriter = New NSN.Utility.ByteWriter(False)
            ' The address byte carries the block in the high nibble and the page in the low
            ' nibble, so 0x00 is block 0, page 0; the second byte is the number of pages to read.
            tmpWriter.Write(CByte(&H0))
            tmpWriter.Write(CByte(&H1))
            Cmd.SetData(tmpWriter.Data)

            ' Send/receive
            If TxCmdRxRsp(Cmd, Rsp) Then
                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count = 1) AndAlso (Rsp.Data.Item(0).Length = 8) Then
                    tmpReader = New NSN.Utility.ByteReader(Rsp.Data.Item(0))
                    ' The 8 bytes are turned into TagId by the ByteReader, in the same way
                    ' C240ReadBlock and C240ReadBlockPage decode their pages.
                    TagId = tmpReader.ReadUInt64
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ' Block:             0-7
        ' [BlockData](4) = result
        Public Function C240ReadBlock(ByVal Block As Byte, ByRef BlockData() As ULong) As Boolean
            ' Reads all four pages of one block in a single request and returns them as four
            ' ULongs, one per 8-byte page, in the order received.
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.C240_READ)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As NSN.Utility.ByteWriter
            Dim tmpReader As NSN.Utility.ByteReader

            ' Check
            If (Not CheckReader(TagType.C240)) Then
                mError = SRAD_ERROR.CMD_NOT_SUPPORTED_BY_READER
                Return False
            End If

            ' Verify
            If Block < 1 OrElse Block > 7 Then Throw New ArgumentException("Invalid Block", "Block")
            ' The check above accepts blocks 1 to 7; block 0 is reached page by page through
            ' C240ReadBlockPage or C240ReadProtection. Clearing BlockData means a failed exchange
            ' returns Nothing rather than the caller's old array.
            BlockData = Nothing

            ' Set
            tmpWriter = New NSN.Utility.ByteWriter(False)
            ' Example: block 3 gives address 0x30 (page 0) with count 4, and the reply must then
            ' be 4 × 8 = 32 bytes.
            tmpWriter.Write(CByte(Block << 4))
            tmpWriter.Write(CByte(4))
            Cmd.SetData(tmpWriter.Data)

            ' Send/receive
            If TxCmdRxRsp(Cmd, Rsp) Then
                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count = 1) AndAlso (Rsp.Data.Item(0).Length = 32) Then
                    tmpReader = New NSN.Utility.ByteReader(Rsp.Data.Item(0))
                    BlockData = tmpReader.ReadUInt64Array(4)
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ' For Block 0, Page 2-3 are invalid, use C240ReadProtection
        Public Function C240ReadBlockPage(ByVal Block As Byte, ByVal Page As Byte, ByRef BlockData As ULong) As Boolean
            ' Reads one 8-byte page. Block must be 0 to 7 and Page 0 to 3, and pages 2 and 3 of
            ' block 0 are refused; because both arguments are Bytes, the "< 0" tests can never be
            ' true, so only the upper bounds take effect.
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.C240_READ)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As NSN.Utility.ByteWriter
            Dim tmpReader As NSN.Utility.ByteReader

            ' Check
            If (Not CheckReader(TagType.C240)) Then
                mError = SRAD_ERROR.CMD_NOT_SUPPORTED_BY_READER
                Return False
            End If

            ' Verify
            If Block < 0 Or Block > 7 Then Throw New ArgumentException("Invalid Block", "Block")
            ' The block-0 page test runs before the general page range test, so block 0 with page
            ' 2 reports "Invalid Page for Block 0" rather than "Invalid Page".
            If Block = 0 And (Page = 2 Or Page = 3) Then Throw New ArgumentException("Invalid Page for Block 0")
            If Page < 0 Or Page > 3 Then Throw New ArgumentException("Invalid Page", "Page")
            ' Assigning Nothing to a ULong sets it to 0, so any failure after this point hands
            ' back 0 in BlockData.
            BlockData = Nothing

            ' Set
            tmpWriter = New NSN.Utility.ByteWriter(False)
            ' Example: block 5, page 2 gives (5 << 4) + 2 = 0x52, and the count byte 1 asks for
            ' that single page.
            tmpWriter.Write(CByte((Block << 4) + Page))
            tmpWriter.Write(CByte(1))
            Cmd.SetData(tmpWriter.Data)

            ' Send/receive
            If TxCmdRxRsp(Cmd, Rsp) Then
                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count = 1) AndAlso (Rsp.Data.Item(0).Length = 8) Then
                    tmpReader = New NSN.Utility.ByteReader(Rsp.Data.Item(0))
                    BlockData = tmpReader.ReadUInt64
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ''' <summary>
        ''' Writes one 8-byte page. For block 0 only page 1 is accepted, which is the page
        ''' C240WriteProtection and C240ClearAccessRights write.
        ''' </summary>
        Public Function C240WriteBlockPage(ByVal Block As Byte, ByVal Page As Byte, ByVal BlockData As ULong) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.C240_WRITE)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As NSN.Utility.ByteWriter

            ' Check
            If (Not CheckReader(TagType.C240)) Then
                mError = SRAD_ERROR.CMD_NOT_SUPPORTED_BY_READER
                Return False
            End If

            ' Verify
            If Block < 0 Or Block > 7 Then Throw New ArgumentException("Invalid Block", "Block")
            If Block = 0 And Page <> 1 Then Throw New ArgumentException("Invalid Page for Block 0")
            If Page < 0 Or Page > 3 Then Throw New ArgumentException("Invalid Page", "Page")

            ' Set
            tmpWriter = New NSN.Utility.ByteWriter(False)
            ' Reads use (Block << 4) + Page, and this write adds 8 on top. Example: block 2, page
            ' 1 gives 0x20 + 8 + 1 = 0x29, followed by the 8 bytes of BlockData.
            tmpWriter.Write(CByte((Block << 4) + 8 + Page))
            tmpWriter.Write(BlockData)
            Cmd.SetData(tmpWriter.Data)

            ' Send/receive
            Result = TxCmdRxRsp(Cmd, Rsp)

            ' Exit
            Return Result
        End Function

        ''' <summary>
        ''' Checks one of the two passwords; any other enum value throws before the link is used.
        ''' TxCmdRxRsp returns True only for a non-error reply, so a rejected password shows up as
        ''' False, with mError holding the reader's error code.
        ''' </summary>
        Public Function C240CheckPassword(ByVal PasswordToCheck As C240Password, ByVal Password As ULong) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.C240_PASSWORD)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As NSN.Utility.ByteWriter

            ' Check
            If (Not CheckReader(TagType.C240)) Then
                mError = SRAD_ERROR.CMD_NOT_SUPPORTED_BY_READER
                Return False
            End If

            ' Verify
            If PasswordToCheck <> C240Password.Password0 AndAlso
               PasswordToCheck <> C240Password.Password1 Then Throw New ArgumentException("Invalid C240 Password", "PasswordToCheck")

            ' Set
            tmpWriter = New NSN.Utility.ByteWriter(False)
            ' The selector byte is the enum value plus 8, followed by the 64-bit password written
            ' by the Px-side ByteWriter.
            tmpWriter.Write(CByte(PasswordToCheck + 8))
            tmpWriter.Write(Password)
            Cmd.SetData(tmpWriter.Data)

            ' Send/receive
            If TxCmdRxRsp(Cmd, Rsp) Then
                ' Answer only if the password is valid...
                Result = Not Rsp.IsError
            End If

            ' Exit
            Return Result
        End Function

        ''' <summary>
        ''' Logs in with Password0 using Password1, then writes Password2 into block 0 page 1,
        ''' stopping at the first failure. The specific ErrorId replaces whatever TxCmdRxRsp left in
        ''' mError, so LastStatusCode tells which step failed. The function name serves as the
        ''' result variable throughout.
        ''' </summary>
        Public Function C240ClearAccessRights() As Boolean
            C240ClearAccessRights = False

            C240ClearAccessRights = C240CheckPassword(C240Password.Password0, Password1)
            If C240ClearAccessRights Then
                ' The write goes through C240WriteBlockPage, which repeats the CheckReader test
                ' that this reader type has already passed for the login.
                C240ClearAccessRights = C240WriteBlockPage(0, 1, Password2)
                If Not C240ClearAccessRights Then
                    mError = ErrorId.ClearAccessRightsFailed
                End If
            Else
                mError = ErrorId.LoginFailed
            End If
        End Function

        ''' <summary>
        ''' Block 0 page 1 is the one block-0 page that both C240ReadBlockPage and
        ''' C240WriteBlockPage accept, so the protection word is read and written there.
        ''' </summary>
        Public Function C240ReadProtection(ByRef Protection As ULong) As Boolean
            Return Me.C240ReadBlockPage(0, 1, Protection)
        End Function

        Public Function C240WriteProtection(ByVal Protection As ULong) As Boolean
            Return Me.C240WriteBlockPage(0, 1, Protection)
        End Function

#End Region


#Region "ISO15693"

        ''' <summary>
        ''' Wraps one ISO15693 command in a Px ISO15693 frame. A reply with exactly one record is
        ''' parsed into Response and returns True even when that ISO reply is itself an error, so
        ''' callers must test Response.IsError. Every caller in this class sets WaitReply, so for
        ''' them a missing or multi-record reply returns False and Response stays as passed in.
        ''' </summary>
        Public Function ISOCmdExec(
            ByVal RequestType As PxISO15693CommandFlags,
            ByVal ISOCmd As ISO.ISO15693Command,
            ByRef Response As ISO.ISO15693Response
         ) As Boolean
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.ISO15693)
            Dim Rsp As PxResponse = Nothing

            ' Wrap ISO Command inside PxCommand
            Dim tmpWriter As New NSN.Utility.ByteWriter(False)
            ' The frame is laid out as the RequestType byte (Px flags such as WaitReply and
            ' WriteRequest), the ISO flag byte, the ISO command id, then the ISO data, in that
            ' order.
            tmpWriter.Write(CByte(RequestType))
            tmpWriter.Write(CType(ISOCmd.Flags, Byte))
            tmpWriter.Write(ISOCmd.CmdId)
            tmpWriter.Write(ISOCmd.Data)
            Cmd.SetData(tmpWriter.Data)

            ' Send/receive
            If TxCmdRxRsp(Cmd, Rsp) Then

                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count = 1) Then
                    ' Pass
                    Response = ISO.ISO15693Response.TryParse(Rsp.Data.Item(0))
                    Result = True

                Else

                    ' Waiting Pass command but did not get complete response: only a command sent
                    ' without WaitReply succeeds without its one reply.
                    Rsp.SetData(Rsp.Data)
                    ' Example: a RequestType with only WriteRequest set gives (RequestType And
                    ' WaitReply) = 0, so the call counts as done even though no single reply
                    ' record arrived.
                    Result = (RequestType And PxISO15693CommandFlags.WaitReply) = 0
                End If
            End If

            ' Exit
            Return Result
        End Function

        ''' <summary>
        ''' Wraps the command itself instead of calling ISOCmdExec, because an inventory answers
        ''' with one record per tag and ISOCmdExec only accepts a single record.
        ''' </summary>
        Public Function ISOInventory(ByRef TagList As List(Of ISO.TagInfo)) As Boolean
            Dim Result As Boolean = False

            ' Set
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.Invetory Or
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate,
                ISO.CommandId.Inventory
            )
            ' TagList is replaced with an empty list before anything is sent, so on failure the
            ' caller gets an empty list rather than its old contents.
            TagList = New List(Of ISO.TagInfo)
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            ' The ISO data for the inventory is the single byte 0x00.
            tmpWriter.Write(CByte(&H0))
            ISOCmd.SetData(tmpWriter.Data)

            ' Wrap ISO Command inside Px Command
            Dim Cmd As New PxCommand(CommandId.ISO15693)
            Dim Rsp As PxResponse = Nothing
            tmpWriter = New NSN.Utility.ByteWriter(False)
            tmpWriter.Write(CByte(PxISO15693CommandFlags.WaitReply))
            tmpWriter.Write(CByte(ISOCmd.Flags))
            tmpWriter.Write(ISOCmd.CmdId)
            tmpWriter.Write(ISOCmd.Data)
            Cmd.SetData(tmpWriter.Data)

            ' TxCmdRxRsp
            If TxCmdRxRsp(Cmd, Rsp) Then
                If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count > 0) Then
                    For Each bytes As Byte() In Rsp.Data
                        ' Layout of each record: byte 0 is checked, and records whose low nibble
                        ' is not zero are skipped; byte 1 holds the information flags, byte 2 the
                        ' DSFID, and bytes 3 to 10 the UID, so each kept record must be at least
                        ' 11 bytes long.
                        If (bytes(0) And &HF) = 0 Then
                            Dim ti As New ISO.TagInfo
                            ti.InformationFlag = CType(bytes(1), ISO.InfoFlag)
                            ti.DSFID = bytes(2)
                            ' BitConverter uses the machine's byte order, so on a little-endian
                            ' machine byte 3 becomes the least significant byte of the UID.
                            ti.UID = BitConverter.ToUInt64(bytes, 3)
                            TagList.Add(ti)
                        End If
                    Next
                    ' True whenever the reply had at least one record, even if every record was
                    ' filtered out and TagList ends up empty.
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ' ISOInventory
        Public Function ISOInventory(ByRef TagList As List(Of ULong)) As Boolean
            ' Returns True only when at least one tag was found. TagList is assigned only in that
            ' case, so with no tags the caller's list variable is left unchanged.
            Dim Result As Boolean = False
            Dim ISOTagList As New List(Of ISO.TagInfo)

            ' Invoke inventory
            If ISOInventory(ISOTagList) Then
                If (Not ISOTagList Is Nothing) AndAlso (ISOTagList.Count > 0) Then
                    TagList = New List(Of ULong)
                    For Each ti As ISO.TagInfo In ISOTagList
                        TagList.Add(ti.UID)
                    Next
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ''' <summary>
        ''' Runs without the AddressedMode flag and sends no UID. ISOTagInfo is cleared first, and
        ''' an ISO error reply stores the tag's ErrId in mError.
        ''' </summary>
        Public Function ISOGetSystemInfo(ByRef ISOTagInfo As ISO.TagInfo) As Boolean
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate,
                ISO.CommandId.GetSystemInfo
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            ISOTagInfo = Nothing
            If ISOCmdExec(
                PxISO15693CommandFlags.WaitReply,
                ISOCmd,
                ISORsp
            ) Then

                ' Success
                If (Not ISORsp.IsError) Then
                    ' Result depends only on the ISO error flag; what TryParse returns is passed
                    ' through unchanged.
                    ISOTagInfo = ISO.TagInfo.TryParse(ISORsp)
                    Result = True
                Else
                    mError = ISORsp.ErrId
                End If
            End If

            ' Exit
            Return Result
        End Function

        ' [BlockStatus](NumberOfBlocks)  []byte{&H00 = Write, &H01-Reserve, &H02-Locked}
        ' Invoke ISOCmdExec
        Public Function ISOGetMultipleBlockSecurityStatus(
            ByVal UID As ULong,
            ByVal FirstBlockNumber As Byte,
            ByVal NumberOfBlocks As Byte,
            ByRef BlockStatus() As Byte
         ) As Boolean
            ' Addressed variant: the data is the UID, then FirstBlockNumber, then the block count
            ' minus one, all written by the ISO-side ByteWriter(True).
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.AddressedMode Or
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate,
                ISO.CommandId.GetMultiBlockSecurityStatus
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Verify
            If NumberOfBlocks = 0 Then Throw New ArgumentException("Invalid Number of Blocks", "NumberOfBlocks")
            ' Rejects ranges that reach past 255: first block 250 with 10 blocks gives 260 and
            ' throws, while 250 with 5 gives 255 and passes. CInt keeps the sum from overflowing a
            ' Byte.
            If (CInt(FirstBlockNumber) + NumberOfBlocks) > 255 Then Throw New ArgumentException("Invalid Combination of First Block and Number of Blocks", "FirstBlock, NumberOfBlocks")
            BlockStatus = Nothing

            ' Set
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            tmpWriter.Write(FirstBlockNumber)
            ' The count goes out minus one, so 4 blocks are sent as 3.
            tmpWriter.Write(CByte(NumberOfBlocks - 1))
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply,
               ISOCmd,
               ISORsp
            ) Then
                ' The ISO error flag is not checked here; only the length decides. With 4 blocks
                ' the reply must be 10 bytes, and bytes 6 to 9 are copied. A length mismatch
                ' returns False while mError still reads NONE from the successful exchange.
                If ISORsp.Data.Length = NumberOfBlocks + 6 Then

                    ' Allocate
                    ' calculate/assign
                    ReDim BlockStatus(NumberOfBlocks - 1)
                    Array.Copy(
                       ISORsp.Data,
                       6,
                       BlockStatus,
                       0,
                       NumberOfBlocks
                    )
                    ' Reversing swaps the received order: the byte at offset 6 + NumberOfBlocks -
                    ' 1 ends up at index 0, and the byte at offset 6 ends up last.
                    Array.Reverse(BlockStatus)

                    ' Success
                    Result = True

                Else
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOGetMultipleBlockSecurityStatus(
            ByVal FirstBlockNumber As Byte,
            ByVal NumberOfBlocks As Byte,
            ByRef BlockStatus() As Byte
         ) As Boolean
            ' Non-addressed twin of the method above, with the same argument checks, length rule
            ' and reversal, but without the AddressedMode flag and with no UID in the data.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.SingleSubCarrier,
                ISO.CommandId.GetMultiBlockSecurityStatus
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Verify
            If NumberOfBlocks = 0 Then Throw New ArgumentException("Invalid Number of Blocks", "NumberOfBlocks")
            If (CInt(FirstBlockNumber) + NumberOfBlocks) > 255 Then Throw New ArgumentException("Invalid Combination of First Block and Number of Blocks", "FirstBlock, NumberOfBlocks")
            BlockStatus = Nothing

            ' Set
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(FirstBlockNumber)
            tmpWriter.Write(CByte(NumberOfBlocks - 1))
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply,
               ISOCmd,
               ISORsp
            ) Then
                If ISORsp.Data.Length = NumberOfBlocks + 6 Then

                    ' Allocate
                    ' calculate/assign
                    ReDim BlockStatus(NumberOfBlocks - 1)
                    Array.Copy(
                       ISORsp.Data,
                       6,
                       BlockStatus,
                       0,
                       NumberOfBlocks
                    )
                    Array.Reverse(BlockStatus)

                    ' Success
                    Result = True

                Else
                End If
            End If

            ' Exit
            Return Result
        End Function

        Public Function ISOLockBlock(
            ByVal UID As ULong,
            ByVal BlockNumber As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Lock and write commands send WriteRequest alongside WaitReply in the Px flags, and
            ' WriteOptionFlag separately adds the ISO WriteOption request flag. Success requires
            ' an error-free ISO reply; otherwise its ErrId goes to mError.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.AddressedMode Or
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate,
                ISO.CommandId.LockBlock
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then
                ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            End If
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            ' The UID goes first, then the block number, both written by the ISO-side
            ' ByteWriter(True).
            tmpWriter.Write(UID)
            tmpWriter.Write(BlockNumber)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOLockBlock(
            ByVal BlockNumber As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Non-addressed twin of the block lock: the data is just the block number, and the
            ' flag and result handling are the same.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.SingleSubCarrier,
                ISO.CommandId.LockBlock
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then
                ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            End If
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(BlockNumber)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ' UID          in:   First relevant byte first.  Invoke Reverse
        ' BlockData() out:   First relevant byte first.  Invoke Array.Revers.  Use item(BlockSize-1) if less than 4
        ' BlockSize        :   0x4 = Standard.
        Public Function ISOReadSingleBlock(
            ByVal UID As ULong,
            ByVal BlockNumber As Byte,
            ByRef BlockData() As Byte,
            ByVal BlockSize As Byte
         ) As Boolean
            ' Addressed single-block read. A reply whose length is not exactly BlockSize returns
            ' False with mError left at NONE, and BlockData stays Nothing; an ISO error stores the
            ' tag's ErrId instead.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.AddressedMode,
                ISO.CommandId.ReadSingleBlock
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            BlockData = Nothing
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            tmpWriter.Write(BlockNumber)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                ElseIf (ISORsp.Data Is Nothing) OrElse (ISORsp.Data.Length <> BlockSize) Then
                Else

                    ' Allocate
                    ' calculate/assign
                    ReDim BlockData(BlockSize - 1)
                    Array.Copy(
                       ISORsp.Data,
                       0,
                       BlockData,
                       0,
                       BlockSize
                    )
                    ' The received bytes are reversed: a reply of 11 22 33 44 yields BlockData =
                    ' 44 33 22 11. ISOReadMultipleBlocks does not reverse, so the two reads hand
                    ' back bytes in opposite orders.
                    Array.Reverse(BlockData)

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOReadSingleBlock(
            ByVal BlockNumber As Byte,
            ByRef BlockData() As Byte,
            ByVal BlockSize As Byte
         ) As Boolean
            ' Non-addressed twin of the single-block read: the data holds only the block number,
            ' and the length check and reversal match the addressed read.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate,
                ISO.CommandId.ReadSingleBlock
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            BlockData = Nothing
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(BlockNumber)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                ElseIf (ISORsp.Data Is Nothing) OrElse (ISORsp.Data.Length <> BlockSize) Then
                Else

                    ' Allocate
                    ' calculate/assign
                    ReDim BlockData(BlockSize - 1)
                    Array.Copy(
                       ISORsp.Data,
                       0,
                       BlockData,
                       0,
                       BlockSize
                    )
                    Array.Reverse(BlockData)

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ' Invoke ISOCmdExec
        Public Function ISOReadMultipleBlocks(
            ByVal UID As ULong,
            ByVal FirstBlock As Byte,
            ByVal NumBlocks As Byte,
            ByRef BlockData() As Byte,
            ByVal BlockSize As Byte
         ) As Boolean
            ' Reads NumBlocks consecutive blocks in one request and returns them as one flat array
            ' in received order, with no reversal. The expected length NumBlocks × BlockSize
            ' passes through CByte, so the product has to fit in a byte; ISOReadTagBuffer keeps
            ' each request at 72 bytes or less.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.AddressedMode,
                ISO.CommandId.ReadMultipleBlocks
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            BlockData = Nothing
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            tmpWriter.Write(FirstBlock)
            tmpWriter.Write(CByte(NumBlocks - 1)) ' UBYTE (The '-1' is used so a 0 can mean 1 
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                ElseIf (ISORsp.Data Is Nothing) OrElse
                    (ISORsp.Data.Length <> CByte(NumBlocks * BlockSize)) Then
                Else

                    ' Allocate
                    ' calculate/assign
                    ReDim BlockData(CByte(NumBlocks * BlockSize) - 1)
                    Array.Copy(
                       ISORsp.Data,
                       0,
                       BlockData,
                       0,
                       CByte(NumBlocks * BlockSize)
                    )

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOReadMultipleBlocks(
            ByVal FirstBlock As Byte,
            ByVal NumBlocks As Byte,
            ByRef BlockData() As Byte,
            ByVal BlockSize As Byte
         ) As Boolean
            ' Non-addressed twin of the multi-block read: the data is FirstBlock and NumBlocks - 1
            ' only, with the same length rule and flat copy.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
               ISO.RequestFlags.HighDataRate Or
               ISO.RequestFlags.SingleSubCarrier,
               ISO.CommandId.ReadMultipleBlocks
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            BlockData = Nothing
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(FirstBlock)
            tmpWriter.Write(CByte(NumBlocks - 1)) ' UBYTE (The '-1' is used so a 0 can mean 1 
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
                PxISO15693CommandFlags.WaitReply,
                ISOCmd,
                ISORsp
             ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                ElseIf (ISORsp.Data Is Nothing) OrElse
                    (ISORsp.Data.Length <> CByte(NumBlocks * BlockSize)) Then
                Else

                    ' Allocate
                    ' calculate/assign
                    ReDim BlockData(CByte(NumBlocks * BlockSize) - 1)
                    Array.Copy(
                       ISORsp.Data,
                       0,
                       BlockData,
                       0,
                       CByte(NumBlocks * BlockSize)
                    )

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        ' BlockData( BlockSize-1 )
        Public Function ISOWriteSingleBlock(
            ByVal UID As ULong,
            ByVal Block As Byte,
            ByVal BlockData() As Byte,
            ByVal BlockSize As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Addressed write of one block. ReDim Preserve on the ByVal array allocates a new
            ' array local to this call, so the caller's array is not resized. Shorter input is
            ' padded with zeros and longer input is cut: 6 bytes with BlockSize 4 send only the
            ' first 4.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.AddressedMode Or
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate,
                ISO.CommandId.WriteSingleBlock
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Resize array to appropriate size.
            ReDim Preserve BlockData(BlockSize - 1)

            ' Set
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            tmpWriter.Write(Block)
            tmpWriter.Write(BlockData)
            ' With WriteOptionFlag set, the ISO WriteOption flag is added and one extra byte,
            ' 0x20, is appended after the block data.
            If WriteOptionFlag Then
                ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
                tmpWriter.Write(CByte(&H20))
            End If
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOWriteSingleBlock(
            ByVal Block As Byte,
            ByVal BlockData() As Byte,
            ByVal BlockSize As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Non-addressed twin of the single-block write: the data is the block number then the
            ' block data, with the same padding and WriteOption handling.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.SingleSubCarrier,
                ISO.CommandId.WriteSingleBlock
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Resize array to appropriate size.
            ReDim Preserve BlockData(BlockSize - 1)

            ' Set
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(Block)
            tmpWriter.Write(BlockData)
            If WriteOptionFlag Then
                ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
                tmpWriter.Write(CByte(&H20))
            End If
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        Private Function ISOWriteMultipleBlocks(
            ByVal UID As ULong,
            ByVal FirstBlockNumber As Byte,
            ByVal NumberOfBlocks As Byte,
            ByVal BlockData() As Byte,
            ByVal WriteOptionFlag As Boolean,
            ByVal BlockSize As Byte
         ) As Boolean
            ' Sends the UID, the first block, the count minus one and the data in one addressed
            ' request. It returns ISOCmdExec's result directly, without testing the ISO error flag
            ' or setting mError as the other write methods do.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.AddressedMode,
                ISO.CommandId.WriteMultipleBlocks
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            ReDim Preserve BlockData(BlockSize - 1)
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            tmpWriter.Write(FirstBlockNumber)
            tmpWriter.Write(CByte(NumberOfBlocks - 1))
            tmpWriter.Write(BlockData)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            Return ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            )
        End Function

        Public Function ISOReadTagBuffer(
            ByVal UID As ULong,
            ByVal StartBlock As Byte,
            ByVal BlocksToRead As Byte,
            ByRef BlockData() As Byte,
            Optional ByVal BlockSize As Byte = 4
         ) As Boolean
            ' Splits the read into ISOReadMultipleBlocks requests of at most 72 bytes each and
            ' copies every chunk into place in one result array.
            ISOReadTagBuffer = False
            BlockData = Nothing

            Dim MaxBlockRead As Integer
            Dim LastBlock As Integer
            Dim DestBlockIndex As Integer
            Dim TempBlockData() As Byte
            Dim tmpSingleTagBuffer() As Byte
            Dim BlocksToReadNow As Integer
            Dim tmpStartingDataIndex As Integer

            ' 72 \ BlockSize gives the blocks per request: 18 for 4-byte blocks and 9 for 8-byte
            ' blocks. A BlockSize of 0 makes this integer division throw DivideByZeroException.
            MaxBlockRead = ((72 \ BlockSize))
            ReDim TempBlockData((BlocksToRead * BlockSize) - 1)
            LastBlock = StartBlock + BlocksToRead - 1
            ' Example: StartBlock 10 with 40 blocks of 4 bytes gives requests for blocks 10-27,
            ' 28-45 and 46-49 (18, 18 and 4 blocks). With BlocksToRead 0 the loop never runs, and
            ' an empty array is returned with True.
            For DestBlockIndex = StartBlock To LastBlock Step MaxBlockRead
                BlocksToReadNow = MaxBlockRead
                If DestBlockIndex + MaxBlockRead - 1 > LastBlock Then
                    BlocksToReadNow = LastBlock - DestBlockIndex + 1
                End If
                ReDim tmpSingleTagBuffer((BlocksToReadNow * BlockSize) - 1)
                If Not ISOReadMultipleBlocks(UID, CByte(DestBlockIndex), CByte(BlocksToReadNow), tmpSingleTagBuffer, BlockSize) Then
                    ' Any failed chunk aborts with False, and BlockData stays Nothing even if
                    ' earlier chunks were read.
                    Return False
                End If
                ' The position in the result follows the block distance from StartBlock: in the
                ' example above, the chunk starting at block 28 lands at byte (28 - 10) × 4 = 72.
                tmpStartingDataIndex = (DestBlockIndex - StartBlock) * BlockSize
                Array.Copy(tmpSingleTagBuffer, 0, TempBlockData, tmpStartingDataIndex, tmpSingleTagBuffer.Length)
            Next
            BlockData = TempBlockData
            Return True
        End Function
        ''' <summary>
        ''' Non-addressed twin of the chunked read above, with the same chunk size and offsets,
        ''' calling the non-addressed ISOReadMultipleBlocks.
        ''' </summary>
        Public Function ISOReadTagBuffer(
            ByVal StartBlock As Byte,
            ByVal BlocksToRead As Byte,
            ByRef BlockData() As Byte,
            Optional ByVal BlockSize As Byte = 4
         ) As Boolean
            ISOReadTagBuffer = False
            BlockData = Nothing

            Dim MaxBlockRead As Integer
            Dim LastBlock As Integer
            Dim DestBlockIndex As Integer
            Dim TempBlockData() As Byte
            Dim tmpSingleTagBuffer() As Byte
            Dim BlocksToReadNow As Integer
            Dim tmpStartingDataIndex As Integer

            ' Example: StartBlock 0, BlocksToRead 20 and BlockSize 8 give 9 blocks per request and
            ' requests for blocks 0-8, 9-17 and 18-19.
            MaxBlockRead = ((72 \ BlockSize))
            ReDim TempBlockData((BlocksToRead * BlockSize) - 1)
            LastBlock = StartBlock + BlocksToRead - 1
            For DestBlockIndex = StartBlock To LastBlock Step MaxBlockRead
                BlocksToReadNow = MaxBlockRead
                If DestBlockIndex + MaxBlockRead - 1 > LastBlock Then
                    BlocksToReadNow = LastBlock - DestBlockIndex + 1
                End If
                ReDim tmpSingleTagBuffer((BlocksToReadNow * BlockSize) - 1)
                If Not ISOReadMultipleBlocks(CByte(DestBlockIndex), CByte(BlocksToReadNow), tmpSingleTagBuffer, BlockSize) Then
                    Return False
                End If
                tmpStartingDataIndex = (DestBlockIndex - StartBlock) * BlockSize
                ' In that example the chunk starting at block 9 goes to offset 9 × 8 = 72, and the
                ' one at block 18 to offset 144.
                Array.Copy(tmpSingleTagBuffer, 0, TempBlockData, tmpStartingDataIndex, tmpSingleTagBuffer.Length)
            Next
            BlockData = TempBlockData
            Return True
        End Function

        ' BlockData( MaxIndex = BlocksToWrite x BlockSize)
        Public Function ISOWriteTagBuffer(
            ByVal StartBlock As Byte,
            ByVal BlocksToWrite As Integer,
            ByVal BlockData() As Byte,
            ByVal BlockSize As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Writes BlocksToWrite blocks one at a time through the non-addressed
            ' ISOWriteSingleBlock. BlockData is resized first, padding with zeros or cutting, so
            ' that every block has BlockSize bytes to copy.
            Dim BytesWritten As Integer = 0
            Dim tmpSingleTagBuffer(BlockSize - 1) As Byte

            ' Set
            ReDim Preserve BlockData((BlocksToWrite * BlockSize) - 1)

            ' The loop bound runs one past the last block, but the Exit For below stops it once
            ' BlocksToWrite × BlockSize bytes have been sent. Example: StartBlock 5 and 3 blocks
            ' of 4 bytes write blocks 5, 6 and 7; after block 7 BytesWritten is 12 and the loop
            ' exits.
            For Block As Integer = StartBlock To StartBlock + BlocksToWrite

                ' Assign
                Array.Copy(BlockData, BytesWritten, tmpSingleTagBuffer, 0, BlockSize)
                BytesWritten += BlockSize

                ' Write
                If Not ISOWriteSingleBlock(CByte(Block), tmpSingleTagBuffer, BlockSize, WriteOptionFlag) Then
                    ' Stops at the first failed block. Blocks already written stay written, and
                    ' mError describes the block that failed.
                    Return False
                End If

                ' Done?
                If BytesWritten >= BlocksToWrite * BlockSize Then
                    Exit For
                End If
            Next

            Return True
        End Function
        ' BlockData( MaxIndex = BlocksToWrite x BlockSize)
        Public Function ISOWriteTagBuffer(
            ByVal UID As ULong,
            ByVal StartBlock As Byte,
            ByVal BlocksToWrite As Integer,
            ByVal BlockData() As Byte,
            ByVal BlockSize As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Addressed twin of the buffer write: the slicing and stopping rule are identical, and
            ' each block is sent with the UID.
            Dim BytesWritten As Integer = 0
            Dim tmpSingleTagBuffer(BlockSize - 1) As Byte

            ' Set
            ReDim Preserve BlockData((BlocksToWrite * BlockSize) - 1)

            For Block As Integer = StartBlock To StartBlock + BlocksToWrite

                ' Assign
                Array.Copy(BlockData, BytesWritten, tmpSingleTagBuffer, 0, BlockSize)
                BytesWritten += BlockSize

                ' Write
                If Not ISOWriteSingleBlock(UID, CByte(Block), tmpSingleTagBuffer, BlockSize, WriteOptionFlag) Then
                    Return False
                End If

                ' Done?
                If BytesWritten >= BlocksToWrite * BlockSize Then
                    Exit For
                End If
            Next

            Return True
        End Function

        Public Function ISOWriteDSFID(
            ByVal UID As ULong,
            ByVal DSFID As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Addressed write of the DSFID byte after the UID. Success means an error-free ISO
            ' reply; otherwise the tag's ErrId goes to mError.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.AddressedMode Or
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate,
                ISO.CommandId.WriteDSFID
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            tmpWriter.Write(DSFID)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOWriteDSFID(
            ByVal DSFID As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Non-addressed DSFID write: the data is only the DSFID byte, and the result rules are
            ' the same as for the addressed write.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.SingleSubCarrier,
                ISO.CommandId.WriteDSFID
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(DSFID)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        Public Function ISOLockDSFID(
            ByVal UID As ULong,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Addressed DSFID lock: the data holds only the UID, and WriteOptionFlag adds the ISO
            ' WriteOption flag.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.AddressedMode,
                ISO.CommandId.LockDSFID
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOLockDSFID(
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Non-addressed DSFID lock: no data is set on the ISO command, so only its flags and
            ' command id carry the request.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.SingleSubCarrier,
                ISO.CommandId.LockDSFID
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        Public Function ISOWriteAFI(
            ByVal UID As ULong,
            ByVal AFI As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Addressed AFI write: the data is the UID then the AFI byte, and an ISO error reply
            ' stores its ErrId in mError.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.AddressedMode,
                ISO.CommandId.WriteAFI
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            tmpWriter.Write(AFI)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOWriteAFI(
            ByVal AFI As Byte,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Non-addressed AFI write: the data is only the AFI byte.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.SingleSubCarrier,
                ISO.CommandId.WriteAFI
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(AFI)
            ISOCmd.SetData(tmpWriter.Data)


            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

        Public Function ISOLockAFI(
            ByVal UID As ULong,
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Addressed AFI lock: the data holds only the UID.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
                ISO.RequestFlags.SingleSubCarrier Or
                ISO.RequestFlags.HighDataRate Or
                ISO.RequestFlags.AddressedMode,
                ISO.CommandId.LockAFI
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption
            Dim tmpWriter As New NSN.Utility.ByteWriter(True)
            tmpWriter.Write(UID)
            ISOCmd.SetData(tmpWriter.Data)

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function ISOLockAFI(
            ByVal WriteOptionFlag As Boolean
         ) As Boolean
            ' Non-addressed AFI lock: no data is set on the ISO command, and the result follows
            ' the ISO error flag as in the other lock methods.
            Dim Result As Boolean = False
            Dim ISOCmd As New ISO.ISO15693Command(
               ISO.RequestFlags.HighDataRate Or
               ISO.RequestFlags.SingleSubCarrier,
               ISO.CommandId.LockAFI
            )
            Dim ISORsp As ISO.ISO15693Response = Nothing

            ' Set
            If WriteOptionFlag Then ISOCmd.Flags = ISOCmd.Flags Or ISO.RequestFlags.WriteOption

            ' ISOCmdExec
            If ISOCmdExec(
               PxISO15693CommandFlags.WaitReply Or PxISO15693CommandFlags.WriteRequest,
               ISOCmd,
               ISORsp
            ) Then

                ' Success?
                If ISORsp.IsError Then

                    ' Error
                    mError = ISORsp.ErrId

                Else

                    ' Success
                    Result = True
                End If
            End If

            ' Exit
            Return Result
        End Function

#End Region

#Region "C270"

        Public Function C270Inventory(ByVal FamilyCode As Byte,
                                      ByVal ApplicationNumber As Byte,
                                      ByVal NumTimeSlots As Byte,
                                      ByVal NumBlocks As Byte,
                                      ByVal FirstBlock As Byte,
                                      ByVal MaxRound As Byte,
                                      ByVal MaxChips As Byte,
                                      ByRef C270Tags As List(Of ULong)) As Boolean
            ' Runs a C270 inventory with the given selection and anti-collision settings, then
            ' rebuilds 64-bit ids from the block records the reader returns. C270Tags is Nothing
            ' on every failing path and an empty list after an error-free reply with no records.
            ' True is returned only when records were present.
            Dim Result As Boolean = False
            Dim Cmd As New PxCommand(CommandId.C270_INVENTORY)
            Dim Rsp As PxResponse = Nothing
            Dim tmpWriter As NSN.Utility.ByteWriter

            ' Set
            C270Tags = Nothing

            ' Verify
            Select Case NumTimeSlots
                ' Time Slots must be a power of 2
                Case 1, 4, 8, 16, 32, 64, 128
                    ' Do nothing.  Is ok
                Case Else
                    ' Time-slot counts other than 1, 4, 8, 16, 32, 64 and 128 throw before
                    ' anything is sent; 2 is not accepted.
                    Throw New ArgumentOutOfRangeException("NumTimeSlots", "Invalid " &
                       "Number of Time Slots: " & vbCrLf & "Must be 1,4,8,16,32,64, or 128")
            End Select
            If MaxRound > &H3F Then Throw New ArgumentOutOfRangeException("MaxRound",
               "Invalid Maximum Round: Cannot be greater than 0x3F")
            If MaxChips > &H3F Then Throw New ArgumentOutOfRangeException("MaxChips",
               "Invalid Maximum Chips: Cannot be greater than 0x3F")
            ' Example: FirstBlock 14 with 3 blocks gives 16 and throws, while FirstBlock 0 with 2
            ' blocks gives 1 and passes.
            If FirstBlock + NumBlocks - 1 > 15 Then Throw New ArgumentException("First Block " &
               "and Number of Blocks to Read must follow the rule: Fb + Nb - 1 <= 15")

            ' Set
            tmpWriter = New NSN.Utility.ByteWriter(False)
            tmpWriter.Write(CByte(&H0)) ' <DI0> (Do not change it)
            tmpWriter.Write(CByte(&H0)) ' <DI1_8>
            tmpWriter.Write(FamilyCode)
            tmpWriter.Write(ApplicationNumber)
            tmpWriter.Write(NumTimeSlots)
            ' The block count goes out minus one, as in the ISO block reads: 2 blocks are sent as
            ' 1.
            tmpWriter.Write(CByte(NumBlocks - 1))
            tmpWriter.Write(FirstBlock)
            tmpWriter.Write(MaxRound)
            tmpWriter.Write(MaxChips)
            Cmd.SetData(tmpWriter.Data)

            If TxCmdRxRsp(Cmd, Rsp) Then
                If Rsp.IsError Then
                    mError = Rsp.ErrId
                Else
                    ' Allocate mem
                    C270Tags = New List(Of ULong)

                    ' Used for flagging first array
                    Dim FirstArray As Boolean

                    ' Used for tracking index of first array to reconstruct the tags
                    Dim FirstArrayIndex As Integer

                    ' Resulting Data
                    If (Not Rsp.Data Is Nothing) AndAlso (Rsp.Data.Count > 0) Then
                        ' Reset flag
                        FirstArray = False
                        FirstArrayIndex = 0

                        ' One record per block read: NumBlocks records from FirstBlock for each
                        ' chip. A chip's UID is its block 0 (low half) and block 1 (high half).
                        Dim Index As Integer = 0
                        For Each Data As Byte() In Rsp.Data
                            ' Mod binds tighter than +, so the case value is FirstBlock + (Index
                            ' Mod NumBlocks). With FirstBlock 0 and NumBlocks 2 the records
                            ' alternate 0, 1, 0, 1: a 0 marks the low half and the following 1
                            ' completes the id. With FirstBlock above 0 the value is never 0,
                            ' FirstArray never turns True, and no ids are added even though True
                            ' is returned.
                            Select Case FirstBlock + Index Mod NumBlocks
                                Case 0
                                    FirstArray = True
                                    FirstArrayIndex = Index
                                Case 1
                                    If FirstArray Then
                                        ' Example: for records 2 (block 0) and 3 (block 1), the id
                                        ' is the first 4 bytes of record 3 read as a UInt32 and
                                        ' shifted left 32, Or the first 4 bytes of record 2.
                                        ' Clearing FirstArray stops a later block-1 record from
                                        ' pairing with a block 0 that has already been used.
                                        C270Tags.Add((CULng(New NSN.Utility.ByteReader(Data).ReadUInt32()) << 32) Or
                                                     New NSN.Utility.ByteReader(Rsp.Data(FirstArrayIndex)).ReadUInt32())
                                        FirstArray = False
                                    End If
                            End Select
                            Index += 1
                        Next
                        Result = True
                    End If
                End If
            End If

            ' Exit
            Return Result
        End Function
        Public Function C270Inventory(ByRef C270Tags As List(Of ULong)) As Boolean
            ' The defaults read exactly blocks 0 and 1, the two records the id rebuild needs, with
            ' 8 time slots, MaxRound 3 and MaxChips 8.
            Return Me.C270Inventory(&H0, _
                                    &H0, _
                                    8, _
                                    2, _
                                    0, _
                                    3, _
                                    8, _
                                    C270Tags)
        End Function

#End Region

#Region "Status"

        Public ReadOnly Property IsConnected() As Boolean
            Get
                ' True only while the transport is open and the identity query made by the last
                ' Connect succeeded.
                Return mStxE2 IsNot Nothing AndAlso
                       mStxE2.IsConnected AndAlso
                       mConnectionStatus
            End Get
        End Property

        Public ReadOnly Property LastStatusCode() As Integer
            Get
                ' Returns whatever the last call left: a Px status from TxCmdRxRsp,
                ' CMD_NOT_SUPPORTED_BY_READER from a CheckReader refusal, an ErrorId from
                ' C240ClearAccessRights, or an ISO ErrId.
                Return mError
            End Get
        End Property

        Public ReadOnly Property LastStatusMessage() As String
            Get
                ' Decodes mError with the reader's table. After an ISO error use
                ' LastISOStatusMessage instead, because the two tables reuse numbers: 1 is "RFID
                ' Reader Is Not Active" here and "No Tag" there.
                Return ErrorMsg(mError)
            End Get
        End Property

        Public ReadOnly Property LastISOStatusMessage() As String
            Get
                Return ISOErrorMsg(mError)
            End Get
        End Property

        Public ReadOnly Property FirmwareVersion() As String
            Get
                If Me.IsConnected Then
                    ' Both identity properties return values from the last successful
                    ' UpdateReaderInfo; while disconnected they give "0.0" and an empty string
                    ' instead.
                    Return mReaderInfo.Version
                Else
                    Return "0.0"
                End If
            End Get
        End Property

        Public ReadOnly Property ReaderIdentification() As String
            Get
                If Me.IsConnected Then
                    Return mReaderInfo.ReaderType
                Else
                    Return ""
                End If
            End Get
        End Property

        Private Shared ReadOnly Property ErrorMsg(ByVal ErrCode As Integer) As String
            Get
                ' -1 and -2 share one text. Any code not listed, such as -6, falls to the Case
                ' Else text with the number filled in.
                Select Case ErrCode
                    ' Successful Operations
                    Case 0 : Return "Ok"
                    Case -1 : Return "Unable To Communicate With The Tag Reader.  " & _
                                     "Check Power As Well As All Cables."
                    Case -2 : Return "Unable To Communicate With The Tag Reader.  " & _
                                     "Check Power As Well As All Cables."
                    Case -3 : Return "Failed CRC-16 check"
                    Case -4 : Return "Invalid Buffer Size. Must Use Buffer Size Of 223."
                    Case -5 : Return "Command Not Supported by This Reader"
                    Case -7 : Return "Invalid Parameter"
                    Case -8 : Return "General Reader System Error"

#Region "SRAD ERRORS"
                    Case 1 : Return "RFID Reader Is Not Active!!!" & vbLf & vbLf & _
                                    "Please Call The Function OpenReader"
                    Case 2 : Return "No TagIT ChipAddress!!!" & vbLf & vbLf & _
                                    "A TagIT Chip MUST Be Scanned To Write Data"
                    Case 55 : Return "COM Port Already Is In Use. Stop Active Sync."

                    Case 128
                        Return "Unknown Tag"
                    Case 129
                        Return "Incorrect Number Of Pages!"
                    Case 130
                        Return "Invalid Number of Pages and/or Number of Blocks"
                    Case 131
                        Return "Incompatible Number Of Pages To Be Returned With The Origin"
                    Case 133
                        Return "Either Password 0 or 1"
                    Case 134
                        Return "Incorrect Chip Configuration for this Command"
                    Case 135
                        Return "Synchronization Time Out: RF Is Not Turned On!"
                    Case 136
                        Return "RF is NOT On"
                    Case 138
                        Return "Standalone Mode Command Setting Error"
                    Case 139
                        Return "Standalone Mode IO Setting Error"
                    Case 140
                        Return "Command Failed Because The EEPROM Is Faulty"
                    Case 141
                        Return "RF is in LOW Power"
                    Case 142
                        Return "Command Not Allowed in a Network Configuration"

                    Case 143 : Return "No Chip to Scan"
                    Case 150 : Return "No Pins Allocated!"
                    Case 160 : Return "Unknown Command"
                    Case 162 : Return "Incorrect Setup"
                    Case 163 : Return "Impossible In Trigger Mode"
                    Case 164 : Return "Incorrect Number of Data"
                    Case 171 : Return "Missing LED Control Operand Field"
                    Case 175 : Return "EEPROM Failure"
                    Case 192 : Return "Non Valid Tag ATR: Memory Size Bits ms[2..0] Not Supported!"
                    Case 193 : Return "No Tag Detected"
                    Case 194 : Return "2 To Miller Period Superior To The Maximum Value"
                    Case 195 : Return "2 To Miller Period Superior To The Minimum Value"
                    Case 196 : Return "No Chip Found In The Field"
                    Case 197 : Return "Can NOT Read the Chip"
                    Case 198 : Return "Frame Disappeared"
                    Case 199 : Return "Incorrect Password"
                    Case 200 : Return "Error with Write Checking"
                    Case 201 : Return "Impossible to Write Data in Block 7 Page 3 (C240)"
                    Case 202 : Return "Locked Access or Temporary Inhibition Chip (C240)"
                    Case 203 : Return "Error in Temporary Inhibition Wake Up (C240)"
                    Case 204 : Return "Collision"
                    Case 205 : Return "Impossible Read After Write"
                    Case 206 : Return "Incorrect Location Number (C270)"

                    ' Tag-IT Errors for ISO CMDs
                    Case 208 : Return "Tag-IT™ Command Unavailable"
                    Case 209 : Return "Tag-IT™ Block Can NOT be Accessed"
                    Case 210 : Return "Tag-IT™ Block is Write Protected"
                    Case 211 : Return "Failure During Tag-IT™ Block Lock"

                    Case 224 : Return "Too Many C220 Chips in the Field to Write"
                    Case 227 : Return "Failed Security Check"
                    Case 250 : Return "Login Failed!"
                    Case 251 : Return "Clear Access Rights Failed!"
                    Case 252 : Return "TagIT Get Chip Version Command Failed"

                    Case 301 : Return "Incorrect Read Type For This Chip - Must Be 1 or 2"
                    Case 302 : Return "Not All Time Slot Blocks Were Written"

                    Case 998 : Return "Invalid COM Port"
                    Case 999 : Return "Failed Security Check"
                    Case Else : Return String.Format("Unknown SRAD Error Code: {0}", ErrCode)
#End Region

                End Select
            End Get
        End Property

        Private Shared ReadOnly Property ISOErrorMsg(ByVal ErrorCode As Integer) As String
            Get
                ' Only 0, 1, 2, 4, 8 and 15 have texts; any other value, for example 3, returns
                ' the fallback text followed by that number.
                Select Case ErrorCode
                    Case 0 : Return "Success"
                    Case 1 : Return "No Tag"
                    Case 2 : Return "Chip Collision"
                    Case 4 : Return "Bad Framing"
                    Case 8 : Return "Bad CRC"
                    Case 15 : Return "Buffer Full"
                    Case Else : Return ("Unkown ISO Error Code: " & ErrorCode)
                End Select
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Single path for every reader exchange: sends Cmd, waits once for a reply, and returns
        ''' True only for a non-error reply whose ErrId byte equals Cmd.FrameId. Inside the Try,
        ''' mError is set on every path: NONE on success, FRAME_DESYNCHRO on a mismatched id, the
        ''' reply's ErrId on an error reply, COMMAND_TIMED_OUT when TryCreate gives Nothing, and
        ''' FAILED_TX when sending fails or anything throws.
        ''' </summary>
        Private Function TxCmdRxRsp(
            ByVal Cmd As PxCommand,
            ByRef Rsp As PxResponse
         ) As Boolean
            Dim Result As Boolean = False

            ' Check
            If mStxE2.IsConnected = False Then
                ' Thrown outside the Try, so unlike every other failure it reaches the caller. It
                ' tests only the transport, which lets UpdateReaderInfo run during Connect.
                Throw New InvalidOperationException("Reader is Not Connected")
            End If

            ' Initialize
            Rsp = Nothing

            ' Invoke StxE2's TxCommand and RxResponse
            Try
                DebugPrintPxPayload("Tx", Cmd)
                If mStxE2.TxCommand(Cmd) Then

                    ' Rsp keeps the parsed reply even when False is returned, but the callers in
                    ' this class read it only after True.
                    Rsp = PxResponse.TryCreate(mStxE2.RxResponse(CMD_RESPONSE_TIME_OUT))
                    If (Not Rsp Is Nothing) Then
                        DebugPrintPxPayload("Rx", Rsp)

                        ' Succeed?
                        If (Not Rsp.IsError) Then

                            ' Correct frame ID?
                            If CByte(Rsp.ErrId) = Cmd.FrameId Then

                                ' Done
                                mError = SRAD_ERROR.NONE
                                Result = True

                            Else

                                ' Desynchronized (Rx, got a response which is not from our Tx?!?)
                                mError = SRAD_ERROR.FRAME_DESYNCHRO

                            End If

                        Else

                            ' Error
                            mError = CByte(Rsp.ErrId)

                        End If
                    Else

                        ' Timeout
                        mError = SRAD_ERROR.COMMAND_TIMED_OUT
                        ' Timeouts and failed sends are also written to the debug output, with the
                        ' command name taken from PxSupport.CommandIdToString.
                        Debug.WriteLine(String.Format(
                            "... Command {0} Timed Out",
                            PxSupport.CommandIdToString(CType(Cmd.CmdId, Byte))
                         ))

                    End If
                Else

                    mError = SRAD_ERROR.FAILED_TX
                    Debug.WriteLine(String.Format(
                        "... Command {0} Failed Tx",
                        PxSupport.CommandIdToString(CType(Cmd.CmdId, Byte))
                     ))
                End If
            Catch ex As Exception

                ' Any exception raised while sending or parsing is swallowed here. The method
                ' returns False with FAILED_TX, so LastStatusCode does not describe an earlier
                ' command.
                mError = SRAD_ERROR.FAILED_TX
                Debug.WriteLine("Px: Exception in TxCmdRxRsp: " & ex.Message)
            End Try

            ' Exit
            Return Result
        End Function

        Private Shared Sub DebugPrintPxPayload(
            ByVal Label As String,
            ByVal Frame As StxE2Frame
         )

        End Sub

        ''' <summary>
        ''' Gates commands by the connected reader type: C201 and C203 run only on P101_TEXTILE,
        ''' C220 and C220A only on P101_LIBRARY, C240 on any type except P101_LIBRARY, and every
        ''' other TagType passes. Before any identity has been read ReaderType is Nothing, which
        ''' VB's = compares as an empty string, so C240 passes while the C201 and C220 groups fail.
        ''' </summary>
        Private Function CheckReader(ByVal TType As TagType) As Boolean
            Select Case TType
                Case TagType.C201, _
                     TagType.C203
                    If Not (Me.mReaderInfo.ReaderType = P101_TEXTILE) Then Return False
                Case TagType.C220, _
                     TagType.C220A
                    If Not (Me.mReaderInfo.ReaderType = P101_LIBRARY) Then Return False
                Case TagType.C240
                    If (Me.mReaderInfo.ReaderType = P101_LIBRARY) Then Return False
                Case Else
            End Select
            Return True
        End Function

    End Class

End Namespace
