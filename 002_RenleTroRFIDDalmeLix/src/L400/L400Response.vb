' Wraps a payload received from the reader, whose one 16-bit payload id holds either a command id
' or, above 7FFFh, an error code. IsError decides which reading applies, and ToString and callers
' use CmdId or ErrId accordingly. TryCreate returns Nothing for a missing payload instead of
' throwing.
Imports System.Runtime.InteropServices

Namespace L400

    Friend Class L400Response
        Inherits StxNGPayload

        Public Sub New(ByVal Payload As StxNGPayload)
            MyBase.New(Payload)
        End Sub

        Public Sub New(ByVal ErrId As UInt16, ByVal Data() As Byte)
            mPayloadId = ErrId
            SetData(Data)
        End Sub

        Public Property CmdId() As CommandId
            Get
                Return CType(mPayloadId, CommandId)
            End Get
            Set(ByVal value As CommandId)

            End Set
        End Property

        Public Property ErrId() As ErrorId
            Get
                Return CType(mPayloadId, ErrorId)
            End Get
            Set(ByVal value As ErrorId)
                mPayloadId = value
            End Set
        End Property

        Public ReadOnly Property IsError() As Boolean
            Get
                ' The top bit splits the id space: 8000h and above are errors, while 7FFFh and
                ' below are command ids.
                Return mPayloadId > &H7FFF
            End Get
        End Property

        Public Overrides Function ToString() As String
            If Not Me.IsError Then
                Return String.Format( _
                    "{0}: {1}", _
                    Misc.CommandIdToString(CmdId), RenleTro.Utility.ArrayEx.AsString(mData, "X2", " "))
            Else
                ' Errors print the raw id as four hex digits, together with the text from
                ' Misc.ErrorIdToString, which falls back to a generic message for unknown codes.
                Return String.Format( _
                    "{0:X4}h: {1}", _
                    Me.PayloadId, Misc.ErrorIdToString(ErrId))
            End If
        End Function

        Public Shared Function TryCreate(ByVal Payload As StxNGPayload) As L400Response
            If Payload IsNot Nothing Then Return New L400Response(Payload)
            Return Nothing
        End Function
    End Class

End Namespace
