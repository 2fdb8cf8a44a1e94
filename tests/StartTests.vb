' The start of the program: main's own sequence of settings, components and connection.
Public Class StartTests
    Friend Shared Sub StartAs(ByVal masterPk As Integer, Optional ByVal vertical As Integer = 1)
        ' The values SetVariables takes from the 11 arguments.
        DBName = "TESTDB" : MStPk = masterPk : VertID = vertical : EditionShortName = "PRO" : ProdName = "RPOS7"
        EmpID = 1 : COMPID = 1 : DIVIID = 1 : LOCAID = 1 : IsItServiceUser = 0 : IsGSTupdateTemplate = False
        InitApplicationPrep(ProdName)
        Assert.True(initializeConnectionObject(ProdName))
        ' run.sh test may start its own SQL Server stand-in on another port.
        If Environ("SQLSTUB_PORT") <> "" Then OverrideDatasourceName("127.0.0.1," & Environ("SQLSTUB_PORT"))
        Con = New classConnection(DBName)
    End Sub

    ' main's two start guards, the program started as the POS starts it: employees (109) open only
    ' without centralized security, another master only when it allows the bulk update (5 does not).
    ' A blocked start shows its message, titled with the program's name (a failed load's is titled
    ' with the company's), and ends at OK without opening the screen.
    <Fact>
    Public Sub MainOpensBulkUpdateOnlyPastItsStartGuards()
        StartAs(109)
        Con.ExecuteQry("update RSM_CONFIG set SECURITY_CONTROL = 1", True, Nothing, 30)
        Try
            For Each master In {"109", "5"}
                Dim p = StartProgram("TESTDB " & master & " 1 PRO RPOS7 1 1 1 1 0 0")
                Try
                    Dim box = WaitForWindow("TORREVAN")
                    Assert.NotNull(box)
                    Assert.Null(WaitForWindow("(Employee|Manufacturer) Master", 1))
                    Diagnostics.Process.Start("xdotool", "key --window " & box & " Return").WaitForExit()
                    Assert.True(p.WaitForExit(20000))
                Finally
                    If Not p.HasExited Then p.Kill()
                End Try
            Next
            Con.ExecuteQry("update RSM_CONFIG set SECURITY_CONTROL = 0", True, Nothing, 30)
            Dim screen = StartProgram("TESTDB 109 1 PRO RPOS7 1 1 1 1 0 0")
            Try
                Assert.NotNull(WaitForWindow("Employee Master"))
            Finally
                screen.Kill()
            End Try
        Finally
            Con.ExecuteQry("update RSM_CONFIG set SECURITY_CONTROL = 0", True, Nothing, 30)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsRoundTripThroughTheProgramsOwnEncoding()
        Assert.Equal("127.0.0.1,14330", fndecript(fnencrypt("127.0.0.1,14330", "")))
        Dim ini = IO.Path.Combine(IO.Path.GetTempPath(), "torrevan-test.ini")
        IO.File.Delete(ini)
        writeIniValue(ini, "LOCAL", "username", fnencrypt("sa", ""))
        Assert.Equal("sa", fndecript(readIniValue(ini, "local", "USERNAME")))
        Assert.Equal("", readIniValue(ini, "LOCAL", "missing"))
    End Sub
End Class
