Imports GarmeNex
Imports Xunit

''' <summary>
''' NapexCommon.DataAccess on the program's PostgreSQL (through stubs/SqlServerStandIn), driven
''' through DBControl as the program calls it.
''' </summary>
Public Class DataAccessTests
    Implements IClassFixture(Of ProgramDatabase)

    Private ReadOnly Db As DBControl

    Public Sub New(Database As ProgramDatabase)
        Database.Connect()
        Db = Globals.DBMgr
    End Sub

    <Fact>
    Public Sub Zone_InsertReadDelete_AndDuplicateFails()
        Dim Zone As String = "DA" & Guid.NewGuid.ToString("N").Substring(0, 12)
        Dim Zones As List(Of String) = Nothing

        Assert.True(Db.InsertZone(Zone))
        Assert.True(Db.GetZones(Zones))
        Assert.Contains(Zone, Zones)
        ' The database refuses the second row (primary key); InsertZone reports it as False.
        Assert.False(Db.InsertZone(Zone))
        Assert.True(Db.DeleteZone(Zone))
        Assert.False(Db.DeleteZone(Zone))
    End Sub

    <Fact>
    Public Sub Employee_ScalarFindsExistingRow()
        Dim Emp As New EmployeeRecord("DA" & Guid.NewGuid.ToString("N"), "Last", "First", "TAG-DA")
        Try
            Assert.True(Db.InsertEmployee(Emp))
            Assert.True(Db.GetEmployeeCount() >= 1)
            ' The scalar lookup finds the row, so no second insert (which the key would refuse).
            Assert.True(Db.InsertEmployee(Emp))
        Finally
            Assert.True(Db.DeleteEmployeeById(Emp.EmployeeId))
        End Try
    End Sub

End Class
