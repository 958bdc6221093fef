Namespace Global.MellelioCommon

    ''' <summary>
    ''' The second name some forms use for NapexCommon.Utilities; it hands on to it.
    ''' </summary>
    Public Module Utilities

        Public Function getFullErrorMessage(ByVal ex As Exception) As String
            Return NapexCommon.Utilities.getFullErrorMessage(ex)
        End Function

    End Module

End Namespace
