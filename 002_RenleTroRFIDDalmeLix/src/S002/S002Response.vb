Imports RenleTro.Utility

Namespace S002
  Friend Class S002Response
    Inherits StxE2Frame

    ' A new S002Response object will be created as the result of a previously filtered StxE2Frame.
    ' (i.e. the Frame CommType or Mode byte has already been checked to be a Not Addressed Communication/Reply frame
    ' and used to possibly create a new S002Response object)

    Public Sub New(ByVal Frame As StxE2Frame)
      MyBase.New(Frame)
    End Sub

    ''' <summary>
    ''' No range check is made. IsError classifies the frame purely by the byte value.
    ''' </summary>
    Public Sub New(ByVal ErrId As Byte, ByVal Data() As Byte)
      mFrameId = ErrId
      SetData(Data)
    End Sub

    ''' <summary>
    ''' CmdId and ErrId read the same byte. Which one is meaningful depends on IsError.
    ''' </summary>
    Public Property CmdId() As CommandId
      Get
        Return CType(mFrameId, CommandId)
      End Get
      Set(ByVal value As CommandId)
        mFrameId = CType(value, Byte)
      End Set
    End Property

    Public Property ErrId() As ErrorId
      Get
        Return CType(mFrameId, ErrorId)
      End Get
      Set(ByVal value As ErrorId)
        mFrameId = CType(value, Byte)
      End Set
    End Property

    Public ReadOnly Property IsError() As Boolean
      Get
        ' Covers &H80 to &HFF, the range the ErrorId codes use.
        Return mFrameId > &H7F
      End Get
    End Property

    Public Overrides Function ToString() As String
      Dim Result As String = Nothing

      If Not IsError Then
        Result = String.Format("{0}: ", S002Support.CommandIdToString(Me.CmdId))

        If mData IsNot Nothing Then
          For Each Dat In mData
            Result &= ArrayEx.AsString(Dat, "X2", " ") & "; "
          Next

          ' Only trailing spaces are trimmed, so the text ends in ";", e.g. "Name: 01 02;".
          Result = Result.TrimEnd(" "c)
        End If

      Else
        ' An error frame prints its code in hex followed by its text, e.g. "8Fh: No Chip to Scan".
        Result = String.Format("{0:X2}h: {1}", Me.FrameId, S002Support.ErrorIdToString(Me.ErrId))
      End If

      Return Result
    End Function

    ''' <summary>
    ''' Returns Nothing only for a Nothing frame. Any other frame is wrapped without checking its
    ''' contents.
    ''' </summary>
    Public Shared Function TryCreate(ByVal Frame As StxE2Frame) As S002Response
      If Frame IsNot Nothing Then
        Return New S002Response(Frame)
      End If
      Return Nothing
    End Function
  End Class
End Namespace
