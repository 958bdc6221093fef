' Stand-in for the ActiveSync (RAPI) link to the Windows Mobile handheld, as
' NapexCommon.ActiveSyncManager and MellelioCommon.ActiveSyncManager. There is no handheld here:
' the handheld's storage is a folder, and the handheld counts as connected while that folder
' exists.
'
' The folder is the one named by the environment variable GARMENEX_HANDHELD_DIR. When that is not
' set, it is the folder HandHeld beside the program (AppDomain base directory).
'
' The two names are one class: NapexCommon.ActiveSyncManager inherits
' MellelioCommon.ActiveSyncManager, so that the instance GetInstance returns can be kept in a
' variable of either type.

Imports System.IO

Namespace MellelioCommon

    Public Class ActiveSyncManager

        Public Const HANDHELD_DIR_VARIABLE As String = "GARMENEX_HANDHELD_DIR"

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' The handheld's storage folder, read each time so that a changed setting takes effect.
        ''' </summary>
        Public ReadOnly Property DeviceFolder() As String
            Get
                Dim Folder As String = Environment.GetEnvironmentVariable(HANDHELD_DIR_VARIABLE)
                If String.IsNullOrEmpty(Folder) Then
                    Folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HandHeld")
                End If
                Return Folder
            End Get
        End Property

        Public ReadOnly Property IsDevicePresent() As Boolean
            Get
                Return Directory.Exists(DeviceFolder)
            End Get
        End Property

        ''' <summary>
        ''' Copies a desktop file to the handheld under its own name. A relative name that is not
        ''' found from the current folder is taken from the program's folder. With FailIfExists False a file of that name on the
        ''' handheld is replaced. Returns the file's path on the handheld, or "" when nothing was
        ''' copied: the desktop file is missing, or FailIfExists is True and the handheld has the
        ''' file already. Throws when the handheld is not connected.
        ''' </summary>
        Public Function CopyFileToHandHeld(ByVal FileName As String, ByVal FailIfExists As Boolean) As String
            Dim Source As String = If(File.Exists(FileName), Path.GetFullPath(FileName), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FileName))
            Dim Target As String = Path.Combine(ConnectedFolder(), NameOnly(FileName))

            If Not File.Exists(Source) OrElse (FailIfExists AndAlso File.Exists(Target)) Then
                Return ""
            End If

            File.Copy(Source, Target, True)
            Return Target
        End Function

        ''' <summary>
        ''' The handheld's log files (Log_*.txt), by name, which are the files it has for the
        ''' desktop.
        ''' </summary>
        Public Function ListHHFiles() As List(Of String)
            Dim Files As New List(Of String)

            For Each FilePath As String In Directory.GetFiles(ConnectedFolder(), "Log_*.txt")
                Files.Add(Path.GetFileName(FilePath))
            Next

            Return Files
        End Function

        ''' <summary>
        ''' Copies a handheld file into the program's folder. With FailIfExists False a desktop
        ''' file of that name is replaced. Returns the desktop path, or "" when nothing was copied:
        ''' the handheld has no such file, or FailIfExists is True and the desktop has it already.
        ''' Throws when the handheld is not connected.
        ''' </summary>
        Public Function CopyFileToDesktop(ByVal FileName As String, ByVal FailIfExists As Boolean) As String
            Dim Source As String = Path.Combine(ConnectedFolder(), NameOnly(FileName))
            Dim Target As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, NameOnly(FileName))

            If Not File.Exists(Source) OrElse (FailIfExists AndAlso File.Exists(Target)) Then
                Return ""
            End If

            File.Copy(Source, Target, True)
            Return Target
        End Function

        ''' <summary>
        ''' Deletes the handheld file of that name; a path is reduced to its name, so the desktop
        ''' path CopyFileToDesktop returned names the handheld file it came from. A missing file is
        ''' not an error. Throws when the handheld is not connected.
        ''' </summary>
        Public Sub DeleteFileFromHandHeld(ByVal FileName As String)
            Dim Target As String = Path.Combine(ConnectedFolder(), NameOnly(FileName))

            If File.Exists(Target) Then
                File.Delete(Target)
            End If
        End Sub

        Private Function ConnectedFolder() As String
            If Not IsDevicePresent Then
                Throw New IOException("The handheld device is not connected.")
            End If
            Return DeviceFolder
        End Function

        ''' <summary>
        ''' The file name after the last \ or /, as the program's paths may use either.
        ''' </summary>
        Private Shared Function NameOnly(ByVal FileName As String) As String
            Return FileName.Substring(FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        End Function

    End Class

End Namespace

Namespace NapexCommon

    Public Class ActiveSyncManager
        Inherits MellelioCommon.ActiveSyncManager

        Private Shared mInstance As ActiveSyncManager
        Private Shared mInstanceLock As New Object

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The one manager of the program.
        ''' </summary>
        Public Shared Function GetInstance() As ActiveSyncManager
            SyncLock mInstanceLock
                If mInstance Is Nothing Then
                    mInstance = New ActiveSyncManager()
                End If
                Return mInstance
            End SyncLock
        End Function

    End Class

End Namespace
