' Writes an Image as a JPEG, either to a path chosen in a save dialog or to a path given by the
' caller.
Imports System.Drawing.Imaging
Imports System.IO

Class VideoHelper

    ''' <summary>
    ''' Cancelling the dialog writes nothing, and FileMode.Create overwrites an existing file.
    ''' </summary>
    Public Shared Sub SaveImageCapture(ByVal image As Image)

        Dim saveFileDialog1 As New SaveFileDialog()
        saveFileDialog1.FileName = "Image"
        saveFileDialog1.DefaultExt = ".Jpg"
        saveFileDialog1.Filter = "Image (.jpg)|*.jpg"

        If saveFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim fileName As String = saveFileDialog1.FileName
            Using fs As New FileStream(fileName, FileMode.Create)
                image.Save(fs, System.Drawing.Imaging.ImageFormat.Jpeg)
            End Using
        End If
    End Sub

    Public Shared Sub SaveImageCapture(ByVal Image As System.Drawing.Image, ByVal FilePath As String)

        Try
            Using fs As New FileStream(FilePath, FileMode.Create)
                Image.Save(fs, System.Drawing.Imaging.ImageFormat.Jpeg)
            End Using
        Catch ex As Exception
            ' Adds the path to the message and keeps the original exception as the inner
            ' exception.
            Throw New Exception("Error saving image file:  " & FilePath, ex)
        End Try
    End Sub
End Class
