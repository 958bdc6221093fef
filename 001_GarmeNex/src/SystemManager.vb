' Fronts either an L400 or an S002 controller, chosen by Reader_Type, and turns their batched tag
' events into one TagRead per tag ID. Assigning a controller property detaches handlers from the
' previous one, attaches them to the new one and caches its comm object. ReadTagData and GetTagID
' talk to the reader directly through that comm path. Enable and DisableRFIDReader toggle
' auto-scan on the selected controller, but only while it reports connected.
Imports RenleTro.RFID.DalmeLix.L400

Public Class SystemManager

    Public Enum ReaderType
        L400
        S002
    End Enum


    ''' <summary>
    ''' Defaults to L400, the enum's first value, until assigned.
    ''' </summary>
    Public Reader_Type As ReaderType
    Public L400Antennas As Integer
    Private mL400Ctrl As L400Controller = Nothing
    Private mS002Ctrl As S002Controller = Nothing
    Private mS002Comm As RenleTro.RFID.DalmeLix.S002.S002Comm = Nothing
    Private mL400Comm As RenleTro.RFID.DalmeLix.L400.L400Comm = Nothing

    Public Delegate Sub TagReadDelegate(ByVal TID As UInt64)

    Public Event TagRead As TagReadDelegate

    Public Property S002Ctrl() As S002Controller
        Get
            S002Ctrl = mS002Ctrl
        End Get

        Set(ByVal mNewS002Controller As S002Controller)
            ' Detaching first stops a replaced controller from still feeding TagRead. Reassigning
            ' the same controller removes and re-adds its handlers, so they are not doubled.
            If Not mS002Ctrl Is Nothing Then
                RemoveHandler mS002Ctrl.StatusChange, AddressOf mS002Ctrl_StatusChange
                RemoveHandler mS002Ctrl.RFIDTagsRead, AddressOf mS002Ctrl_RFIDTagsRead
            End If
            mS002Ctrl = mNewS002Controller
            ' Cached at assignment time. A later change to the controller's S002Comm is not seen
            ' here.
            mS002Comm = If(mS002Ctrl Is Nothing, Nothing, mS002Ctrl.S002Comm)
            If Not mS002Ctrl Is Nothing Then
                AddHandler mS002Ctrl.StatusChange, AddressOf mS002Ctrl_StatusChange
                AddHandler mS002Ctrl.RFIDTagsRead, AddressOf mS002Ctrl_RFIDTagsRead
            End If

        End Set
    End Property

    Public Property L400Ctrl() As L400Controller
        Get
            Return mL400Ctrl
        End Get

        Set(ByVal mNewL400Controller As L400Controller)
            If Not mL400Ctrl Is Nothing Then
                RemoveHandler mL400Ctrl.StatusChange, AddressOf mL400Ctrl_StatusChange
                RemoveHandler mL400Ctrl.RFIDTagsRead, AddressOf mL400Ctrl_RFIDTagsRead
            End If
            mL400Ctrl = mNewL400Controller
            If Not mL400Ctrl Is Nothing Then
                AddHandler mL400Ctrl.StatusChange, AddressOf mL400Ctrl_StatusChange
                AddHandler mL400Ctrl.RFIDTagsRead, AddressOf mL400Ctrl_RFIDTagsRead
            End If

            mL400Comm = If(mL400Ctrl Is Nothing, Nothing, mL400Ctrl.L400Comm)

        End Set
    End Property


    ''' <summary>
    ''' Does nothing if the controller is missing or not yet connected. IsConnected turns True only
    ''' after the control thread finishes init.
    ''' </summary>
    Public Sub EnableRFIDReader()
        If Reader_Type = ReaderType.L400 Then
            If Not mL400Ctrl Is Nothing Then
                If mL400Ctrl.IsConnected = True Then
                    mL400Ctrl.AutoScanning = True
                End If
            End If
        Else
            If Not mS002Ctrl Is Nothing Then
                If mS002Ctrl.IsConnected = True Then
                    mS002Ctrl.AutoScanning = True
                End If
            End If
        End If
    End Sub

    Public Sub DisableRFIDReader()
        If Reader_Type = ReaderType.L400 Then
            If Not mL400Ctrl Is Nothing Then
                If mL400Ctrl.IsConnected = True Then
                    mL400Ctrl.AutoScanning = False
                End If
            End If
        Else
            If Not mS002Ctrl Is Nothing Then
                If mS002Ctrl.IsConnected = True Then
                    mS002Ctrl.AutoScanning = False
                End If
            End If
        End If
    End Sub


    Sub mL400Ctrl_StatusChange(ByVal sender As L400Controller, ByVal Status As L400Controller.ReaderTask)

    End Sub

    Sub mS002Ctrl_StatusChange(ByVal Sender As S002Controller, ByVal Status As S002Controller.ReaderTask)

    End Sub

    Sub mL400Ctrl_RFIDTagsRead(ByVal sender As L400Controller, ByVal TagList As List(Of TagEvent))

        Try

            For Each tag As TagEvent In TagList
                ' The bytes are reversed before ToUInt64, which reads 8 bytes from index 0. On a
                ' little-endian machine TagData {01,02,03,04,05,06,07,08} becomes
                ' 0x0102030405060708. Fewer than 8 bytes throws, and the message box shows the
                ' error.
                ProcessTagRead(System.BitConverter.ToUInt64(RenleTro.Utility.ArrayEx.GetInReverse(tag.TagData), 0))
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' IDs are passed through unchanged, and an empty list raises nothing.
    ''' </summary>
    Sub mS002Ctrl_RFIDTagsRead(ByVal Sender As S002Controller, ByVal TagList As System.Collections.Generic.List(Of UInt64))

        For Each tag As UInt64 In TagList
            ProcessTagRead(tag)
        Next
    End Sub

    Private Sub ProcessTagRead(ByVal TID As UInt64)
        RaiseEvent TagRead(TID)
    End Sub

    Public Function ReadTagData(ByVal TagID As UInt64) As String

        ' Holds 33 bytes, and the whole buffer is decoded as UTF-8. Unfilled trailing zero bytes
        ' therefore appear as NUL characters in the result.
        Dim bTagData(32) As Byte
        Dim Utf8 As New System.Text.UTF8Encoding

        Try
            Select Case Reader_Type
                Case ReaderType.S002

                    If mS002Comm.ISOReadTagBuffer(TagID, 0, 8, bTagData, 4) Then
                        ReadTagData = Utf8.GetString(bTagData)
                    Else
                        ReadTagData = "Error"
                    End If

                Case ReaderType.L400

            End Select

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function




    ''' <summary>
    ''' Returns a tag ID only when the inventory saw exactly one tag. Otherwise the function falls
    ''' through and returns the default 0.
    ''' </summary>
    Public Function GetTagID() As UInt64

        Dim TagList As List(Of UInt64) = Nothing

        Select Case Reader_Type
            Case ReaderType.S002

                If (S002Ctrl.S002Comm.ISOInventory(TagList)) Then
                    If TagList.Count = 1 Then
                        Return TagList(0)
                    End If
                End If

            Case ReaderType.L400
                L400Ctrl.AutoScanning = True
        End Select


    End Function

End Class
