' Backs up the database and the photo folder into one directory the user chooses. The load and
' browse handlers fill txtBackUpDir, starting from the saved BackUpLocation setting.
' btnBackUp_Click saves that path back to settings, keeps the previous database backup, has DBMgr
' write a new one, and then copies the photos one by one while lblStatus shows progress.
Imports System.IO
Imports NapexCommon

Public Class frmBackUp
    ''' <summary>
    ''' Fixed file name of the database backup inside the chosen folder; the prior backup is kept as
    ''' Bak_ plus this name.
    ''' </summary>
    Dim DBFileName As String = "ToolTrac.BAK"

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' The dialog starts at the saved location only when that setting is non-empty and the
        ' folder still exists.
        If My.Settings.BackUpLocation <> "" Then
            If Directory.Exists(My.Settings.BackUpLocation) Then
                fbd.SelectedPath = My.Settings.BackUpLocation
            End If
        End If
        fbd.ShowDialog()
        If Directory.Exists(fbd.SelectedPath) Then
            txtBackUpDir.Text = fbd.SelectedPath
        End If
    End Sub

    Private Sub frmBackUp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If My.Settings.BackUpLocation <> "" Then
            txtBackUpDir.Text = My.Settings.BackUpLocation
        End If
    End Sub

    Private Sub btnBackUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackUp.Click
        Dim sBackUpLoc As String = ""
        Dim sPhotos() As String = Nothing
        Dim sPhoto As String = ""
        Dim numPhotos As Integer = 0
        Dim numCurrentPhoto As Integer = 0

        Try
            If Not Directory.Exists(txtBackUpDir.Text) Then
                MsgBox("This directory does not exist.  Please select another location")
                Return
            End If

            sBackUpLoc = txtBackUpDir.Text
            ' A trailing backslash lets plain concatenation build file paths, e.g. C:\Backups
            ' becomes C:\Backups\ and the database goes to C:\Backups\ToolTrac.BAK.
            If Not sBackUpLoc.EndsWith("\") Then
                sBackUpLoc = txtBackUpDir.Text & "\"
            End If
            My.Settings.BackUpLocation = sBackUpLoc
            My.Settings.Save()
            Try
                lblStatus.Text = "Beginning Database BackUp"
                ' An existing backup is copied over Bak_ToolTrac.BAK and then deleted, so only one
                ' earlier generation survives each run.
                If File.Exists(sBackUpLoc & DBFileName) Then
                    File.Copy(sBackUpLoc & DBFileName, sBackUpLoc & "Bak_" & Path.GetFileName(DBFileName), True)
                    File.Delete(sBackUpLoc & DBFileName)
                End If
                DBMgr.BackUpDatabase(sBackUpLoc & DBFileName)
                lblStatus.Text = "Database Backup Successful"

                Application.DoEvents()

                ' Returning here leaves the database backup made but no photos copied.
                If Not Directory.Exists(My.Settings.PhotoStorageLocation) Then
                    MsgBox("Photo directory can not be found:  " & My.Settings.PhotoStorageLocation)
                    lblStatus.Text = "Photos not backed up"
                    Return
                End If

                sPhotos = Directory.GetFiles(My.Settings.PhotoStorageLocation)
                numPhotos = sPhotos.Length
                For Each sPhoto In sPhotos
                    ' A photo is skipped when a file of the same name is already in the backup
                    ' folder, though the progress counter still counts it.
                    If Not File.Exists(sBackUpLoc & Path.GetFileName(sPhoto)) Then
                        File.Copy(sPhoto, sBackUpLoc & Path.GetFileName(sPhoto))
                    End If
                    numCurrentPhoto = numCurrentPhoto + 1
                    lblStatus.Text = "Copying photo " & numCurrentPhoto.ToString & " of " & numPhotos.ToString
                    Application.DoEvents()
                Next

                lblStatus.Text = "Finished with system Backup"
            Catch ex2 As Exception
                MsgBox(Utilities.getFullErrorMessage(ex2))
            End Try

        Catch ex3 As Exception
            MsgBox(Utilities.getFullErrorMessage(ex3))
        End Try

    End Sub
End Class
