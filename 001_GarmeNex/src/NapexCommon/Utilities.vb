Namespace Global.NapexCommon

    ''' <summary>
    ''' Small helpers shared by the forms and the data layer. A Module, so files that import
    ''' NapexCommon can call its members unqualified.
    ''' </summary>
    Public Module Utilities

        ''' <summary>
        ''' The exception's message followed by the message of each inner exception, joined by " --> ".
        ''' </summary>
        Public Function getFullErrorMessage(ByVal ex As Exception) As String
            Dim Message As String = ex.Message
            ex = ex.InnerException
            Do While ex IsNot Nothing
                Message &= " --> " & ex.Message
                ex = ex.InnerException
            Loop
            Return Message
        End Function

        ''' <summary>
        ''' True for a non-zero number and for "True", "Yes", "Y" or "T" in any case; False for
        ''' anything else, including Nothing, DBNull and empty text.
        ''' </summary>
        Public Function anythingToBoolean(ByVal Value As Object) As Boolean
            Dim Text As String = If(Value Is Nothing OrElse IsDBNull(Value), "", Value.ToString.Trim.ToUpper)
            If IsNumeric(Text) Then Return CDbl(Text) <> 0
            Return Text = "TRUE" OrElse Text = "YES" OrElse Text = "Y" OrElse Text = "T"
        End Function

    End Module

End Namespace
