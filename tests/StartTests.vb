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

    <Fact>
    Public Sub MainSequenceReadsTheSampleDatabase()
        Ui.Run(Sub()
                   StartAs(1)
                   Assert.Equal("Evvevo", objAP.pAPP_CompanyName)
                   Assert.Equal(1, CInt(Con.GetValueFromTbl("SELECT MST_ALLOW_BULKUPDATE FROM CUSTOM_MASTER WHERE MST_PK = 1", True, Nothing, 30)))
               End Sub)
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
