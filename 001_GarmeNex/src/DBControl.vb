Imports System.Data.SqlClient
Imports NapexCommon.NapexCommon
Imports RenleTro.Logger
Imports RenleTro
Public Class DBControl
    ''' <summary>
    ''' Set by whichever constructor runs. If the DataAccess constructor throws, it stays Nothing,
    ''' and every later method that calls it fails inside that method's own Try block.
    ''' </summary>
    Dim DA As NapexCommon.DataAccess
    ''' <summary>
    ''' Holds the DataSet of whichever method last assigned it, so its contents only reflect the
    ''' most recent such call.
    ''' </summary>
    Dim oDS As DataSet

    ''' <summary>
    ''' Builds the connection string from the DBServerName, DBName, DBUserID and DBPassWord
    ''' settings. The label reads Connected once the DataAccess constructor returns without
    ''' throwing. Any exception is logged, the label turns red with ERROR, and the constructor
    ''' itself does not throw.
    ''' </summary>
    Public Sub New()
        'Connect
        Try
            DA = New NapexCommon.DataAccess(NapexCommon.DataAccess.enumDBType.SQLServer, CreateConnectionString(My.Settings.DBServerName, My.Settings.DBName, My.Settings.DBUserID, My.Settings.DBPassWord), False)
            frmMain.tsslDBStatus.Text = "Connected"
            frmMain.tsslDBStatus.BackColor = Color.LimeGreen
        Catch ex As Exception
            frmMain.tsslDBStatus.Text = "ERROR"
            frmMain.tsslDBStatus.BackColor = Color.Red
            AppLogger.LogMsg(LogLevel.Exc, "Exception in DBManager.New: {0}", NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try
    End Sub
    ''' <summary>
    ''' Uses the connection string CS exactly as given. Success and failure are shown on the status
    ''' label the same way as in the settings-based constructor.
    ''' </summary>
    Public Sub New(ByVal CS As String)
        'Connect
        Try
            DA = New NapexCommon.DataAccess(NapexCommon.DataAccess.enumDBType.SQLServer, CS, False)
            frmMain.tsslDBStatus.Text = "Connected"
            frmMain.tsslDBStatus.BackColor = Color.LimeGreen
        Catch ex As Exception
            frmMain.tsslDBStatus.Text = "ERROR"
            frmMain.tsslDBStatus.BackColor = Color.Red
            AppLogger.LogMsg(LogLevel.Exc, "Exception in DBManager.New: {0}", NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try
    End Sub
    ''' <summary>
    ''' Builds the connection string from explicit parts through CreateConnectionString instead of
    ''' from settings. The status label and logging behave as in the other two constructors.
    ''' </summary>
    Public Sub New(ByVal DBServer As String, ByVal DBName As String, ByVal DBUserID As String, DBPW As String)
        'Connect
        Try
            DA = New NapexCommon.DataAccess(NapexCommon.DataAccess.enumDBType.SQLServer, CreateConnectionString(DBServer, DBName, DBUserID, DBPW), False)
            frmMain.tsslDBStatus.Text = "Connected"
            frmMain.tsslDBStatus.BackColor = Color.LimeGreen
        Catch ex As Exception
            frmMain.tsslDBStatus.Text = "ERROR"
            frmMain.tsslDBStatus.BackColor = Color.Red
            AppLogger.LogMsg(LogLevel.Exc, "Exception in DBManager.New: {0}", NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try
    End Sub
    ''' <summary>
    ''' Joins the parts as they stand: ("srv", "db", "u", "p") gives Data Source=srv;Initial
    ''' Catalog=db;Persist Security Info=True;User ID=u;Password=p.
    ''' </summary>
    Public Function CreateConnectionString(ByVal ServerName As String, ByVal DB As String, ByVal UID As String, ByVal PW As String) As String
        Return "Data Source=" & ServerName & ";Initial Catalog=" & DB & ";Persist Security Info=True;User ID=" & UID & ";Password=" & PW

    End Function

    Public Function InsertUserLogin(empRec As EmployeeRecord, ActionCode As String) As Boolean
        Dim sQ As String = ""
        Try
            ' Name, zone and work group use AllowNulls True, so Nothing becomes an empty literal,
            ' while a Nothing EmployeeId becomes NULL; each is cut to 50 characters first.
            ' TimeStamp is sent as Now's default string, which follows the current culture's date
            ' format.
            sQ = "Insert Into UserActivity (UserName, UserID, Zone, WorkGroup, TimeStamp, ActionCode) Values (" & StringToInsertValue(empRec.FullName, 50, True) & ", " & StringToInsertValue(empRec.EmployeeId, 50, False) & ", " & StringToInsertValue(CurrentZone, 50, True) & ", " & StringToInsertValue(CurrentWorkGroup, 50, True) & ", '" & Now & "', '" & EscapeSql(ActionCode) & "')"
            ' True only when ExecuteNonQuery returns exactly 1; any other count gives False rather
            ' than an exception.
            If DA.ExecuteNonQuery(sQ) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' New StackFrame() with no argument describes the current method, so both the log
            ' entry and the wrapped exception name the failing method. The same pattern recurs
            ' across the class, and the caller receives the original exception as InnerException.
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
   
    ''' <summary>
    ''' Returns every Tools row in the zone whose Status is Consumed or Installed, one ToolRecord
    ''' per row. No match gives an empty list, and a query failure is logged and rethrown wrapped.
    ''' </summary>
    Public Function GetConsumedItemsForZone(ByVal Zone As String) As List(Of ToolRecord)
        Dim sQ As String = ""
        Dim ds As DataSet = Nothing
        Dim TRL As New List(Of ToolRecord)
        Try
            sQ = "Select * from Tools Where (Status = 'Consumed' OR Status = 'Installed') and CurrentZone = '" & EscapeSql(Zone) & "'"
            ds = DA.ExecuteQuery(sQ)
            For Each dr As DataRow In ds.Tables(0).Rows
                TRL.Add(New ToolRecord(dr))
            Next
            Return TRL
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns a ToolRecord for the first Tools row with this TagID, or Nothing when there is none.
    ''' A query failure is logged but not rethrown, so the caller also gets Nothing in that case.
    ''' </summary>
    Public Function LookUpToolByTagID(ByVal TagID As String) As ToolRecord
        Dim sQ As String
        Dim ds As DataSet = Nothing
        Dim RetVal As ToolRecord = Nothing
        sQ = "Select * from Tools Where TagID = '" & EscapeSql(TagID) & "'"
        Try
            ds = DA.ExecuteQuery(sQ)
            If ds.Tables(0).Rows.Count > 0 Then
                RetVal = New ToolRecord(ds.Tables(0).Rows(0))
            End If
            Return RetVal
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.LookupToolByUTC: {0}", ex.Message)
        Finally
            If ds IsNot Nothing Then
                ds = Nothing
            End If
            ' Assigning the function name makes RetVal the result when the Catch path ends without
            ' a Return. On the normal path it matches the value already returned.
            LookUpToolByTagID = RetVal
        End Try

    End Function
    ''' <summary>
    ''' Same lookup keyed by ToolID: the first matching row becomes a ToolRecord and no row gives
    ''' Nothing. An exception is logged, after which the function ends without a Return and so
    ''' yields Nothing too.
    ''' </summary>
    Public Function LookupToolByToolID(ByVal ToolID As String) As ToolRecord
        Dim sQ As String
        Dim ds As DataSet = Nothing

        Try
            sQ = "Select * from Tools where ToolID = '" & EscapeSql(ToolID) & "'"
            ds = DA.ExecuteQuery(sQ)
            If ds.Tables(0).Rows.Count > 0 Then
                Return New ToolRecord(ds.Tables(0).Rows(0))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.LookupToolByUTC: {0}", ex.Message)
        Finally
            If ds IsNot Nothing Then
                ds = Nothing
            End If
        End Try


    End Function
    ''' <summary>
    ''' Deletes remarks by their exact text. True only for a count of 1, so a count other than 1,
    ''' such as when duplicate texts match, gives False.
    ''' </summary>
    Public Function DeleteRemark(ByVal Remark As String) As Boolean
        Dim sQ As String

        Try
            sQ = "Delete from Remarks Where RemarkText = '" & EscapeSql(Remark) & "'"
            If DA.ExecuteNonQuery(sQ) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Builds a full path for each PhotoInfo row of the tool by joining PhotoLocation and FileName.
    ''' A tool with no photos gives an empty list.
    ''' </summary>
    Public Function GetPhotosForTool(ByVal ToolID As String) As List(Of String)
        'Gets the photos for a given tool
        Dim sQ As String = ""
        Dim PhotoList As New List(Of String)
        Dim sFile As String = ""
        Try
            sQ = "Select * from PhotoInfo Where ToolID = '" & EscapeSql(ToolID) & "'"
            oDS = DA.ExecuteQuery(sQ)
            For Each DR As DataRow In oDS.Tables(0).Rows
                sFile = DR("PhotoLocation").ToString
                ' A backslash is added only when the location lacks one: C:\pics with a.jpg and
                ' C:\pics\ with a.jpg both give C:\pics\a.jpg.
                If sFile.EndsWith("\") Then
                    sFile = sFile & DR("FileName").ToString
                Else
                    sFile = sFile & "\" & DR("FileName").ToString
                End If
                PhotoList.Add(sFile)
            Next
            Return PhotoList
        Catch ex As Exception
            ' The error is logged and not rethrown. The function then ends without a Return, so
            ' the caller receives Nothing rather than an empty list.
            AppLogger.LogMsgUncond(LogLevel.Err, "Error retrieving photos for tool: " & ToolID, NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try

    End Function
    ''' <summary>
    ''' Stores a photo path split into folder and file name, the same two parts GetPhotosForTool
    ''' joins back. An exception is logged and the result is False.
    ''' </summary>
    Public Function InsertPhotoForTool(ByVal ToolID As String, ByVal FilePath As String) As Boolean
        Dim sQ As String = ""
        Dim fName As String = ""
        Dim fLoc As String = ""
        Try
            fName = System.IO.Path.GetFileName(FilePath)
            ' The folder is what remains after removing the file name text: C:\pics\a.jpg gives
            ' a.jpg and C:\pics\, which keeps the trailing backslash.
            fLoc = FilePath.Replace(fName, "")
            sQ = "Insert Into PhotoInfo (ToolID, PhotoLocation, FileName) Values ('" & EscapeSql(ToolID) & "', '" & EscapeSql(fLoc) & "', '" & EscapeSql(fName) & "')"
            Return DA.ExecuteNonQuery(sQ) = 1
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error inserting photo for tool: " & ToolID, NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try

    End Function
    ''' <summary>
    ''' Removes PhotoInfo rows by file name alone, whatever tool they belong to. True only for a
    ''' count of exactly 1; a failure is logged and rethrown wrapped.
    ''' </summary>
    Public Function DeletePhoto(ByVal FileName As String) As Boolean
        Dim sQ As String
        sQ = "Delete from PhotoInfo Where FileName = '" & EscapeSql(FileName) & "'"
        Try
            Return DA.ExecuteNonQuery(sQ) = 1
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
   
    ''' <summary>
    ''' Fills Zonelist with every Zone value from Zones. The list is replaced before the query runs,
    ''' so the caller's reference always ends up pointing to a new list, which is empty if the query
    ''' fails.
    ''' </summary>
    Public Function GetZones(ByRef Zonelist As List(Of String)) As Boolean
        Zonelist = New List(Of String)
        Dim sQ As String
        Try
            sQ = String.Format("SELECT * FROM Zones")
            oDS = DA.ExecuteQuery(sQ)
            Try
                For Each DR As DataRow In oDS.Tables(0).Rows
                    Try
                        ' A value that cannot convert to String throws here. It is logged and
                        ' skipped, so the remaining zones still load.
                        Zonelist.Add(DR("Zone"))
                    Catch ex As Exception
                        AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.Zones: {0}", ex.Message)
                    End Try
                Next
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.Zones: {0}", ex.Message)
            Finally

            End Try
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.Zones: {0}", ex.Message)
        End Try
        ' Reached only when the query or the loop set-up fails; True is returned as soon as the
        ' loop finishes.
        Return False
    End Function
    ''' <summary>
    ''' Returns the RemarkText of every Remarks row, with no ORDER BY. Failures are logged and
    ''' rethrown wrapped.
    ''' </summary>
    Public Function GetAllRemarks() As List(Of String)

        Dim arRemarks As New List(Of String)

        Try
            oDS = DA.ExecuteQuery("Select * from Remarks")
            For Each DR As DataRow In oDS.Tables(0).Rows
                arRemarks.Add(DR("RemarkText").ToString)
            Next
            Return arRemarks
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try

    End Function
    ''' <summary>
    ''' Stores one remark cut to 250 characters. A Nothing remark becomes NULL because AllowNulls is
    ''' False.
    ''' </summary>
    Public Function InsertRemark(ByVal Remark As String) As Boolean
        Dim sQ As String = ""
        Try
            sQ = "Insert into Remarks (RemarkText) Values (" & StringToInsertValue(Remark, 250, False) & ")"
            If DA.ExecuteNonQuery(sQ) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try

    End Function
    ''' <summary>
    ''' A failure is logged and turned into False instead of an exception, so False covers both an
    ''' error and a count other than 1.
    ''' </summary>
    Public Function DeleteEmployeeById(ByVal EmployeeId As String) As Boolean
        Dim sQ As String

        Try
            sQ = String.Format("DELETE FROM Employees WHERE EmployeeId = '{0}'", EscapeSql(EmployeeId))
            Return (DA.ExecuteNonQuery(sQ) = 1)
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Turns a string into a complete SQL literal, quotes included, so callers place the result
    ''' straight into a statement without adding their own quotes.
    ''' </summary>
    Public Function StringToInsertValue(ByVal StrVal As String, ByVal MaxLength As Integer, ByVal AllowNulls As Boolean) As String
        'Utility to format String values for insert/update SQL statement
        Dim sRetValue As String = "''"
        Try
            ' Nothing gives the empty literal '' when AllowNulls is True and the keyword NULL when
            ' it is False. An empty string is not treated as Nothing and becomes ''.
            If StrVal Is Nothing Then
                If AllowNulls Then
                    sRetValue = "''"
                Else
                    sRetValue = "NULL"
                End If
            Else


                ' Cutting happens before quote doubling, so MaxLength counts the caller's
                ' characters: O'Neil with MaxLength 3 becomes O'N and then the literal 'O''N'.
                If StrVal.Length > MaxLength Then
                    StrVal = StrVal.Substring(0, MaxLength)
                End If
                If InStr(StrVal, "'") > 0 Then
                    StrVal = Replace(StrVal, "'", "''")
                End If
                sRetValue = "'" & StrVal & "'"
            End If
            Return sRetValue
        Catch ex As Exception
            Return StrVal
        End Try
    End Function
    Private Function EscapeSql(ByVal Value As String) As String
        'Doubles single quotes so a value can be placed inside a quoted SQL literal
        If Value Is Nothing Then Return Value
        Return Value.Replace("'", "''")
    End Function
    Public Function IntegerToInsertValue(ByVal IntVal As Integer) As String
        Return IntVal.ToString
    End Function
    ''' <summary>
    ''' Nothing for a Char is the character with code 0. Only that value takes the empty or NULL
    ''' branch, which follows the same AllowNulls rule as StringToInsertValue.
    ''' </summary>
    Public Function CharToInsertValue(ByVal CharVal As Char, ByVal AllowNulls As Boolean) As String
        Dim sRetValue As String = "''"
        If CharVal <> Nothing Then
            sRetValue = "'" & CharVal & "'"
        Else
            If AllowNulls Then
                sRetValue = "''"
            Else
                sRetValue = "NULL"
            End If
        End If
        Return sRetValue
    End Function
    ''' <summary>
    ''' Wraps the date formatted with DateFmt in single quotes; a caller may pass another custom
    ''' format string to change the layout.
    ''' </summary>
    Public Function DateToInsertValue(ByVal DateVal As Date, Optional ByVal DateFmt As String = "MM/dd/yyy HH:mm:ss") As String
        Return "'" & DateVal.ToString(DateFmt) & "'"
    End Function
    ''' <summary>
    ''' Adds one WorkGroups row cut to 50 characters, with Nothing becoming NULL. True only for a
    ''' count of 1; errors are logged and rethrown wrapped.
    ''' </summary>
    Public Function InsertWorkGroup(ByVal WorkGroup As String) As Boolean
        Try
            Dim sQ As String = String.Format("INSERT INTO WorkGroups ( WorkGroup ) VALUES ( {0} )", StringToInsertValue(WorkGroup, 50, False))
            Return DA.ExecuteNonQuery(sQ) = 1
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.InsertWorkGroup: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Reads distinct UserID values from UserActivity rather than from Employees, so it lists
    ''' everyone with logged activity, including IDs that have no Employees row.
    ''' </summary>
    Public Function GetAllEmployeeIDs() As List(Of String)
        Dim sRetVal As New List(Of String)
        Dim sQ As String = "Select Distinct UserID from UserActivity"
        Try
            oDS = DA.ExecuteQuery(sQ)
            For Each DR As DataRow In oDS.Tables(0).Rows
                sRetVal.Add(DR("UserID").ToString)
            Next
            Return sRetVal
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.InsertWorkGroup: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    Public Function GetWorkerTimeInZone(ByVal empID As String) As EmployeeRecord
        Dim sQ As String = ""
        Dim nMinInZone As Integer = 0
        Dim dDiff As New TimeSpan
        Dim dTimeIn As New DateTime
        Dim dTimeOut As New DateTime
        Dim sWG As String = ""
        Dim RetVal As EmployeeRecord
        Try
            ' Dates go in as short date strings with no time, which SQL Server reads as midnight,
            ' so rows later on the EndDate day fall outside the range.
            sQ = "Select * from UserActivity Where UserID = '" & EscapeSql(empID) & "' AND timestamp >= '" & My.Settings.BeginDate.ToShortDateString & "' AND timestamp <= '" & My.Settings.EndDate.ToShortDateString & "' Order By TimeStamp"
            oDS = DA.ExecuteQuery(sQ)
            For Each DR As DataRow In oDS.Tables(0).Rows
                If DR("ActionCode").ToString = "I" Then
                    ' The timestamp goes through its string form and back to a Date, so it is
                    ' parsed using the current culture.
                    dTimeIn = DR("TimeStamp").ToString
                    dTimeOut = New DateTime
                ElseIf DR("ActionCode").ToString = "O" Then
                    dTimeOut = DR("TimeStamp").ToString
                End If
                If dTimeIn <> Nothing And dTimeOut <> Nothing Then
                    dDiff = dTimeOut.Subtract(dTimeIn)
                    nMinInZone = nMinInZone + CInt(Fix(dDiff.TotalMinutes))
                    ' A visit counts once: the rows after its out need a new in.
                    dTimeIn = Nothing
                End If
                ' Overwritten on every row, so the reported work group is that of the latest row
                ' by time; it stays empty when no rows match.
                sWG = DR("WorkGroup").ToString
            Next
            ' The record is built even when no rows match, giving MinutesInZone 0; only the ID,
            ' minutes and work group are set here.
            RetVal = New EmployeeRecord(empID)
            RetVal.MinutesInZone = nMinInZone
            RetVal.CurrentWorkGroup = sWG
            Return RetVal
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.InsertWorkGroup: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Totals whole minutes of in-to-out visits for all workers of one work group in one zone, with
    ''' no date range. Rows are paired within each worker, as GetWorkerTimeInZone does for one
    ''' worker.
    ''' </summary>
    Public Function GetWorkGroupTimeInZone(ByVal Zone As String, ByVal WorkGroup As String) As Integer
        Dim sQ As String = ""
        Dim nMinInZone As Integer = 0
        Dim dDiff As New TimeSpan
        Dim dTimeIn As New DateTime
        Dim dTimeOut As New DateTime
        Dim sUserID As String = ""
        sQ = ""
        Try
            ' The zone's rows, each worker's in time order, so that every in pairs with that
            ' worker's own out.
            sQ = "Select * from UserActivity Where WorkGroup = " & StringToInsertValue(WorkGroup, 50, True) & " AND Zone = @p0 Order By UserID, TimeStamp"
            ' Zone is passed to DA as a separate argument beside the @p0 placeholder instead of
            ' being written into the text. WorkGroup is embedded through StringToInsertValue,
            ' where Nothing becomes ''.
            oDS = DA.ExecuteQuery(sQ, Zone)

            For Each DR As DataRow In oDS.Tables(0).Rows
                If DR("UserID").ToString <> sUserID Then dTimeIn = Nothing : sUserID = DR("UserID").ToString
                If DR("ActionCode").ToString = "I" Then
                    dTimeIn = DR("TimeStamp").ToString
                    dTimeOut = New DateTime
                ElseIf DR("ActionCode").ToString = "O" Then
                    dTimeOut = DR("TimeStamp").ToString
                End If
                If dTimeIn <> Nothing And dTimeOut <> Nothing Then
                    dDiff = dTimeOut.Subtract(dTimeIn)
                    nMinInZone = nMinInZone + CInt(Fix(dDiff.TotalMinutes))
                    dTimeIn = Nothing
                End If
            Next
            Return nMinInZone
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.InsertWorkGroup: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Deletes a work group by exact name after doubling its quotes inline. Errors, including a
    ''' Nothing name, are logged and give False rather than an exception.
    ''' </summary>
    Public Function DeleteWorkGroup(ByVal WorkGroup As String) As Boolean
        Try
            If WorkGroup.Contains("'") Then WorkGroup = WorkGroup.Replace("'", "''")
            Dim sQ As String = String.Format("DELETE FROM WorkGroups WHERE WorkGroup = '{0}'", WorkGroup)
            Return (DA.ExecuteNonQuery(sQ) = 1)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.DeleteWorkGroup: {0}", ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Follows the same pattern as GetZones over the WorkGroups table: the ByRef list is always
    ''' replaced, a row that fails to convert is logged and skipped, and False means the query
    ''' itself failed.
    ''' </summary>
    Public Function GetWorkGroups(ByRef WorkGrouplist As List(Of String)) As Boolean
        WorkGrouplist = New List(Of String)
        Dim sQ As String
        Try
            sQ = String.Format("SELECT * FROM WorkGroups")
            oDS = DA.ExecuteQuery(sQ)
            Try
                For Each DR As DataRow In oDS.Tables(0).Rows
                    Try
                        WorkGrouplist.Add(DR("WorkGroup"))
                    Catch ex As Exception
                        AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.WorkGroups: {0}", ex.Message)
                    End Try
                Next
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.WorkGroups: {0}", ex.Message)
            Finally

            End Try
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.WorkGroups: {0}", ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Adds a zone cut to 20 characters, with Nothing becoming NULL. Errors are logged and give
    ''' False rather than an exception.
    ''' </summary>
    Public Function InsertZone(ByVal Zone As String) As Boolean
        Try
            Dim sQ As String = String.Format("INSERT INTO Zones ( Zone ) VALUES ( {0} )", StringToInsertValue(Zone, 20, False))
            Return (DA.ExecuteNonQuery(sQ) = 1)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.InsertZone: {0}", ex.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Deletes by exact zone text through StringToInsertValue with AllowNulls True, so a Nothing
    ''' zone matches rows whose Zone is the empty string. Failures are logged and rethrown wrapped.
    ''' </summary>
    Public Function DeleteZone(ByVal Zone As String) As Boolean
        Try
            Dim sQ As String = String.Format("DELETE FROM Zones WHERE Zone = {0}", StringToInsertValue(Zone, 50, True))
            Return DA.ExecuteNonQuery(sQ) = 1
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.DeleteZone: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns tools with Status CheckedIn in the zone whose LastActivityDateTime is on or after
    ''' the BeginDate setting's short date, ordered by CurrentWorkGroup. The query text is logged at
    ''' debug level before it runs.
    ''' </summary>
    Public Function GetAllItemsInZone(ByVal Zone As String) As List(Of ToolRecord)
        Dim TRL As New List(Of ToolRecord)
        Dim sQ As String = ""

        Try
            If Zone.Contains("'") Then Zone = Zone.Replace("'", "''")
            sQ = "Select * from Tools Where CurrentZone = '" & Zone & "' AND LastActivityDateTime >= '" & My.Settings.BeginDate.ToShortDateString & "' AND Status = 'CheckedIn' ORDER BY CurrentWorkGroup"
            AppLogger.LogMsg(LogLevel.Dbg, "GetAllItemsInZone SQL Query = " & sQ)
            oDS = DA.ExecuteQuery(sQ)
            For Each DR As DataRow In oDS.Tables(0).Rows
                TRL.Add(New ToolRecord(DR))
            Next
            Return TRL
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    Public Function GetEmployeeCount() As Integer
        Dim sQ As String = ""
        Dim sVal As String = ""
        Try
            sQ = "Select count(*) from employees"
            sVal = DA.ExecuteScalar(sQ)
            ' A non-numeric scalar skips the Return, and the function then yields the Integer
            ' default 0.
            If IsNumeric(sVal) Then
                Return CInt(sVal)
            End If
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " & New System.Diagnostics.StackFrame().GetMethod.Name & "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Copies the ID and names from the first Employees row with this TagID into a new
    ''' EmployeeRecord, with TagID taken from the argument. No row gives Nothing.
    ''' </summary>
    Public Function LookUpEmployeeByTagID(ByVal TID As String) As EmployeeRecord
        Dim sQ As String = ""
        Dim RetVal As EmployeeRecord = Nothing
        Try
            sQ = "Select * from Employees Where TagID = '" & EscapeSql(TID) & "'"
            oDS = DA.ExecuteQuery(sQ)
            If oDS.Tables(0).Rows.Count > 0 Then
                RetVal = New EmployeeRecord
                RetVal.TagID = TID
                RetVal.EmployeeId = oDS.Tables(0).Rows(0).Item("EmployeeID").ToString
                RetVal.FirstName = oDS.Tables(0).Rows(0).Item("FirstName").ToString
                RetVal.LastName = oDS.Tables(0).Rows(0).Item("LastName").ToString

            End If
            Return RetVal
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up first and last name for an ID and reports through EmployeeRec and the Boolean. One
    ''' row fills a new record and returns True, several rows return False, and no row may create an
    ''' employee, depending on CreateNewIfNotFound and the DemoMode setting.
    ''' </summary>
    Public Function LookupEmployeeById(ByVal EmployeeId As String, ByRef EmployeeRec As EmployeeRecord, ByVal CreateNewIfNotFound As Boolean) As Boolean
        Dim sQ As String

        ' Cleared first, so every path that does not build a record leaves the caller holding
        ' Nothing.
        EmployeeRec = Nothing
        Try
            sQ = String.Format("SELECT LastName, FirstName FROM Employees WHERE (EmployeeId = '{0}')", EscapeSql(EmployeeId))
            oDS = DA.ExecuteQuery(sQ)
            Select Case oDS.Tables(0).Rows.Count
                Case 0
                    Try
                        If CreateNewIfNotFound Then
                            'If demo mode create new 
                            If My.Settings.DemoMode Then
                                If MsgBox("Employee Information not found.  Would you like to set up a new employee?", MsgBoxStyle.YesNo, "Create New?") = MsgBoxResult.No Then
                                    Return False
                                Else
                                    If EmployeeRec Is Nothing Then
                                        EmployeeRec = New EmployeeRecord()
                                    End If
                                End If
                                EmployeeRec.EmployeeId = EmployeeId
                                ' InputBox returns an empty string on Cancel, so these loops
                                ' repeat until a non-empty first name and then a non-empty last
                                ' name are typed.
                                While EmployeeRec.FirstName = ""
                                    EmployeeRec.FirstName = InputBox("Enter the First Name", "First Name")
                                    If EmployeeRec.FirstName = "" Then
                                        MsgBox("You must enter a first name")
                                    End If
                                End While
                                While EmployeeRec.LastName = ""
                                    EmployeeRec.LastName = InputBox("Enter the Last Name", "Last Name")
                                    If EmployeeRec.LastName = "" Then MsgBox("You must enter a last name")
                                End While
                            End If


                            ' The result of InsertEmployee is not checked, so True follows the
                            ' call whether or not a row was written.
                            If Not EmployeeRec Is Nothing Then
                                InsertEmployee(EmployeeRec)
                                Return True
                            End If
                        End If
                    Catch ex As Exception
                        ' Errors while prompting or inserting are shown in a message box, and the
                        ' flow drops to the final Return False.
                        MsgBox("There was a problem getting employee information:  " & ex.Message)
                    End Try

                ' TagID is not filled because the query selects only LastName and FirstName; the
                ' ID comes from the argument.
                Case 1
                    EmployeeRec = New EmployeeRecord
                    EmployeeRec.EmployeeId = EmployeeId
                    EmployeeRec.LastName = oDS.Tables(0).Rows(0).Item("LastName").ToString
                    EmployeeRec.FirstName = oDS.Tables(0).Rows(0).Item("FirstName").ToString
                    Return True
                Case Is > 1
                    Return False
            End Select
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.LookupemployeeById: {0}", NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try
Finish:
        Return False

    End Function
    ''' <summary>
    ''' Builds an autocomplete list of distinct tool descriptions. On error it logs and ends without
    ''' a Return, so it yields Nothing.
    ''' </summary>
    Public Function GetAllToolDescriptions() As AutoCompleteStringCollection
        Dim RetVal As AutoCompleteStringCollection = Nothing
        Dim sQ As String
        sQ = "Select Distinct Description from Tools"
        Dim str As String = ""
        RetVal = New AutoCompleteStringCollection
        Try
            oDS = DA.ExecuteQuery(sQ)
            For Each DR As DataRow In oDS.Tables(0).Rows
                str = DR("Description").ToString
                ' One leading double quote and any trailing whitespace are removed, so "Torque
                ' wrench followed by spaces becomes Torque wrench. DISTINCT runs before this
                ' cleanup, so texts that differ only in those characters can appear twice.
                If str.StartsWith("""") Then
                    str = str.Substring(1)
                End If
                str = str.TrimEnd()
                RetVal.Add(str)
            Next
            Return RetVal
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, NapexCommon.Utilities.getFullErrorMessage(ex))

        End Try
    End Function
    ''' <summary>
    ''' Returns CheckedIN tools for one work group and zone whose LastActivityDateTime is strictly
    ''' after BeginDate, whereas GetAllTools uses on or after. WG and Zone have their quotes doubled
    ''' inline, and BeginDate goes through EscapeSql.
    ''' </summary>
    Public Function GetActivityInZone(ByVal WG As String, ByVal Zone As String, ByVal BeginDate As String) As List(Of ToolRecord)
        Dim TRL As New List(Of ToolRecord)
        Dim sQ As String = ""

        Try
            If WG.Contains("'") Then WG = WG.Replace("'", "''")
            If Zone.Contains("'") Then Zone = Zone.Replace("'", "''")
            sQ = "Select * from Tools Where CurrentWorkGroup = '" & WG & "' AND CurrentZone = '" & Zone & "' AND Status = 'CheckedIN' AND LastActivityDateTime > '" & EscapeSql(BeginDate) & "'"
            oDS = DA.ExecuteQuery(sQ)
            For Each DR As DataRow In oDS.Tables(0).Rows
                TRL.Add(New ToolRecord(DR))
            Next
            Return TRL
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Adds an employee unless the ID already exists. It returns True for an existing ID or a
    ''' one-row insert, and any error is logged and turned into False.
    ''' </summary>
    Public Function InsertEmployee(EmployeeRec As EmployeeRecord) As Boolean
        Dim sQ As String
        Try
            sQ = "Select employeeID from Employees Where EmployeeID = '" & EscapeSql(EmployeeRec.EmployeeId) & "'"
            ' The existence check compares the scalar result with the ID itself, so a match
            ' returns True without inserting a second row.
            If DA.ExecuteScalar(sQ) = EmployeeRec.EmployeeId Then Return True
            ' EmployeeId and TagID are cut to 250 characters and the names to 50; a Nothing in any
            ' of them becomes NULL.
            sQ = String.Format("INSERT INTO Employees ( EmployeeId, LastName, FirstName, TagID ) VALUES ( {0}, {1}, {2}, {3} )", StringToInsertValue(EmployeeRec.EmployeeId, 250, False), StringToInsertValue(EmployeeRec.LastName, 50, False), StringToInsertValue(EmployeeRec.FirstName, 50, False), StringToInsertValue(EmployeeRec.TagID, 250, False))
            Return (DA.ExecuteNonQuery(sQ) = 1)
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Return False
        End Try
    End Function
    Public Function GetNextSequenceNumber() As Integer

    End Function

    '==============================================================================================================
    'Activity Log Functions
    Public Function InsertActivityRecord(ByVal TR As ToolRecord, ByVal ActionInOrOut As String) As Boolean
        ' Writes one ActivityLog row describing the tool's current state and last user. Errors are
        ' logged, and the function ends without a Return, so it yields False.
        Dim sQ As String = ""
        Dim AC As Char
        Dim Inspected As String
        Dim Lanyard As String

        Try
            ' The direction text is compared upper-cased: in, In and IN all give I, out gives O,
            ' and anything else gives U.
            If ActionInOrOut.ToUpper = "IN" Then
                AC = "I"
            ElseIf ActionInOrOut.ToUpper = "OUT" Then
                AC = "O"
            Else
                AC = "U"
            End If
            If TR.Inspected = True Then Inspected = "1" Else Inspected = "0"
            If TR.Lanyard = True Then Lanyard = "1" Else Lanyard = "0"
            ' StationID comes from the CartID setting, and TimeStamp is Now in its default string
            ' form. TR.LastUser's fields are read, so a Nothing LastUser throws into the Catch
            ' below.
            sQ = "Insert Into ActivityLog (ActionCode, StationID, Zone,  EmployeeID, FirstName, LastName, WorkGroup, TimeStamp, ToolID, TagID, Remarks, Disposition, Inspected, Lanyard, Quantity, DateIN, DateOut) Values ('" & AC & "', " & StringToInsertValue(My.Settings.CartID, 20, False) & ", " & StringToInsertValue(TR.CurrentZone, 20, False) & ", " & StringToInsertValue(TR.LastUser.EmployeeId, 50, True) & ", " & StringToInsertValue(TR.LastUser.FirstName, 50, True) & ", " & StringToInsertValue(TR.LastUser.LastName, 50, True) & ", " & StringToInsertValue(TR.CurrentWorkGroup, 20, True) & ", '" & Now & "', " & StringToInsertValue(TR.ToolId, 50, True) & ", " & StringToInsertValue(TR.TagID, 128, True) & ", " & StringToInsertValue(TR.Remarks, 250, True) & ", " & TR.ToolStatus & ", " & Inspected & ", " & Lanyard & ", " & TR.Quantity & ", " & DateToInsertValue(TR.LastSeenDateTime) & ", " & DateToInsertValue(TR.LastSeenDateTime) & ")"
            Return DA.ExecuteNonQuery(sQ) = 1
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error inserting FENROZA Activity REcord:  {0}", NapexCommon.Utilities.getFullErrorMessage(ex))
        End Try
    End Function
    ''' <summary>
    ''' Sets only Quantity for the tool's rows. True when at least one row changes, so duplicate
    ''' ToolIDs all change and still count as success.
    ''' </summary>
    Public Function UpdateRecordQuantity(ByVal TR As ToolRecord) As Boolean
        Dim sQ As String = ""
        Try
            sQ = "Update Tools Set Quantity = " & TR.Quantity & " Where Toolid = '" & EscapeSql(TR.ToolId) & "'"
            If DA.ExecuteNonQuery(sQ) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Only the first row for the tool is checked, case-insensitively, and its zone is handed back
    ''' in CurrentZone. An unknown ToolID returns False.
    ''' </summary>
    Public Function IsToolCheckedInToZone(ByVal ToolID As String, ByRef CurrentZone As String) As Boolean
        Dim sQ As String = ""
        Try
            sQ = "Select * from Tools Where ToolID = '" & EscapeSql(ToolID) & "'"
            oDS = DA.ExecuteQuery(sQ)
            ' When no row matches, the loop body never runs and the function ends without a
            ' Return, leaving CurrentZone as the caller passed it.
            For Each DR As DataRow In oDS.Tables(0).Rows
                CurrentZone = DR("CurrentZone").ToString
                If DR("Status").ToString.ToUpper = "CHECKEDIN" Then
                    Return True
                Else
                    Return False
                End If
            Next
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Inserts one CatID row from the tool record. Failures are rethrown wrapped without logging,
    ''' and True means a nonzero count.
    ''' </summary>
    Public Function LoadCatIDTable(ByVal ToolRec As ToolRecord) As Boolean
        ' Dimension 15 gives 16 slots, index 0 to 15, one per placeholder {0} to {15} below.
        Dim sValList(15) As String
        Dim sQ As String
        Try
            sValList(0) = StringToInsertValue(ToolRec.Description, 50, True)
            sValList(1) = StringToInsertValue(ToolRec.UTCNumber, 50, False)
            sValList(2) = StringToInsertValue(ToolRec.CatID, 50, True)
            sValList(3) = StringToInsertValue(ToolRec.MFRName, 50, True)
            sValList(4) = StringToInsertValue(ToolRec.MFRPart, 50, True)
            ' Dates become short date strings in the current culture before being quoted as text.
            sValList(5) = StringToInsertValue(ToolRec.LastCalDate.ToShortDateString, 50, True)
            sValList(6) = StringToInsertValue(ToolRec.CalDueDate.ToShortDateString, 50, True)
            sValList(7) = StringToInsertValue(ToolRec.InServiceDate.ToShortDateString, 50, True)
            sValList(8) = StringToInsertValue(ToolRec.OutServiceDate.ToShortDateString, 50, True)
            sValList(9) = StringToInsertValue(ToolRec.MaxComRating, 50, True)
            sValList(10) = StringToInsertValue(ToolRec.MaxComCategory, 50, True)
            sValList(11) = StringToInsertValue(ToolRec.SAMMId, 50, True)
            sValList(12) = StringToInsertValue(ToolRec.SAMMStatus, 50, True)
            sValList(13) = StringToInsertValue(ToolRec.ShelfLife, 50, True)
            sValList(14) = StringToInsertValue(Now.ToString, 50, True)
            sValList(15) = StringToInsertValue(ToolRec.SerialNumber, 50, True)
            ' The String array is passed as String.Format's argument array, so each slot fills the
            ' placeholder with its index; every slot is already a quoted literal or NULL.
            sQ = String.Format("INSERT INTO CatID (Description, UTCNumber, CatID, MFRName, MFRPart, LastCalDate, CalDueDate,  InServiceDate, OutServiceDate, MaxComRating, MaxComCategory, SAMM_ID, SAMM_Status, ShelfLife, RecordLastUpdated, SerialNumber ) VALUES ( {0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15})", sValList)
            Return DA.ExecuteNonQuery(sQ) <> 0
        Catch ex As Exception
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try

    End Function
    Public Function CatIDLastUpdated() As DateTime
        Return New DateTime

    End Function
    ''' <summary>
    ''' Returns ActivityLog rows whose Remarks start with Policy Violation on or after the BeginDate
    ''' setting, oldest first. The setting is written here in its full default string form, not the
    ''' short date used elsewhere.
    ''' </summary>
    Public Function GetFENROZAExceptions() As List(Of ActivityRecord)
        Dim ARL As New List(Of ActivityRecord)
        Dim sQ As String = ""
        Try
            sQ = "Select * from activityLog Where Remarks like 'Policy Violation%' AND TimeStamp >= '" & My.Settings.BeginDate & "' Order By TimeStamp"
            oDS = DA.ExecuteQuery(sQ)
            For Each DR As DataRow In oDS.Tables(0).Rows
                ARL.Add(New ActivityRecord(DR))
            Next
            Return ARL
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
  
    ''' <summary>
    ''' Returns every tool with LastActivityDateTime on or after BeginDate, ordered by zone and then
    ''' work group. BeginDate is compared as the text the caller supplies.
    ''' </summary>
    Public Function GetAllTools(ByVal BeginDate As String) As List(Of ToolRecord)
        Dim TRL As New List(Of ToolRecord)
        Dim sQ As String = ""

        Try
            sQ = "Select * from Tools Where LastActivityDateTime >= '" & EscapeSql(BeginDate) & "' Order By CurrentZone, CurrentWorkGroup"
            oDS = DA.ExecuteQuery(sQ)
            For Each DR As DataRow In oDS.Tables(0).Rows
                TRL.Add(New ToolRecord(DR))
            Next
            Return TRL
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns the tools CheckedIn in the zone whose CurrentEmployeeID matches, one ToolRecord per
    ''' row.
    ''' </summary>
    Public Function GetAllItemsByEmployee(ByVal EmployeeID As String, ByVal Zone As String) As List(Of ToolRecord)
        Dim TRL As List(Of ToolRecord) = Nothing
        Dim sQ As String = ""

        Try
            sQ = "Select * from Tools Where Status = 'CheckedIn' AND CurrentZone = '" & EscapeSql(Zone) & "' AND CurrentEmployeeID = '" & EscapeSql(EmployeeID) & "'"
            oDS = DA.ExecuteQuery(sQ)
            If Not oDS Is Nothing Then TRL = New List(Of ToolRecord)
            For Each dr As DataRow In oDS.Tables(0).Rows
                TRL.Add(New ToolRecord(dr))
            Next
            Return TRL
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns all CheckedIn tools with no zone filter, as a list that is empty when nothing
    ''' matches.
    ''' </summary>
    Public Function GetAllCheckedInItems(ByVal BeginDate As String) As List(Of ToolRecord)
        Dim TRL As List(Of ToolRecord) = Nothing
        Dim sQ As String = ""

        Try
            ' Tools active since BeginDate, as GetAllTools counts them.
            sQ = "Select * from Tools Where Status = 'CheckedIn' AND LastActivityDateTime >= @p0"
            ' CDate parses BeginDate with the current culture; text it cannot parse throws
            ' InvalidCastException, which is logged and rethrown wrapped.
            oDS = DA.ExecuteQuery(sQ, CDate(BeginDate))
            If Not oDS Is Nothing Then TRL = New List(Of ToolRecord)
            For Each dr As DataRow In oDS.Tables(0).Rows
                TRL.Add(New ToolRecord(dr))
            Next
            Return TRL
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' The overload is picked by argument count: this two-argument form checks TagID, and the
    ''' one-argument form checks ToolID. True when at least one row matches.
    ''' </summary>
    Public Function ToolExists(ByVal TagID As String, ByVal SendBlankStringForUniqueSig As String) As Boolean
        Try
            oDS = DA.ExecuteQuery("Select * from Tools Where TagID = '" & EscapeSql(TagID) & "'")
            If oDS.Tables(0).Rows.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.doestoolexist: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' True when any Tools row has this ToolID; SaveTool relies on this to choose between
    ''' UpdateTool and InsertTool.
    ''' </summary>
    Public Function ToolExists(ByVal ToolID As String) As Boolean
        Try
            oDS = DA.ExecuteQuery("Select * from Tools where toolid = '" & EscapeSql(ToolID) & "'")
            If oDS.Tables(0).Rows.Count > 0 Then Return True
            Return False
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.doestoolexist: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Updates when the ToolID exists and inserts otherwise. A False from either is turned into an
    ''' exception, caught below and rethrown wrapped, so callers see either True or an exception.
    ''' </summary>
    Public Function SaveTool(ByVal TR As ToolRecord) As Boolean
        Try
            If ToolExists(TR.ToolId) Then
                If UpdateTool(TR) Then
                    Return True
                Else
                    Throw New Exception("Error Updating Tool - Error Unknown")
                End If
            Else
                If InsertTool(TR) Then
                    Return True
                Else
                    Throw New Exception("Error Creating New Tool in Database - Error Unknown")
                End If
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.doestoolexist: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Rewrites every listed column of the tool's row from TRec and stamps LastActivityDateTime
    ''' with Now. True only when exactly one row changes.
    ''' </summary>
    Public Function UpdateTool(ByVal TRec As ToolRecord) As Boolean
        Dim ti As Integer
        Dim tl As Integer
        Dim sQ As String = ""
        ti = 0
        tl = 0
        If TRec.Inspected Then ti = 1
        If TRec.Lanyard Then tl = 1


        Try
            sQ = "Update Tools Set "
            sQ = sQ & "TagID = '" & EscapeSql(TRec.TagID) & "', "
            sQ = sQ & "Description = " & StringToInsertValue(TRec.Description, 50, True) & ", "
            sQ = sQ & "SerialNumber = " & StringToInsertValue(TRec.SerialNumber, 50, True) & ", "
            sQ = sQ & "Status = '" & TRec.ToolStatus.ToString & "', "
            sQ = sQ & "CurrentZone= " & StringToInsertValue(TRec.CurrentZone, 50, True) & ", "
            sQ = sQ & "CurrentWorkGroup = " & StringToInsertValue(TRec.CurrentWorkGroup, 50, True) & ", "
            ' LastUser is read directly, so TRec.LastUser must not be Nothing. There is no UnKnown
            ' fallback here as in InsertTool, and a Nothing throws into the Catch below.
            sQ = sQ & "CurrentEmployeeID = '" & EscapeSql(TRec.LastUser.EmployeeId) & "', "
            sQ = sQ & "CurrentEmployeeName = " & StringToInsertValue(TRec.LastUser.ToString, 50, True) & ", "
            sQ = sQ & "LastActivityDateTime = '" & Now.ToString & "', "
            sQ = sQ & "Inspected = " & ti & ", "
            sQ = sQ & "Lanyard = " & tl & ", "
            sQ = sQ & "Quantity = " & TRec.Quantity.ToString

            sQ = sQ & " Where ToolID = '" & EscapeSql(TRec.ToolId) & "'"
            Return DA.ExecuteNonQuery(sQ) = 1
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.doestoolexist: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Inserts a new Tools row from TR and stamps LastActivityDateTime with Now. True only for a
    ''' count of 1; failures are logged and rethrown wrapped.
    ''' </summary>
    Public Function InsertTool(ByRef TR As ToolRecord) As Boolean
        Dim sQ As String = ""
        Dim TInspected As Integer = 0
        Dim TLanyard As Integer = 0
        Try
            If TR.Inspected Then TInspected = 1
            If TR.Lanyard Then TLanyard = 1
            sQ = "Insert Into Tools (ToolID, TagID, Description, SerialNumber, Status, CurrentZone, CurrentWorkGroup, CurrentEmployeeName, Quantity, Inspected, Lanyard, CurrentEmployeeID, LastActivityDateTime) Values ("
            sQ = sQ & StringToInsertValue(TR.ToolId, 50, False) & ", "
            sQ = sQ & StringToInsertValue(TR.TagID, 50, True) & ", "
            sQ = sQ & StringToInsertValue(TR.Description, 50, True) & ", "
            sQ = sQ & StringToInsertValue(TR.SerialNumber, 50, True) & ", "
            sQ = sQ & StringToInsertValue(TR.ToolStatus.ToString, 50, False) & ", "
            sQ = sQ & StringToInsertValue(TR.CurrentZone, 50, True) & ", "
            sQ = sQ & StringToInsertValue(TR.CurrentWorkGroup, 50, True) & ", "
            ' A missing LastUser writes UnKnown into both CurrentEmployeeName and
            ' CurrentEmployeeID.
            If Not TR.LastUser Is Nothing Then
                sQ = sQ & StringToInsertValue(TR.LastUser.ToString, 50, True) & ", "
            Else
                sQ = sQ & StringToInsertValue("UnKnown", 50, True) & ", "
            End If
            sQ = sQ & IntegerToInsertValue(TR.Quantity) & ", "
            sQ = sQ & TInspected & ", "
            sQ = sQ & TLanyard & ", "
            If Not TR.LastUser Is Nothing Then
                sQ = sQ & StringToInsertValue(TR.LastUser.EmployeeId, 50, True) & ", "
            Else
                sQ = sQ & StringToInsertValue("UnKnown", 50, True) & ", "
            End If

            sQ = sQ & "'" & Now & "')"
            Return (DA.ExecuteNonQuery(sQ) = 1)
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.doestoolexist: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns the zone's ActivityLog rows with DateIn on or after the BeginDate setting's short
    ''' date, newest EntryID first.
    ''' </summary>
    Public Function GetHistory(ByVal CurrentZone As String) As List(Of ActivityRecord)
        Dim ARL As New List(Of ActivityRecord)
        Dim sQ As String = ""
        Try
            sQ = "Select * from ActivityLog Where zone = '" & EscapeSql(CurrentZone) & "' AND DateIn >= '" & My.Settings.BeginDate.ToShortDateString & "' Order by EntryID Desc"
            oDS = DA.ExecuteQuery(sQ)
            For Each dr As DataRow In oDS.Tables(0).Rows
                ARL.Add(New ActivityRecord(dr))
            Next
            Return ARL
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.gethistory: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    ''' <summary>
    ''' Deletes the Tools rows carrying this TagID. True only when the count is exactly 1; errors
    ''' are rethrown wrapped without logging.
    ''' </summary>
    Public Function DecommissionTag(ByVal TID As String) As Boolean
        Dim sQ As String = ""
        Try
            sQ = "Delete from Tools Where TagID = '" & EscapeSql(TID) & "'"
            Return DA.ExecuteNonQuery(sQ) = 1
        Catch ex As Exception
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    Public Function BackUpDatabase(ByVal BackUpDir As String) As Boolean
        Dim sQ As String = ""
        Try
            ' The database name from settings is placed in the statement as it stands, while the
            ' target path has its quotes doubled.
            sQ = "BackUp Database " & My.Settings.DBName & " To disk = '" & EscapeSql(BackUpDir) & "'"
            ' A statement that changes no rows, as BACKUP, reports -1; a failed backup throws.
            Return DA.ExecuteNonQuery(sQ) = -1
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Exc, "Globals: Exception in DBManager.gethistory: {0}", ex.Message)
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function
    Public Function DeleteEverythingForTools() As Boolean
        'deletes:
        'Tools
        'TagAssoc
        'TagAssocHistory
        'PhotoInfo
        'FENROZA_Activity
        'ToolStatus
        Dim sQ As String = ""
        ' Tables are emptied one statement at a time in the listed order, and their counts are not
        ' checked. The first failure stops the rest and returns False, and earlier deletes are not
        ' reverted here.
        Try
            sQ = "Delete from Tools"
            DA.ExecuteNonQuery(sQ)
            sQ = "Delete from TagAssoc"
            DA.ExecuteNonQuery(sQ)
            sQ = "Delete from TagAssocHistory"
            DA.ExecuteNonQuery(sQ)
            sQ = "Delete from PhotoInfo"
            DA.ExecuteNonQuery(sQ)
            sQ = "Delete from FENROZA_Activity"
            DA.ExecuteNonQuery(sQ)
            sQ = "Delete from ToolStatus"
            DA.ExecuteNonQuery(sQ)
            Return True
        Catch ex As Exception
            Application.DoEvents()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates quantity, remarks, inspection, lanyard and disposition of one FENROZA_Activity row
    ''' chosen by EntryID. True when at least one row changes.
    ''' </summary>
    Public Function UpdateFENROZARecord(ByVal FENROZA_AR As ActivityRecord) As Boolean
        Dim ti As Integer
        Dim tl As Integer
        Dim sQ As String = ""
        ti = 0
        tl = 0
        Try
            ' An EntryID of 0 is only logged; the update still runs with that ID.
            If FENROZA_AR.EntryID = 0 Then
                AppLogger.LogMsg(LogLevel.Err, "FENROZA Record has no entry ID")
            End If
            If FENROZA_AR.Inspected Then ti = 1 Else ti = 0
            If FENROZA_AR.Lanyard Then tl = 1 Else tl = 0

            ' Remarks are cut to 100 characters, booleans become 1 and 0, and Quantity and
            ' Disposition are written as their ToString text.
            sQ = "Update FENROZA_Activity Set Quantity = " & FENROZA_AR.Quantity.ToString & ", " & _
            "Remarks = " & StringToInsertValue(FENROZA_AR.Remarks, 100, True) & ", " & _
            "Inspected = " & ti.ToString & ", " & _
            "Lanyard = " & tl.ToString & ", " & _
            "Disposition = " & FENROZA_AR.Disposition.ToString & " Where EntryID = '" & FENROZA_AR.EntryID & "'"
            If DA.ExecuteNonQuery(sQ) > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Err, "Error in " & New System.Diagnostics.StackFrame().GetMethod().Name & "().", NapexCommon.Utilities.getFullErrorMessage(ex))
            Throw New Exception("Error in " + New System.Diagnostics.StackFrame().GetMethod().Name + "().", ex)
        End Try
    End Function

End Class
