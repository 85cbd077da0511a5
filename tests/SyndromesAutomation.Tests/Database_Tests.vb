' Needs the local MariaDB that README.md and .ci/run set up.
Public Class Database_Tests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from the correct settings
    ''' and an empty a00.
    ''' </summary>
    Public Sub New()
        Main_Tests.Run(0, Main_Tests.DB_Settings)
        Main_Tests.Run(0, "delete", "DELETE FROM a00")
    End Sub

    <Fact>
    Public Sub Check_Passes_With_The_Right_Settings_And_Fails_With_A_Wrong_Password()
        Assert.Equal("Connection OK: True, p07: True", Main_Tests.Run(0, "check"))
        ' The wrong password stays stored; the next test's constructor writes the right settings
        ' back.
        Main_Tests.Run(0, "settings", "127.0.0.1", "3306", "syndromes", "wrong", "syndromes_peg", "syndromes_dem")
        Assert.StartsWith("Connection OK: False", Main_Tests.Run(1, "check"))
        ' Query commands print the same status line and exit 1 before any query runs.
        Assert.StartsWith("Connection OK: False", Main_Tests.Run(1, "value", "SELECT 1"))
    End Sub

    <Fact>
    Public Sub Update_Inserts_Rows_That_Value_Counts()
        Main_Tests.Run(0, "update", "INSERT INTO a00 (nr01) VALUES (1), (2), (3)")
        ' [PEG_DB].a00 and the bare a00 used for the insert reach the same table here.
        Assert.Equal("3", Main_Tests.Run(0, "value", "SELECT COUNT(*) FROM [PEG_DB].a00"))
        Assert.Equal("-1", Main_Tests.Run(0, "value", "SELECT nr01 FROM a00 WHERE nr01 = 99"))
        ' A query that finds no row and an aggregate that comes out NULL are both expected as -1.
        Assert.Equal("-1", Main_Tests.Run(0, "value", "SELECT MAX(nr01) FROM a00 WHERE nr01 = 99"))
    End Sub

    <Fact>
    Public Sub Table_Gives_The_Rows_Also_Joined_To_The_DEM_Database()
        Main_Tests.Run(0, "update", "INSERT INTO a00 (nr01) VALUES (1), (2)")
        Assert.Equal("1" & Environment.NewLine & "2", Main_Tests.Run(0, "table", "SELECT nr01 FROM a00 ORDER BY nr01"))
        ' Columns are tab-joined and rows newline-joined; only nr01 1 is expected to match a row
        ' in the DEM database's a0_ver.
        Assert.Equal("1" & vbTab & "1.0", Main_Tests.Run(0, "table", "SELECT a.nr01, v.cur_ver FROM a00 a JOIN [DEM_DB].a0_ver v ON v.nr01 = a.nr01"))
    End Sub

    <Fact>
    Public Sub Delete_Removes_Rows()
        Main_Tests.Run(0, "update", "INSERT INTO a00 (nr01) VALUES (1), (2), (3)")
        Main_Tests.Run(0, "delete", "DELETE FROM a00 WHERE nr01 > 1")
        Assert.Equal("1", Main_Tests.Run(0, "value", "SELECT COUNT(*) FROM a00"))
    End Sub

End Class
