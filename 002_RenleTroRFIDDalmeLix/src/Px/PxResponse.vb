' Interprets frames received from the reader. The same frame id byte is read as a command id when
' it is 7Fh or below, and as an error id above that. TryCreate wraps a frame that may be missing
' and returns Nothing instead of failing. ToString uses IsError to choose between the command form
' and the error form.
Imports RenleTro.Utility

Namespace Px
    Friend Class PxResponse
        Inherits StxE2Frame

        Public Sub New(ByVal Frame As StxE2Frame)
            MyBase.New(Frame)
        End Sub

        ''' <summary>
        ''' Writes the frame id and data straight onto the base fields, so the caller decides
        ''' whether the id falls in the command range or the error range.
        ''' </summary>
        Public Sub New(ByVal ErrId As Byte, ByVal Data() As Byte)
            MyBase.mFrameId = ErrId
            MyBase.SetData(Data)
        End Sub

        Public Property CmdId() As CommandId
            Get
                Return CType(MyBase.mFrameId, CommandId)
            End Get
            Set(ByVal value As CommandId)

            End Set
        End Property
        Public Property ErrId() As ErrorId
            Get
                Return CType(MyBase.mFrameId, ErrorId)
            End Get
            Set(ByVal value As ErrorId)
                MyBase.mFrameId = CType(value, Byte)
            End Set
        End Property
        Public ReadOnly Property IsError() As Boolean
            Get
                ' For example, 80h reads as an error, while 7Fh reads as a command.
                Return MyBase.mFrameId > &H7FUI
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim Result As String = Nothing
            If IsError = False Then
                Result = String.Format("{0}: ", PxSupport.CommandIdToString(CType(Me.CmdId, Byte)))
                If MyBase.mData Is Nothing = False Then
                    For Each DataValue() As Byte In MyBase.mData
                        Result = Result & DataValue.AsString("X2", " ")
                    Next
                End If
            Else
                ' An error prints its raw frame id as two hex digits with an h suffix, followed by
                ' the text from ErrorIdToString.
                Result = String.Format("{0:X2}h: {1}", MyBase.FrameId, PxSupport.ErrorIdToString(CType(Me.ErrId, Byte)))
            End If

            Return Result
        End Function

        Public Shared Function TryCreate(ByVal Frame As StxE2Frame) As PxResponse
            If Frame IsNot Nothing Then
                Return New PxResponse(Frame)
            Else
                Return Nothing
            End If
        End Function
    End Class
End Namespace
