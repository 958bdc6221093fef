' Drives an RFID reader over an StxE2 link. Connect opens the link, either as serial 8N1 or
' through a supplied ByteStreamIO, and then asks the reader for its firmware version and type;
' IsConnected reports True only when both steps succeed. Every reader command is an S004Command
' passed through TxCmdRxRsp, which sends it, waits for one S004Response, checks that the reply
' belongs to the command's frame, and leaves a status code in mError for LastStatusCode and
' LastStatusMessage. ISO 15693 tag operations build an ISO15693Command and go through ISOCmdExec,
' which wraps it as [reader flags][ISO flags][command id][ISO data] inside the reader's ISO
' execute command and unwraps a single reply record. Many tag operations come as a public pair,
' with and without a UID, and both call one private worker that takes a WithUID switch. The tag
' buffer methods split long reads into frames of at most 72 bytes and long writes into
' single-block writes.
Imports RenleTro.RFID.DalmeLix.S004
Imports RenleTro.Communications
Imports RenleTro.Utility
Namespace S004
''' <summary>
''' Reader Information
''' </summary>
''' <remarks></remarks>
Public Class S004Comm


    ''' <summary>
    ''' Baud rate used by the serial Connect overload when the caller passes none, and the starting
    ''' value of mBaudRate.
    ''' </summary>
    Public Const DEFAULT_BAUD_RATE As Integer = 115200
#Region " State Variables "

    ' Communication class
    Private mStxE2 As StxE2

    'Command and response stuff
    Private CMD_RESPONSE_TIME_OUT As Integer
    Private CMD_FRAME_TYPE As StxE2Frame.StxE2FrameType
    ''' <summary>
    ''' True only after a Connect whose link opened and whose reader information query succeeded.
    ''' IsConnected requires it together with the link's own state.
    ''' </summary>
    Private mConnectionStatus As Boolean = False


    'Reader stuff for connect for later
    Private Structure ReaderID
        Public ReaderType As String
        Public FWVersion As String
    End Structure

    ''' <summary>
    ''' Filled only by a successful UpdateReaderInfo. As a structure it starts with both strings
    ''' Nothing, and a failed query keeps whatever an earlier success stored.
    ''' </summary>
    Private mReaderInfo As ReaderID

    'when using DetectChip we expect one tag
    Private mBaudRate As Integer = DEFAULT_BAUD_RATE

#End Region

    ''' <summary>
    ''' Last status code, exposed by LastStatusCode. It is 0 after an exchange the reader
    ''' acknowledged, 1 when no response was obtained, 2 when sending failed or threw, and 8 when
    ''' the reply belongs to another frame. Otherwise it holds the reader's error id or, from
    ''' ISOCmdExec, the tag's ISO response flag byte.
    ''' </summary>
    Private mError As Byte
    Private TT As TagType
#Region " Connect/Disconnect Interface to User "


    ''' <summary>
    ''' Creates the link object without opening it and sets the value TxCmdRxRsp passes to
    ''' RxResponse as its timeout on every exchange. Connect must succeed before any command,
    ''' because TxCmdRxRsp throws on a closed link.
    ''' </summary>
    Public Sub New()
        mStxE2 = New StxE2

        CMD_RESPONSE_TIME_OUT = 1000
        CMD_FRAME_TYPE = StxE2Frame.StxE2FrameType.STANDARD
    End Sub


    ''' <summary>
    ''' Connect using a Byte Stream IO Object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub Connect(ByVal ByteStreamObject As RenleTro.Communications.ByteStreamIO)

        ' Whether the link opened is read back from IsConnected rather than from a return value.
        ' Only then is the reader queried, because TxCmdRxRsp throws on a closed link.
        mStxE2.Connect(ByteStreamObject)
        If mStxE2.IsConnected Then
            ' The link can be open while this is False, when the reader did not answer the
            ' information query in the expected shape. IsConnected then stays False, but commands
            ' can still be sent, since TxCmdRxRsp checks only the link.
            mConnectionStatus = UpdateReaderInfo()
        Else
            mConnectionStatus = False
        End If

    End Sub

    ''' <summary>
    ''' Connect to the S004 Reader using a serial port
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Sub Connect(ByVal ComPort As String, Optional ByVal BaudRate As Integer = DEFAULT_BAUD_RATE)
        'set the status flag so that command w/ responses can be sent

        mStxE2.ConnectSerial(ComPort, BaudRate, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One)
        ' Same rule as the stream overload: the serial port is opened at 8 data bits, no parity
        ' and one stop bit, and connection status then depends on the reader information query.
        If mStxE2.IsConnected Then
            mConnectionStatus = UpdateReaderInfo()
        Else
            mConnectionStatus = False
        End If
    End Sub

    ''' <summary>
    ''' Disconnect from the S004 Reader
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Disconnect()
        ' RF is switched off only while fully connected. Each step has its own Try, so a failure
        ' or exception while turning RF off still lets the link be closed, and no error from
        ' either step reaches the caller.
        Try
            If Me.IsConnected Then
                TurnRFOff()
            End If
        Catch ex As Exception
            'eat the exception
        End Try

        Try
            mStxE2.Disconnect()
        Catch ex As Exception
            'eat the exception
        End Try

    End Sub

    ''' <summary>
    ''' Asks the reader for its identity and expects exactly one data record of 9 bytes. Bytes 0 and
    ''' 1 become the firmware version as two decimal numbers joined by a dot, and bytes 2 to 8 are
    ''' read as a 7-character ASCII reader type. Any other shape returns False and leaves
    ''' mReaderInfo unchanged. Connect calls it after the link opens; calling it on a closed link
    ''' throws from TxCmdRxRsp.
    ''' </summary>
    Public Function UpdateReaderInfo() As Boolean
        '
        ' Get the reader Information
        '
        Dim ReturnValue As Boolean = False
        Dim ReaderConfigCmd As New S004Command(S004Support.CmdIdReaderInfo)
        Dim rsp As S004Response = Nothing

        If TxCmdRxRsp(ReaderConfigCmd, rsp) Then

            If Not rsp.Data Is Nothing AndAlso rsp.Data.Count = 1 AndAlso rsp.Data(0).Length = 9 Then
                mReaderInfo = New ReaderID
                ' Example: record bytes 2 and 10 give FWVersion "2.10". The bytes are printed as
                ' numbers, not as characters, so there is no zero padding.
                mReaderInfo.FWVersion = String.Format("{0}.{1}", rsp.Data(0)(0), rsp.Data(0)(1))
                mReaderInfo.ReaderType = System.Text.Encoding.ASCII.GetString(rsp.Data(0), 2, 7)
                ReturnValue = True
            End If


        End If
        Return ReturnValue
    End Function

#End Region

#Region " Common Commands "

    ''' <summary>
    ''' The reply carries nothing this method reads. True means TxCmdRxRsp got a non-error response
    ''' with the matching frame id; on False, LastStatusCode says why.
    ''' </summary>
    Public Function ResetReader() As Boolean
        Dim cmd As New S004Command(S004Support.CmdIdResetReader)
        Dim rsp As S004Response = Nothing

        Return TxCmdRxRsp(cmd, rsp)

    End Function


    ''' <summary>
    ''' Same pattern as ResetReader: success means only that the reader sent the matching
    ''' acknowledgement.
    ''' </summary>
    Public Function TurnRFOn() As Boolean
        '
        'Turn RF On
        '
        Dim cmd As New S004Command(S004Support.SetRFOn)
        Dim rsp As S004Response = Nothing

        Return TxCmdRxRsp(cmd, rsp)

    End Function

    ''' <summary>
    ''' Disconnect also sends this while connected. Success means only that the reader sent the
    ''' matching acknowledgement.
    ''' </summary>
    Public Function TurnRFOff() As Boolean
        '
        'Turn RF Off
        '
        Dim cmd As New S004Command(S004Support.SetRFOff)
        Dim rsp As S004Response = Nothing

        Return TxCmdRxRsp(cmd, rsp)

    End Function

    ''' <summary>
    ''' Sends the detection mode as a one-byte payload and reads the chip type from the first byte
    ''' of the single reply record. RFTagType is reset to NoTag first, so it holds NoTag whenever
    ''' the method returns False. With DoNotReadID the record must be exactly one byte. With any
    ''' other mode it must be longer than one byte, and the bytes after the first are not read.
    ''' </summary>
    Public Function DetectChipType(ByVal Mode As DetectionMode, ByRef RFTagType As TagType) As Boolean

        '
        'Detect the chip type
        '
        Dim ReturnValue As Boolean = False
        Dim DetectCmd As New S004Command(S004Support.DetectChipCmd)
        Dim rsp As S004Response = Nothing
        Dim encodedData As Utility.ByteWriter

        RFTagType = TagType.NoTag
        ' Reader command payloads in this class are built with ByteWriter(False), while the ISO
        ' data fields placed inside them use ByteWriter(True).
        encodedData = New Utility.ByteWriter(False)

        encodedData.Write(CType(Mode, Byte))
        DetectCmd.SetData(encodedData.Data)

        If TxCmdRxRsp(DetectCmd, rsp) Then

            If Not rsp.IsError Then

                If Not rsp.Data Is Nothing AndAlso rsp.Data.Count = 1 Then
                    If Mode = DetectionMode.DoNotReadID Then
                        If rsp.Data(0).Length = 1 Then
                            ' The byte is cast to TagType without a range check, so a value
                            ' outside the enum is kept as it is.
                            RFTagType = CType(rsp.Data(0)(0), TagType)
                            ReturnValue = True
                        End If
                    Else
                        If rsp.Data(0).Length > 1 Then
                            RFTagType = CType(rsp.Data(0)(0), TagType)

                            ' Every branch is empty, so any first byte, listed or not, leads to
                            ' True.
                            Select Case RFTagType
                                Case TagType.HitagS2048, TagType.HitagS256
                                Case TagType.ISO15693
                                Case TagType.HitagPRO, TagType.HitagPROCL2
                                Case Else
                                    'unknown tag - should never happen
                            End Select
                            ReturnValue = True

                        End If

                    End If

                End If

            Else
                Me.mError = rsp.ErrId
            End If

        End If

        Return ReturnValue
    End Function

#End Region

#Region "ISO"


    ''' <summary>
    ''' Runs one ISO 15693 command through the reader; the payload is the reader flags byte, ISO
    ''' request flags byte, ISO command id and ISO data, in that order. When the request has the
    ''' ISOCmdSet flag, the first reply byte is taken as the tag's response flag. Success hands the
    ''' remaining bytes to ISO15693Response.TryParse; any other value is stored in mError and the
    ''' method returns False. Without that flag the whole record is parsed. Response is written only
    ''' when a record is parsed, so callers start it at Nothing.
    ''' </summary>
    Public Function ISOCmdExec(ByVal CommandFlags As S004ISO15693CommandFlags, _
                                         ByVal ISOCmd As ISO15693.ISO15693Command, _
                                         ByRef Response As ISO15693.ISO15693Response) As Boolean

        ISOCmdExec = False
        Dim ISOExec As New S004Command(S004Support.ISOCmdExec)
        Dim rsp As S004Response = Nothing
        Dim Snd As ByteWriter


        'need to format the data payload
        Snd = New Utility.ByteWriter(False)
        Snd.Write(CType(CommandFlags, Byte))
        ' The ISO flags go out as one byte. The UID and ISOCmdSet bits added by the workers travel
        ' here, while the UID itself sits at the front of the ISO data.
        Snd.Write(CType(ISOCmd.Flags, Byte))
        Snd.Write(ISOCmd.CmdId)
        Snd.Write(ISOCmd.Data)
        ISOExec.SetData(Snd.Data)

        'only get one response
        If TxCmdRxRsp(ISOExec, rsp) Then
            ' Only a single data record is parsed. With no record, or with more than one, Response
            ' is left unassigned, and only a command sent without WaitReply succeeds.
            If Not rsp.Data Is Nothing AndAlso rsp.Data.Count = 1 Then

                'strip the error byte off the front (data)
                If ((ISOCmd.Flags And ISO15693.RequestFlags.ISOCmdSet) = ISO15693.RequestFlags.ISOCmdSet) Then

                    ' The workers set ISOCmdSet whenever WriteOptionFlag is True, so for those
                    ' commands a reply record must start with the response flag byte.
                    If rsp.Data(0)(0) = ISO15693.IsoResponseFlagValue.Success Then

                        ' Example: a record holding Success followed by 4 data bytes gives
                        ' TryParse offset 1 and length 4, so the flag byte is not part of
                        ' Response.
                        Response = ISO15693.ISO15693Response.TryParse(rsp.Data(0), 1, rsp.Data(0).Length - 1)
                        ISOCmdExec = True
                    Else
                        ' The tag's flag byte shares mError with the reader's codes, and
                        ' LastStatusMessage maps both through the same ErrorIdToString call.
                        mError = rsp.Data(0)(0)
                    End If
                Else
                    Response = ISO15693.ISO15693Response.TryParse(rsp.Data(0)) 'so that this does not need to be known
                    ISOCmdExec = True
                End If

            Else
                'if we emit an iso command w/ no response then they will be nothing in data...
                ISOCmdExec = (CommandFlags And S004ISO15693CommandFlags.WaitReply) = 0
            End If

        End If


    End Function


    ''' <summary>
    ''' Runs an ISO inventory with AFI 0 and returns every tag whose reply record has a zero low
    ''' nibble in its response flag byte. TagList is replaced by a new list before anything is sent,
    ''' so the caller gets at least an empty list whenever no exception escapes. Returns True
    ''' whenever at least one record came back, even if every record was skipped and the list stays
    ''' empty. Returns False on a failed exchange or an empty reply.
    ''' </summary>
    Public Function ISOInventory(ByRef TagList As System.Collections.Generic.List(Of ISO15693.TagInfo)) As Boolean
        '
        'Inventory
        'Send: flags 00 = 101 = get the AFI Flag for everyone + 16 slot
        'Rec A [ResponseFlag] [InfoFlag] [DSFID] [64bitUID]
        '
        '

        Dim ISOCmdInventory As New ISO15693.ISO15693Command(ISO15693.RequestFlags.HighDataRate Or _
                                                            ISO15693.RequestFlags.SelectFlag Or _
                                                            ISO15693.RequestFlags.AddressFlag, _
                                                            ISO15693.CommandId.Inventory)


        'create the list
        TagList = New System.Collections.Generic.List(Of ISO15693.TagInfo)

        ' The only ISO data is the AFI value, here 0, written with ByteWriter(True) like the other
        ' ISO data fields.
        Dim savedData As ByteWriter
        savedData = New ByteWriter(True)
        savedData.Write(CType(0, Byte)) 'AFI
        ISOCmdInventory.SetData(savedData.Data)


        ' The reader's ISO execute command is built here by hand rather than through ISOCmdExec,
        ' because an inventory reply can hold one record per tag and ISOCmdExec accepts only a
        ' single record.
        Dim SnRCmd As New S004Command(S004Support.ISOCmdExec)
        Dim rsp As S004Response = Nothing
        'need to format the data payload
        savedData = New Utility.ByteWriter(False)
        ' The payload layout matches ISOCmdExec: reader flags with WaitReply, then ISO flags,
        ' command id and ISO data.
        savedData.Write(CType(S004ISO15693CommandFlags.WaitReply, Byte)) 'flags
        savedData.Write(CType(ISOCmdInventory.Flags, Byte))
        savedData.Write(ISOCmdInventory.CmdId)
        savedData.Write(ISOCmdInventory.Data)
        SnRCmd.SetData(savedData.Data)


        If TxCmdRxRsp(SnRCmd, rsp) Then
            If rsp.IsError Then
                Me.mError = rsp.ErrId
            ElseIf Not rsp.Data Is Nothing AndAlso rsp.Data.Count > 0 Then

                For Each TagRecord As Byte() In rsp.Data

                    ' Only the low four bits of the response flag byte are tested. For example,
                    ' 0x00 and 0x10 are both accepted, while 0x01 is skipped.
                    If (TagRecord(0) And &HF) = 0 Then

                        Dim TagInfo As New ISO15693.TagInfo

                        TagInfo.InformationFlag = TagRecord(1)
                        TagInfo.DSFID = TagRecord(2)
                        ' Each accepted record must hold at least 11 bytes: byte 1 is the
                        ' information flag, byte 2 the DSFID, and bytes 3 to 10 the UID, which
                        ' BitConverter reads in the machine's byte order.
                        TagInfo.UID = BitConverter.ToUInt64(TagRecord, 3)

                        TagList.Add(TagInfo)

                    End If
                Next

                Return True
            End If


        End If

    End Function

    ''' <summary>
    ''' Reduces the inventory to UIDs. Unlike the TagInfo overload, it returns False when no tag
    ''' passed the response flag test. On False it leaves the caller's TagList as it was instead of
    ''' replacing it.
    ''' </summary>
    Public Function ISOInventory(ByRef TagList As System.Collections.Generic.List(Of ULong)) As Boolean
        Dim SrcList As System.Collections.Generic.List(Of ISO15693.TagInfo)

        ISOInventory = False
        SrcList = Nothing

        If ISOInventory(SrcList) Then
            If Not SrcList Is Nothing AndAlso SrcList.Count > 0 Then
                TagList = New System.Collections.Generic.List(Of ULong)
                For Each Tag As ISO15693.TagInfo In SrcList
                    TagList.Add(Tag.UID)
                Next
                Return True
            End If
        End If
    End Function

    ''' <summary>
    '''     Handles Getting System Information
    ''' </summary>
    ''' <param name="ISOTagInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ISOGetSystemInfo(ByRef ISOTagInfo As ISO15693.TagInfo) As Boolean
        '
        'Get System Info
        'Rec A [ResponseFlag] [InfoFlag] [DSFID] [64bitUID]
        '
        ISOGetSystemInfo = False
        ' No ISO data is set. The request carries AddressFlag but no UID and no UID flag, and the
        ' reply is handed to TagInfo.TryParse.
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                   ISO15693.RequestFlags.HighDataRate, _
                                                                                      ISO15693.CommandId.GetSystemInfo)
        Dim rsp As ISO15693.ISO15693Response = Nothing


        ' With WaitReply, ISOCmdExec returns True only after parsing a reply record, so rsp has
        ' been assigned when it is read below.
        If ISOCmdExec(S004ISO15693CommandFlags.WaitReply, ISOCmd, rsp) Then
            If Not rsp.IsError Then
                ISOTagInfo = ISO15693.TagInfo.TryParse(rsp)
                Return True
            Else
                Me.mError = rsp.ErrId
            End If
        End If

    End Function

    ''' <summary>
    ''' Sends without a UID. The 0 passed for UID is never written, because WithUID is False.
    ''' </summary>
    Public Function ISOGetMultipleBlockSecurityStatus(ByVal FirstBlockNumber As Byte, _
                                          ByVal NumberOfBlocks As Byte, _
                                          ByRef BlockStatus As Byte()) As Boolean
        Return ISOGetMultipleBlockSecurityStatus(0, FirstBlockNumber, NumberOfBlocks, BlockStatus, False)
    End Function

    ''' <summary>
    ''' Puts the UID in front of the block fields and sets the UID request flag.
    ''' </summary>
    Public Function ISOGetMultipleBlockSecurityStatus(ByVal UID As ULong, _
                                          ByVal FirstBlockNumber As Byte, _
                                          ByVal NumberOfBlocks As Byte, _
                                          ByRef BlockStatus As Byte()) As Boolean
        Return ISOGetMultipleBlockSecurityStatus(UID, FirstBlockNumber, NumberOfBlocks, BlockStatus, True)
    End Function

    ''' <summary>
    ''' Asks the tag for the security status of a run of blocks and copies one status byte per
    ''' block. NumberOfBlocks must be at least 1, and FirstBlockNumber plus NumberOfBlocks at most
    ''' 255; otherwise ArgumentException is thrown before anything is sent. The parsed reply must be
    ''' exactly NumberOfBlocks plus 6 bytes, and the status bytes are taken from index 6 on.
    ''' BlockStatus is Nothing on every False return.
    ''' </summary>
    Private Function ISOGetMultipleBlockSecurityStatus(ByVal UID As ULong, _
                                                       ByVal FirstBlockNumber As Byte, _
                                                       ByVal NumberOfBlocks As Byte, _
                                                       ByRef BlockStatus As Byte(), _
                                                       ByVal WithUID As Boolean) As Boolean
        'Is Locked Cmd
        'Send: flags 0010 = 101 = Block#
        'Rec A [ResponseFlag]

        ISOGetMultipleBlockSecurityStatus = False
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                    ISO15693.RequestFlags.HighDataRate, _
                                                     ISO15693.CommandId.GetMultipleBlockSecurityStatus)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        If NumberOfBlocks = 0 Then
            Throw New ArgumentException("Invalid Number of Blocks", "NumberOfBlocks")
        End If
        ' CInt makes the sum an Integer, so it can exceed 255 and be rejected here. First block
        ' 250 with 5 blocks gives 255 and passes; 250 with 6 gives 256 and throws.
        If CInt(FirstBlockNumber) + NumberOfBlocks > 255 Then
            Throw New ArgumentException("Invalid Combination of First Block and Number of Blocks", "FirstBlock, NumberOfBlocks")
        End If

        BlockStatus = Nothing

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)

        If WithUID Then
            SendBuffer.Write(UID)
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.UID
        End If
        SendBuffer.Write(FirstBlockNumber)
        ' The count is sent as NumberOfBlocks minus 1, so 4 blocks go out as 3. The zero check
        ' above keeps this from dropping below 0.
        SendBuffer.Write(CType(NumberOfBlocks - 1, Byte))
        ISOCmd.SetData(SendBuffer.Data)


        If ISOCmdExec(S004ISO15693CommandFlags.WaitReply, ISOCmd, rsp) Then
            If Not rsp.IsError Then
                ' Example: 4 blocks need a 10-byte reply, and bytes 6 to 9 become BlockStatus 0 to
                ' 3.
                If rsp.Data.Length = NumberOfBlocks + 6 Then
                    ReDim BlockStatus(NumberOfBlocks - 1)
                    System.Array.Copy(rsp.Data, 6, BlockStatus, 0, NumberOfBlocks)
                    Return True
                End If
            Else
                mError = rsp.ErrId
            End If
        End If
    End Function

    Public Function ISOLockBlock(ByVal UID As ULong, _
                                           ByVal BlockNumber As Byte, _
                                           ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOLockBlock(UID, BlockNumber, WriteOptionFlag, True)
    End Function

    ''' <summary>
    ''' Omits the UID. The 0 passed for UID is not written, because WithUID is False.
    ''' </summary>
    Public Function ISOLockBlock(ByVal BlockNumber As Byte, _
                                       ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOLockBlock(0, BlockNumber, WriteOptionFlag, False)
    End Function

    ''' <summary>
    ''' Locks one block. With WriteOptionFlag, the ISOCmdSet flag is raised and a byte 63 follows
    ''' the block number; this also makes ISOCmdExec treat the first reply byte as the tag's
    ''' response flag. Both WaitReply and WriteRequest are passed as reader flags. Success means a
    ''' reply that is not an error; no data is read from it.
    ''' </summary>
    Private Function ISOLockBlock(ByVal UID As ULong, _
                                   ByVal BlockNumber As Byte, _
                                   ByVal WriteOptionFlag As Boolean, _
                                   ByVal WithUID As Boolean) As Boolean
        'Is Locked Cmd
        'Send: flags 0010 = 101 = Block#
        'Rec A [ResponseFlag]

        ISOLockBlock = False
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                    ISO15693.RequestFlags.HighDataRate, _
                                                    ISO15693.CommandId.LockBlock)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)

        If WithUID Then
            SendBuffer.Write(UID)
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.UID
        End If
        SendBuffer.Write(BlockNumber)
        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.ISOCmdSet
            SendBuffer.Write(CType(63, Byte))
        End If
        ISOCmd.SetData(SendBuffer.Data)


        If ISOCmdExec(S004ISO15693CommandFlags.WaitReply Or S004ISO15693CommandFlags.WriteRequest, _
                      ISOCmd, rsp) Then
            If Not rsp.IsError Then
                Return True
            Else
                mError = rsp.ErrId
            End If
        End If
    End Function

    Public Function ISOReadSingleBlock(ByVal BlockNumber As Byte, _
                                       ByRef BlockData As Byte(), _
                                       ByVal BlockSize As Byte) As Boolean
        Return ISOReadSingleBlock(0UL, BlockNumber, BlockData, BlockSize, False)
    End Function

    Public Function ISOReadSingleBlock(ByVal UID As ULong, _
                                       ByVal BlockNumber As Byte, _
                                       ByRef BlockData As Byte(), _
                                       ByVal BlockSize As Byte) As Boolean
        Return ISOReadSingleBlock(UID, BlockNumber, BlockData, BlockSize, True)
    End Function

    ''' <summary>
    ''' Reads one block. The parsed reply must be exactly BlockSize bytes; otherwise the method
    ''' returns False with BlockData Nothing. BlockData is cleared before sending, so no earlier
    ''' value survives a failure.
    ''' </summary>
    Private Function ISOReadSingleBlock(ByVal UID As ULong, _
                                       ByVal BlockNumber As Byte, _
                                       ByRef BlockData As Byte(), _
                                       ByVal BlockSize As Byte, _
                                       ByVal WithUID As Boolean) As Boolean
        '
        'Send: flags 0010 = high data rate, no selection flag, address flag on 
        'Rec A [00] [blkdata]
        ISOReadSingleBlock = False
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                   ISO15693.RequestFlags.HighDataRate, ISO15693.CommandId.ReadSingleBlock)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        BlockData = Nothing

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)

        If WithUID Then
            SendBuffer.Write(UID)
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.UID
        End If
        SendBuffer.Write(BlockNumber)
        ISOCmd.SetData(SendBuffer.Data)

        If ISOCmdExec(S004ISO15693CommandFlags.WaitReply, ISOCmd, rsp) Then
            If Not rsp.IsError Then
                If Not rsp.Data Is Nothing AndAlso rsp.Data.Length = BlockSize Then
                    ReDim BlockData(BlockSize - 1)
                    System.Array.Copy(rsp.Data, 0, BlockData, 0, BlockSize)
                    ' The block comes back in reversed byte order: with BlockSize 4, a reply of
                    ' 1,2,3,4 gives BlockData 4,3,2,1. ISOReadMultipleBlocks and
                    ' ISOWriteSingleBlock do not reverse, so data read here is in the opposite
                    ' order to theirs.
                    System.Array.Reverse(BlockData)
                    Return True
                End If
            Else
                mError = rsp.ErrId
            End If
        End If


    End Function

    ''' <summary>
    ''' Reads a ISO Read Multiple Blocks starting from the block# sent with length = (#of Blocks) * (Block Size)
    ''' </summary>
    ''' <param name="UID"></param>
    ''' <param name="FirstBlock"></param>
    ''' <param name="NumBlocks"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="BlockSize"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Read multiple blocks should be replaced by Block Iteration and Tag Buffer Calls</remarks>
    Public Function ISOReadMultipleBlocks(ByVal UID As ULong, _
                                                       ByVal FirstBlock As Byte, _
                                                       ByVal NumBlocks As Byte, _
                                                       ByRef BlockData As Byte(), _
                                                       ByVal BlockSize As Byte) As Boolean
        Return ISOReadMultipleBlocks(UID, FirstBlock, NumBlocks, BlockData, BlockSize, True)
    End Function

    ''' <summary>
    ''' Reads a ISO Read Multiple Blocks starting from the block# sent with length = (#of Blocks) * (Block Size)
    ''' </summary>
    ''' <param name="FirstBlock"></param>
    ''' <param name="NumBlocks"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="BlockSize"></param>
    ''' <returns></returns>
    ''' <remarks>Read multiple blocks should be replaced by Block Iteration and Tag Buffer Calls</remarks>
    Public Function ISOReadMultipleBlocks(ByVal FirstBlock As Byte, _
                                              ByVal NumBlocks As Byte, _
                                              ByRef BlockData As Byte(), _
                                              ByVal BlockSize As Byte) As Boolean
        ' Omits the UID; the request carries only the first block and the count.
        Return ISOReadMultipleBlocks(0UL, FirstBlock, NumBlocks, BlockData, BlockSize, False)
    End Function

    ''' <summary>
    ''' Reads a ISO Read Multiple Blocks starting from the block# sent with length = (#of Blocks) * (Block Size)
    ''' </summary>
    ''' <param name="UID"></param>
    ''' <param name="FirstBlock"></param>
    ''' <param name="NumBlocks"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="BlockSize"></param>
    ''' <param name="WithUID"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Read multiple blocks should be replaced by Block Iteration and Tag Buffer Calls</remarks>
    Private Function ISOReadMultipleBlocks(ByVal UID As ULong, _
                                                       ByVal FirstBlock As Byte, _
                                                       ByVal NumBlocks As Byte, _
                                                       ByRef BlockData As Byte(), _
                                                       ByVal BlockSize As Byte, _
                                                       ByVal WithUID As Boolean) As Boolean
        'Read Multiple Blocks
        'Send: flags 0010 = 101 = numblocks 
        'Rec A [ResponseFlag] + Multiple Block Data

        Const IsoPayloadSize As Integer = 72
        ' Holds how many blocks fit in one reply of IsoPayloadSize bytes. The check below throws
        ' rather than send a request whose reply would exceed that size.
        Dim MaxBlocks As Integer

        ' Integer division: BlockSize 4 allows 18 blocks, BlockSize 8 allows 9, and BlockSize 32
        ' allows 2. BlockSize 0 throws DivideByZeroException.
        MaxBlocks = IsoPayloadSize \ BlockSize
        ISOReadMultipleBlocks = False
        Dim ISOReadCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                       ISO15693.RequestFlags.HighDataRate, _
                                                       ISO15693.CommandId.ReadMultipleBlocks)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        If NumBlocks > MaxBlocks Then
            Throw New System.ArgumentOutOfRangeException("NumBlocks", NumBlocks, "Can Not Exceed: " & MaxBlocks & " For this BlockSize")
        End If

        ' Cleared before sending, so every False return leaves BlockData Nothing.
        BlockData = Nothing

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)

        If WithUID Then
            SendBuffer.Write(UID)
            ISOReadCmd.Flags = ISOReadCmd.Flags Or ISO15693.RequestFlags.UID
        End If
        SendBuffer.Write(FirstBlock)
        ' The block count is sent as NumBlocks minus 1, as in the security status request.
        SendBuffer.Write(CType(NumBlocks - 1, Byte))
        ISOReadCmd.SetData(SendBuffer.Data)


        If ISOCmdExec(S004ISO15693CommandFlags.WaitReply, ISOReadCmd, rsp) Then
            If Not rsp.IsError Then
                ' The parsed reply must be exactly NumBlocks times BlockSize bytes; for example, 3
                ' blocks of 4 bytes need 12. The bytes are copied in received order, without the
                ' reversal that ISOReadSingleBlock applies.
                If Not rsp.Data Is Nothing AndAlso rsp.Data.Length = NumBlocks * BlockSize Then
                    ReDim BlockData(NumBlocks * BlockSize - 1)
                    System.Array.Copy(rsp.Data, 0, BlockData, 0, NumBlocks * BlockSize)

                    Return True
                End If

            Else
                mError = rsp.ErrId
            End If

        End If

    End Function


    Public Function ISOWriteSingleBlock(ByVal UID As ULong, _
                                        ByVal BlockNumber As Byte, _
                                        ByVal BlockData As Byte(), _
                                        ByVal BlockSize As Byte, _
                                        ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOWriteSingleBlock(UID, BlockNumber, BlockData, BlockSize, WriteOptionFlag, True)
    End Function

    Public Function ISOWriteSingleBlock(ByVal BlockNumber As Byte, _
                                        ByVal BlockData As Byte(), _
                                         ByVal BlockSize As Byte, _
                                        ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOWriteSingleBlock(0UL, BlockNumber, BlockData, BlockSize, WriteOptionFlag, False)
    End Function

    ''' <summary>
    ''' Writes one block. The request data is the optional UID, the block number, the block bytes
    ''' and, with WriteOptionFlag, a trailing 63 together with the ISOCmdSet flag. WaitReply and
    ''' WriteRequest are both set for the reader.
    ''' </summary>
    Private Function ISOWriteSingleBlock(ByVal UID As ULong, _
                                         ByVal BlockNumber As Byte, _
                                         ByVal BlockData As Byte(), _
                                         ByVal BlockSize As Byte, _
                                         ByVal WriteOptionFlag As Boolean, _
                                         ByVal WithUID As Boolean) As Boolean
        'Send: flags [High Data Rate | Address Flag | Option Flag] = 101 = Blknum, Data 

        ISOWriteSingleBlock = False
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                   ISO15693.RequestFlags.HighDataRate, _
                                                       ISO15693.CommandId.WriteSingleBlock)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        ' ReDim Preserve makes a new array of exactly BlockSize bytes, padding with zeros or
        ' cutting off the tail; for example, bytes 1,2 with BlockSize 4 become 1,2,0,0. BlockData
        ' is ByVal, so the caller's variable still points at its own array.
        ReDim Preserve BlockData(BlockSize - 1)

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)

        If WithUID Then
            SendBuffer.Write(UID)
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.UID
        End If
        SendBuffer.Write(BlockNumber)
        ' The block bytes go out in the order given, not reversed.
        SendBuffer.Write(BlockData)

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.ISOCmdSet
            SendBuffer.Write(CType(63, Byte))
        End If
        ISOCmd.SetData(SendBuffer.Data)

        If ISOCmdExec(S004ISO15693CommandFlags.WaitReply Or S004ISO15693CommandFlags.WriteRequest, _
                      ISOCmd, rsp) Then
            If Not rsp.IsError Then
                Return True
            Else
                mError = rsp.ErrId
            End If
        End If

    End Function

#End Region

#Region " Serial ISO Multiple Write Block "

    ''' <summary>
    ''' Writes a ISO Write Multiple Blocks starting at the block# sent
    ''' </summary>
    ''' <param name="UID"></param>
    ''' <param name="FirstBlockNumber"></param>
    ''' <param name="NumberOfBlocks"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="WriteOptionFlag"></param>
    ''' <param name="BlockSize"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Write Multiple Blocks should be replaced by Block Iteration and Tag Buffer Calls</remarks>
    Private Function ISOWriteMultipleBlocks(ByVal UID As ULong, _
                                            ByVal FirstBlockNumber As Byte, _
                                            ByVal NumberOfBlocks As Byte, _
                                            ByVal BlockData As Byte(), _
                                            ByVal WriteOptionFlag As Boolean, _
                                            ByVal BlockSize As Byte) As Boolean
        'Write Multiple Blocks Cmd
        'Send: flags 0010 = 101 = firstblock, numblocks, data
        'Rec A [ResponseFlag]

        ISOWriteMultipleBlocks = False
        ' Always addressed by UID: the UID flag is set here and the UID is written first, whatever
        ' its value. With WriteOptionFlag the ISOCmdSet flag is raised, but no 63 byte is
        ' appended, unlike the single-block writers.
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                    ISO15693.RequestFlags.HighDataRate Or _
                                                    ISO15693.RequestFlags.UID, _
                                                    ISO15693.CommandId.WriteMultipleBlocks)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        If WriteOptionFlag Then
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.ISOCmdSet
        End If

        ReDim Preserve BlockData(BlockSize - 1)

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)
        SendBuffer.Write(UID)
        SendBuffer.Write(FirstBlockNumber)
        SendBuffer.Write(CType(NumberOfBlocks - 1, Byte))
        SendBuffer.Write(BlockData)
        ISOCmd.SetData(SendBuffer.Data)

        Return ISOCmdExec(S004ISO15693CommandFlags.WaitReply Or S004ISO15693CommandFlags.WriteRequest, _
                              ISOCmd, rsp)


    End Function

    ''' <summary>
    ''' Reads a ISO Tag Buffer @ StartBlock for BlocksToRead into BlockData
    ''' </summary>
    ''' <param name="UID"></param>
    ''' <param name="StartBlock"></param>
    ''' <param name="BlocksToRead"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="BlockSize"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ISOReadTagBuffer(ByVal UID As ULong, _
                                     ByVal StartBlock As Byte, _
                                     ByVal BlocksToRead As Byte, _
                                     ByRef BlockData As Byte(), _
                                     ByVal BlockSize As Byte) As Boolean
        Return ISOReadTagBuffer(UID, StartBlock, BlocksToRead, BlockData, BlockSize, True)
    End Function


    ''' <summary>
    ''' Reads a ISO Tag Buffer @ StartBlock for BlocksToRead into BlockData
    ''' </summary>
    ''' <param name="StartBlock"></param>
    ''' <param name="BlocksToRead"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="BlockSize"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ISOReadTagBuffer(ByVal StartBlock As Byte, _
                                     ByVal BlocksToRead As Byte, _
                                     ByRef BlockData As Byte(), _
                                     ByVal BlockSize As Byte) As Boolean
        Return ISOReadTagBuffer(0UL, StartBlock, BlocksToRead, BlockData, BlockSize, False)
    End Function


    ''' <summary>
    ''' Reads a ISO Tag Buffer @ StartBlock for BlocksToRead into BlockData
    ''' </summary>
    ''' <param name="UID"></param>
    ''' <param name="StartBlock"></param>
    ''' <param name="BlocksToRead"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="BlockSize"></param>
    ''' <param name="WithUID"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function ISOReadTagBuffer(ByVal UID As ULong, _
                                      ByVal StartBlock As Byte, _
                                      ByVal BlocksToRead As Byte, _
                                      ByRef BlockData As Byte(), _
                                      ByVal BlockSize As Byte, _
                                      ByVal WithUID As Boolean) As Boolean
        ' Reads BlocksToRead blocks from StartBlock into one array through repeated
        ' ISOReadMultipleBlocks calls. Each call asks for at most FrameGroup blocks, so it stays
        ' within that method's MaxBlocks limit. Any failed frame returns False with BlockData
        ' Nothing, and blocks already read are discarded. BlocksToRead 0 gives an empty array and
        ' True without any exchange.
        Dim FrameGroup As Integer
        Dim CurrentReadPointer As Integer
        Dim CurrentReadBlocks As Integer
        Dim EndBlock As Integer
        Dim Frame As Byte()
        Dim BufferPtr As Integer

        BlockData = Nothing

        'Max Blocks In a Frame
        FrameGroup = 72 \ BlockSize

        ' Sized for the whole result up front. CInt keeps the product an Integer; for example, 40
        ' blocks of 4 bytes give 160 bytes.
        Dim SaveBuffer(CInt(BlocksToRead) * BlockSize - 1) As Byte
        EndBlock = (StartBlock + BlocksToRead) - 1

        ' Example with BlockSize 4, StartBlock 10 and 40 blocks: FrameGroup is 18 and EndBlock is
        ' 49. Frames start at blocks 10, 28 and 46, read 18, 18 and 4 blocks, and land at buffer
        ' offsets 0, 72 and 144.
        For CurrentReadPointer = StartBlock To EndBlock Step FrameGroup

            CurrentReadBlocks = FrameGroup

            ' Only the last frame can be short; it is trimmed so that no block past EndBlock is
            ' requested.
            If CurrentReadPointer + FrameGroup - 1 > EndBlock Then
                CurrentReadBlocks = EndBlock - CurrentReadPointer + 1
            End If


            ' The callee replaces this array. It sets Frame to Nothing and, on success, to an
            ' array of exactly CurrentReadBlocks times BlockSize bytes, so Frame.Length below
            ' equals that count.
            ReDim Frame(CurrentReadBlocks * BlockSize - 1)  'Block Size

            If Not ISOReadMultipleBlocks(UID, CurrentReadPointer, CurrentReadBlocks, Frame, BlockSize, WithUID) Then
                Return False
            End If

            BufferPtr = (CurrentReadPointer - StartBlock) * BlockSize
            System.Array.Copy(Frame, 0, SaveBuffer, BufferPtr, Frame.Length)


        Next CurrentReadPointer

        BlockData = SaveBuffer
        Return True
    End Function

    ''' <summary>
    ''' Writes a ISO Tag Buffer @ StartBlock for BlocksToRead from the BlockData Buffer
    ''' </summary>
    ''' <param name="StartBlock"></param>
    ''' <param name="BlocksToWrite"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="BlockSize"></param>
    ''' <param name="WriteOptionFlag"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ISOWriteTagBuffer(ByVal StartBlock As Byte, _
                                      ByVal BlocksToWrite As Integer, _
                                      ByVal BlockData As Byte(), _
                                      ByVal BlockSize As Byte, _
                                      ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOWriteTagBuffer(0UL, StartBlock, BlocksToWrite, BlockData, BlockSize, WriteOptionFlag, False)
    End Function

    ''' <summary>
    ''' Writes a ISO Tag Buffer @ StartBlock for BlocksToWrite from the BlockData Buffer
    ''' </summary>
    ''' <param name="UID"></param>
    ''' <param name="StartBlock"></param>
    ''' <param name="BlocksToWrite"></param>
    ''' <param name="BlockData"></param>
    ''' <param name="BlockSize"></param>
    ''' <param name="WriteOptionFlag"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ISOWriteTagBuffer(ByVal UID As ULong, _
                                      ByVal StartBlock As Byte, _
                                      ByVal BlocksToWrite As Integer, _
                                      ByVal BlockData As Byte(), _
                                      ByVal BlockSize As Byte, _
                                      ByVal WriteOptionFlag As Boolean) As Boolean
        ' Puts the UID in front of every single-block write the worker makes.
        Return ISOWriteTagBuffer(UID, StartBlock, BlocksToWrite, BlockData, BlockSize, WriteOptionFlag, True)
    End Function

    ''' <summary>
    ''' Writes BlocksToWrite blocks from StartBlock with one ISOWriteSingleBlock call per block,
    ''' taking BlockSize bytes at a time from BlockData. It stops at the first block that fails and
    ''' returns False; blocks written before it stay written. BlockData is first cut or zero-padded
    ''' to BlocksToWrite times BlockSize bytes, in a new array, since it is ByVal.
    ''' </summary>
    Private Function ISOWriteTagBuffer(ByVal UID As ULong, _
                                       ByVal StartBlock As Byte, _
                                       ByVal BlocksToWrite As Integer, _
                                       ByVal BlockData As Byte(), _
                                       ByVal BlockSize As Byte, _
                                       ByVal WriteOptionFlag As Boolean, _
                                       ByVal WithUID As Boolean) As Boolean
        '
        'Write UID
        '
        Dim startreadptr As Integer = 0
        Dim tmpdata(BlockSize - 1) As Byte
        ReDim Preserve BlockData(BlocksToWrite * BlockSize - 1)

        ' The loop bound is one past the last block, but the check after each write exits once all
        ' bytes are used. For example, StartBlock 5 with 3 blocks of 4 bytes writes blocks 5, 6
        ' and 7; after block 7 the read pointer reaches 12 and the loop ends.
        For BlkOffSet As Integer = StartBlock To StartBlock + BlocksToWrite

            ' tmpdata is reused for every block. ISOWriteSingleBlock resizes its own ByVal
            ' parameter into a new array, so this buffer keeps its BlockSize length.
            System.Array.Copy(BlockData, startreadptr, tmpdata, 0, BlockSize)
            startreadptr += BlockSize

            If Not ISOWriteSingleBlock(UID, CType(BlkOffSet, Byte), tmpdata, BlockSize, _
                                       WriteOptionFlag, WithUID) Then

                Return False

            End If

            If startreadptr >= BlocksToWrite * BlockSize Then
                Exit For
            End If

        Next BlkOffSet
        Return True

    End Function

    Public Function ISOWriteDSFID(ByVal DSFID As Byte, _
                                        ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOWriteDSFID(0UL, DSFID, WriteOptionFlag, False)
    End Function

    Public Function ISOWriteDSFID(ByVal UID As ULong, _
                                        ByVal DSFID As Byte, _
                                        ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOWriteDSFID(UID, DSFID, WriteOptionFlag, True)
    End Function

    ''' <summary>
    ''' Writes the DSFID byte. The request data is the optional UID, the DSFID and, with
    ''' WriteOptionFlag, a trailing 63 together with the ISOCmdSet flag. The reply is checked only
    ''' for an error.
    ''' </summary>
    Private Function ISOWriteDSFID(ByVal UID As ULong, _
                                  ByVal DSFID As Byte, _
                                  ByVal WriteOptionFlag As Boolean, _
                                  ByVal WithUID As Boolean) As Boolean

        'Tag expects fields in reverse order
        'Send: flags 0010 = 101 = DSID
        'Rec A [ResponseFlag]

        ISOWriteDSFID = False
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                    ISO15693.RequestFlags.HighDataRate, _
                                                    ISO15693.CommandId.WriteDSFID)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)

        If WithUID Then
            SendBuffer.Write(UID)
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.UID
        End If
        SendBuffer.Write(DSFID)

        If WriteOptionFlag Then
            SendBuffer.Write(CType(63, Byte))
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.ISOCmdSet
        End If
        ISOCmd.SetData(SendBuffer.Data)

        If ISOCmdExec(S004ISO15693CommandFlags.WaitReply Or S004ISO15693CommandFlags.WriteRequest, _
                      ISOCmd, rsp) Then
            If Not rsp.IsError Then
                Return True
            Else
                mError = rsp.ErrId
            End If

        End If

    End Function

    Public Function ISOLockDSFID(ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOLockDSFID(0UL, WriteOptionFlag, False)
    End Function


    Public Function ISOLockDSFID(ByVal UID As ULong, ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOLockDSFID(UID, WriteOptionFlag, True)
    End Function

    ''' <summary>
    ''' Locks the DSFID. The request data holds only the optional UID and, with WriteOptionFlag, the
    ''' 63 byte, so without a UID and without the option it is empty.
    ''' </summary>
    Private Function ISOLockDSFID(ByVal UID As ULong, _
                                  ByVal WriteOptionFlag As Boolean, _
                                  ByVal WithUID As Boolean) As Boolean
        'Tag expects fields in reverse order
        'Send: flags 0010 = 101 
        'Rec A [ResponseFlag]

        ISOLockDSFID = False
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                    ISO15693.RequestFlags.HighDataRate, _
                                                    ISO15693.CommandId.LockDSFID)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)

        If WithUID Then
            SendBuffer.Write(UID)
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.UID
        End If

        If WriteOptionFlag Then
            SendBuffer.Write(CType(63, Byte))
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.ISOCmdSet
        End If
        ISOCmd.SetData(SendBuffer.Data)
        If ISOCmdExec(S004ISO15693CommandFlags.WaitReply Or S004ISO15693CommandFlags.WriteRequest, _
                      ISOCmd, rsp) Then
            If Not rsp.IsError Then
                Return True
            Else
                mError = rsp.ErrId
            End If
        End If
    End Function


    Public Function ISOWriteAFI(ByVal AFI As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOWriteAFI(0UL, AFI, WriteOptionFlag, False)
    End Function


    Public Function ISOWriteAFI(ByVal UID As ULong, ByVal AFI As Byte, ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOWriteAFI(UID, AFI, WriteOptionFlag, True)
    End Function


    ''' <summary>
    ''' Same layout as ISOWriteDSFID, with the AFI byte in place of the DSFID. On a tag error the
    ''' error id goes to mError and the method returns False.
    ''' </summary>
    Private Function ISOWriteAFI(ByVal UID As ULong, _
                                 ByVal AFI As Byte, _
                                 ByVal WriteOptionFlag As Boolean, _
                                 ByVal WithUID As Boolean) As Boolean
        'Tag expects fields in reverse order
        'Send: flags 0010 = 101 = AFI
        'Rec A [ResponseFlag]

        ISOWriteAFI = False
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                    ISO15693.RequestFlags.HighDataRate, _
                                                    ISO15693.CommandId.WriteAFI)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)

        If WithUID Then
            SendBuffer.Write(UID)
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.UID
        End If
        SendBuffer.Write(AFI)

        If WriteOptionFlag Then
            SendBuffer.Write(CType(63, Byte))
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.ISOCmdSet
        End If
        ISOCmd.SetData(SendBuffer.Data)

        If (ISOCmdExec(S004ISO15693CommandFlags.WaitReply Or S004ISO15693CommandFlags.WriteRequest, _
                       ISOCmd, rsp)) Then
            If Not rsp.IsError Then
                Return True
            Else
                mError = rsp.ErrId
            End If
        End If

    End Function

    Public Function ISOLockAFI(ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOLockAFI(0UL, WriteOptionFlag, False)
    End Function

    Public Function ISOLockAFI(ByVal UID As ULong, ByVal WriteOptionFlag As Boolean) As Boolean
        Return ISOLockAFI(UID, WriteOptionFlag, True)
    End Function

    ''' <summary>
    ''' Same layout as ISOLockDSFID: no field besides the optional UID and the option byte.
    ''' </summary>
    Private Function ISOLockAFI(ByVal UID As ULong, _
                                ByVal WriteOptionFlag As Boolean, _
                                ByVal WithUID As Boolean) As Boolean
        'Tag expects fields in reverse order
        'Send: flags 0010 = 101
        'Rec A [ResponseFlag]

        ISOLockAFI = False
        Dim ISOCmd As New ISO15693.ISO15693Command(ISO15693.RequestFlags.AddressFlag Or _
                                                    ISO15693.RequestFlags.HighDataRate, _
                                                    ISO15693.CommandId.LockAFI)
        Dim rsp As ISO15693.ISO15693Response = Nothing

        Dim SendBuffer As Utility.ByteWriter
        SendBuffer = New Utility.ByteWriter(True)
        If WithUID Then
            SendBuffer.Write(UID)
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.UID
        End If

        If WriteOptionFlag Then
            SendBuffer.Write(CType(63, Byte))
            ISOCmd.Flags = ISOCmd.Flags Or ISO15693.RequestFlags.ISOCmdSet
        End If
        ISOCmd.SetData(SendBuffer.Data)

        If (ISOCmdExec(S004ISO15693CommandFlags.WaitReply Or S004ISO15693CommandFlags.WriteRequest, _
                       ISOCmd, rsp)) Then
            If Not rsp.IsError Then
                Return True
            Else
                mError = rsp.ErrId
            End If
        End If

    End Function

#End Region

#Region " Readers Status Codes and Error Handling "

    ''' <summary>
    ''' All three must hold: the link object exists, the link reports open, and the reader answered
    ''' the information query during Connect.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mStxE2 IsNot Nothing AndAlso mStxE2.IsConnected AndAlso mConnectionStatus
        End Get
    End Property

    ''' <summary>
    ''' Holds the code from the most recent exchange or check that set mError; the codes are listed
    ''' at mError.
    ''' </summary>
    Public ReadOnly Property LastStatusCode() As Byte
        Get
            Return mError
        End Get
    End Property

    ''' <summary>
    ''' The text comes from S004Support.ErrorIdToString, which is called the same way for reader
    ''' codes and for ISO response flag bytes.
    ''' </summary>
    Public ReadOnly Property LastStatusMessage() As String
        Get
            Return S004Support.ErrorIdToString(mError)
        End Get

    End Property

#End Region

#Region " Reader Information Functions "

    ''' <summary>
    ''' Unlike ReaderIdentification, this is not guarded by IsConnected. It returns the version from
    ''' the last successful UpdateReaderInfo, or Nothing if none has succeeded.
    ''' </summary>
    Public ReadOnly Property FirmwareVersion() As String
        Get
            Return mReaderInfo.FWVersion
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string whenever IsConnected is False, even if a type was read earlier.
    ''' </summary>
    Public ReadOnly Property ReaderIdentification() As String
        Get
            If IsConnected = False Then
                Return ""
            Else
                Return mReaderInfo.ReaderType
            End If
        End Get
    End Property

#End Region

#Region " Send/Receive Commands and Response "

    ''' <summary>
    ''' The single send-and-receive path for every reader command. It sends Cmd, passes
    ''' CMD_RESPONSE_TIME_OUT to RxResponse, and parses the reply. It returns True only for a
    ''' non-error reply whose id matches the command's frame id, and then sets mError to 0. Every
    ''' other outcome returns False with a code in mError. Rsp is Nothing unless a reply was parsed,
    ''' so a caller may still see an error reply after False.
    ''' </summary>
    Private Function TxCmdRxRsp(ByVal Cmd As S004Command, ByRef Rsp As S004Response) As Boolean
        Dim ReturnValue As Boolean

        ' Only the link state is checked, not mConnectionStatus, so UpdateReaderInfo can run
        ' during Connect before the status flag is set. This throw is outside the Try and reaches
        ' the caller.
        If Not mStxE2.IsConnected Then
            Throw New InvalidOperationException("Reader is Not Connected")
        End If

        ReturnValue = False
        Rsp = Nothing

        Try

            ' The command is logged before it is sent, so a failed send still appears in the debug
            ' output.
            DebugPrintS004Payload("Tx", Cmd)

            'Send the command
            If mStxE2.TxCommand(Cmd) Then

                ' Any Nothing from TryCreate is treated below as a timeout, code 1.
                Rsp = S004Response.TryCreate(mStxE2.RxResponse(CMD_RESPONSE_TIME_OUT))

                If Rsp IsNot Nothing Then

                    DebugPrintS004Payload("Rx", Rsp)

                    If Not Rsp.IsError Then
                        ' A non-error reply carries, in ErrId, the frame id of the command it
                        ' answers. A different id means the reply answers another frame, and it is
                        ' rejected with code 8.
                        If Rsp.ErrId = Cmd.FrameId Then
                            mError = 0 'no error
                            ReturnValue = True

                        Else
                            'Wrong response packet...
                            mError = 8
                        End If
                    Else
                        ' The reader's error id becomes the status code, and Rsp is still handed
                        ' back to the caller.
                        mError = Rsp.ErrId
                    End If

                Else
                    mError = 1 'response timed out
                    System.Diagnostics.Debug.WriteLine(String.Format("... Command {0} Timed Out", S004Support.CommandIdToString(Cmd.CmdId)))
                End If

            Else
                mError = 2 'port write error
                System.Diagnostics.Debug.WriteLine(String.Format("... Command {0} Failed Tx", S004Support.CommandIdToString(Cmd.CmdId)))
            End If

        Catch ex As Exception
            ' Exceptions from sending or parsing end here. The method returns False with mError
            ' set as for a failed send.
            mError = 2 'port write error
            System.Diagnostics.Debug.WriteLine("S00x: Exception in TxCmdRxRsp: " & ex.Message)
        End Try
        Return ReturnValue

    End Function

#End Region

#Region " Debug Routines"

    ''' <summary>
    ''' Shared helper that takes the StxE2Frame base, so both commands and responses can be logged
    ''' with a label and a millisecond timestamp. Debug.WriteLine is compiled only into builds that
    ''' define DEBUG.
    ''' </summary>
    Private Shared Sub DebugPrintS004Payload(ByVal Label As String, ByVal Frame As StxE2Frame)
        Debug.WriteLine(String.Format("{0} @ {1}: {2}", Label, DateTime.Now.ToString("HH:mm:ss.fff"), Frame.ToString))
    End Sub

#End Region


End Class

End Namespace
