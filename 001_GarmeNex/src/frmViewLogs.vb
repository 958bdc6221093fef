' Lists the Log_*.txt files in the application's folder as a tree: a root node, then year nodes,
' then month nodes, then one node per file labelled with its creation date and time. Each file
' node keeps the file's path in its Tag. Selecting such a node reads the file into the rich text
' box.
Imports System.IO

Public Class frmViewLogs

    ''' <summary>
    ''' DirectoryPath has no trailing separator, so one is added here.
    ''' </summary>
    Public Shared DesktopDirectory As String = My.Application.Info.DirectoryPath & "\"

    Private Sub frmViewLogs_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tnRoot As New TreeNode("HandHeld Log Files")
        Dim tnYear As TreeNode
        Dim tnMonth As TreeNode
        Dim tnFile As TreeNode
        Dim dt As Date
        Dim LogFiles As String()
        Dim NewYear As Boolean
        Dim NewMonth As Boolean
        Dim sDate As String
        Dim sMonth As String
        Dim sYear As String

        Try
            ' DirectoryPath is a full path, so GetFiles returns full paths, which are stored in
            ' the file nodes' Tags.
            LogFiles = Directory.GetFiles(DesktopDirectory, "Log_*.txt")

            For Each File As String In LogFiles
                ' Files are grouped by creation time, not by any date in the file name. Nodes are
                ' added in the order GetFiles returns the files, without sorting.
                dt = IO.File.GetCreationTime(File)
                sYear = dt.Year.ToString
                sMonth = GetMonth(dt)
                sDate = dt.ToShortDateString & " " & dt.ToShortTimeString

                'get the year node.
                NewYear = True
                ' Each year node is found by a linear search on its text. The first file from a
                ' year creates that year's node, and later files from the same year reuse it.
                For Each nd As TreeNode In tnRoot.Nodes
                    If nd.Text = sYear Then
                        NewYear = False
                        tnYear = nd
                        Exit For
                    End If
                Next
                If NewYear Then
                    tnYear = New TreeNode(sYear)
                    tnRoot.Nodes.Add(tnYear)
                End If

                'get the Month node.
                NewMonth = True
                If Not tnYear Is Nothing Then
                    ' Months are searched only inside the current year, so the same month in two
                    ' years gets two separate nodes.
                    For Each nd As TreeNode In tnYear.Nodes
                        If nd.Text = sMonth Then
                            NewMonth = False
                            tnMonth = nd
                            Exit For
                        End If
                    Next
                    If NewMonth Then
                        tnMonth = New TreeNode(sMonth)
                        tnYear.Nodes.Add(tnMonth)
                    End If

                    If Not tnMonth Is Nothing Then
                        tnFile = New TreeNode(sDate)
                        ' Only file nodes carry a Tag; the root, year and month nodes keep
                        ' Nothing, which is how AfterTreeSelect tells them apart.
                        tnFile.Tag = File
                        tnMonth.Nodes.Add(tnFile)
                    End If
                End If

            Next

            tvLogs.Nodes.Add(tnRoot)
            tvLogs.ExpandAll()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub tvLogs_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLogs.AfterSelect
        AfterTreeSelect()
    End Sub

    Private Sub AfterTreeSelect()
        Dim sr As StreamReader
        Dim tn As TreeNode

        Try
            ' The box is cleared first, so selecting the root, a year or a month leaves it empty.
            rtbLogs.Text = ""
            tn = tvLogs.SelectedNode
            If Not tn.Tag Is Nothing Then
                ' A file node's Tag is a full path, which is longer than 8 characters.
                If tn.Tag.ToString.Length > 8 Then
                    ' The whole file is read into memory at once.
                    sr = New StreamReader(tn.Tag.ToString)
                    rtbLogs.Text = sr.ReadToEnd
                    sr.Close()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns English month names regardless of the current culture. Date.Month is always 1 to 12,
    ''' so Case Else is not reached.
    ''' </summary>
    Private Function GetMonth(ByVal D As Date) As String
        Select Case D.Month
            Case 1
                Return "January"
            Case 2
                Return "February"
            Case 3
                Return "March"
            Case 4
                Return "April"
            Case 5
                Return "May"
            Case 6
                Return "June"
            Case 7
                Return "July"
            Case 8
                Return "August"
            Case 9
                Return "September"
            Case 10
                Return "October"
            Case 11
                Return "November"
            Case 12
                Return "December"
            Case Else
                Return "UnKnown"
        End Select

    End Function

End Class
