' Builds the command frames sent to the reader. Each one is a not-addressed StxE2Frame: the
' command id is stored in the inherited frame id byte, and the data chunks are stored in the
' inherited mData list. One array goes in through SetData, and a list of arrays is appended as it
' stands.
Imports RenleTro.Utility

Namespace S002

  Friend Class S002Command
    Inherits StxE2Frame

    ' All commands to the Reader are sent as NOT ADDRESSED STX_E2 Communication frames
    Private Const COMMAND_FRAME_TYPE As StxE2FrameType = StxE2FrameType.NOTADDRESSED

    Public Sub New(ByVal CmdId As CommandId)
      MyBase.New(COMMAND_FRAME_TYPE)
      Me.CmdId = CmdId
    End Sub

    Public Sub New(ByVal CmdId As CommandId, ByVal Data() As Byte)
      MyBase.New(COMMAND_FRAME_TYPE)
      Me.CmdId = CmdId
      SetData(Data)
    End Sub

    Public Sub New(ByVal CmdId As CommandId, ByVal Data As List(Of Byte()))
      MyBase.New(COMMAND_FRAME_TYPE)
      Me.CmdId = CmdId
      mData.AddRange(Data)
    End Sub

    Public Property CmdId() As CommandId
      Get
        Return CType(mFrameId, CommandId)
      End Get
      Set(ByVal value As CommandId)
        ' Ids above 7Fh are rejected because S002Response.IsError treats any frame id above 7Fh as
        ' an error reply, so such a command id would read back as an error.
        If value > &H7FuS Then
          Throw New ArgumentOutOfRangeException("CmdId", value, "CmdId must be between 00h and 7Fh")
        End If
        mFrameId = value
      End Set
    End Property

    Public Overrides Function ToString() As String
      Dim Result = String.Format("{0}: ", S002Support.CommandIdToString(Me.CmdId))

      If mData IsNot Nothing Then
        For Each Dat In mData
          Result &= ArrayEx.AsString(Dat, "X2", " ")
        Next
      End If

      Return Result
    End Function

  End Class
End Namespace
