Imports System.Text
Module common_connection

    ''' <summary>
    ''' initializeConnectionObject fills these fields from localdata.ini and the builders below read
    ''' them, so it must run first; until then they are Nothing and sql_type.ToLower throws.
    ''' </summary>
    Dim iniPath As String
    Dim sql_username As String
    Dim sql_password As String
    Dim sql_datasource_name As String
    Dim sql_type As String
    Dim installation_type As String
    Dim connection_string As String
    Dim Client_datasource_name As String

    ''' <summary>
    ''' Copies the value into the supplied StringBuilder, or lpDefault when the key or file is
    ''' missing.
    ''' </summary>
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Unicode Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringW" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Public Property pSqlpassword() As String
        Get
            Return _pSqlpassword
        End Get
        Set(ByVal value As String)
            _pSqlpassword = value
        End Set
    End Property

    Private _pSqlpassword As String

    ''' <summary>
    ''' Builds and opens a connection into con, which is late bound so either provider's type fits;
    ''' offline selects the client data source instead of the main one. Returns True only after Open
    ''' succeeds; any failure is logged with stoprun True, which ends the program, so False is not
    ''' returned in practice.
    ''' </summary>
    Public Function getConnection(ByVal dbName As String, ByRef con As Object, Optional ByVal offline As Boolean = False, Optional ByVal ApplicationName As String = "") As Boolean

        Dim data_sourcename As String
        Try
            If offline Then
                data_sourcename = Client_datasource_name
            Else
                data_sourcename = sql_datasource_name
            End If

            con = Nothing
            If sql_type.ToLower = "localdb" Then
                con = New OleDb.OleDbConnection
                ' The localdb branch uses integrated security, so the stored user name, password
                ' and data source are not used.
                con.connectionString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Initial Catalog=" & dbName & ";Integrated Security=SSPI"
            Else
                con = New SqlClient.SqlConnection
                If ApplicationName = "" Then
                    con.connectionstring = "User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & dbName & ";data source=" & data_sourcename & ""
                Else
                    con.connectionstring = "User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & dbName & ";data source=" & data_sourcename & ";Application Name=" & ApplicationName & ""
                End If
            End If
            If Not con Is Nothing Then
                con.open()
            End If

            Return True
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "common_connection", "getConnection", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Env "VB.NET" (trimmed, any case) gives SqlClient syntax, and "VB" gives OLE DB syntax. Any
    ''' other value returns an explanatory message instead of a connection string, so callers must
    ''' check. Only the VB branch looks at sql_type, and neither branch uses the client data source.
    ''' An exception shows a message box and returns an empty string.
    ''' </summary>
    Public Function getConnectionString(ByVal DB_name As String, Optional ByVal env As String = "VB", Optional ByVal ApplicationName As String = "") As String
        Dim connectionString As String
        Try
            If Trim(UCase(env)) = "VB.NET" Then
                If String.IsNullOrEmpty(ApplicationName) Then


                    connectionString = "User ID=" & sql_username & "; Password=" & sql_password & ";Initial Catalog=" & DB_name & ";Data Source=" & sql_datasource_name & ""

                Else
                    connectionString = "User ID=" & sql_username & "; Password=" & sql_password & ";Initial Catalog=" & DB_name & ";Data Source=" & sql_datasource_name & ";Application Name=" & ApplicationName & ""
                End If


            ElseIf Trim(UCase(env)) = "VB" Then
                If sql_type.ToLower = "localdb" Then
                    connectionString = "Provider=SQLNCLI11;Data Source=(localdb)\mygft;Integrated Security=SSPI;Initial Catalog=" & DB_name & ""

                Else
                    connectionString = "Provider=sqloledb.1;Persist Security Info=true; User id=" & sql_username & ";password=" & sql_password & ";Initial Catalog=" & DB_name & ";data source=" & sql_datasource_name & ""
                End If

            Else
                connectionString = "environment variable is not valid"
            End If

            Return connectionString
        Catch ex As Exception
            MsgBox(ex.Message)
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' An empty pname uses the application folder, and recognised product names read a folder from
    ''' HKCU registry values. An unrecognised name or missing registry key leaves iniPath as it was.
    ''' On a first call that means no file is found, so a message is shown and False is returned.
    ''' </summary>
    Public Function initializeConnectionObject(Optional ByVal pname As String = "") As Boolean

        Dim strReg As String
        ' With either flag set, the registry subkey name is the executing assembly's CompanyName;
        ' otherwise a fixed name is used. The NT and DE branches always use the fixed name.
        If objAP.isMarketingPartner Or objAP.IsDealerShipProgram Then
            strReg = Trim(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName)
        Else
            strReg = "Evvevo"
        End If
        If pname = "" Then
            iniPath = My.Application.Info.DirectoryPath & "\localdata.ini"
        Else
            If Trim(UCase(pname)) = "RPOS7" Then
                Dim objReg As Microsoft.Win32.RegistryKey
                objReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & strReg, True)
                If Not objReg Is Nothing Then
                    ' A missing registry value concatenates as empty, giving a path of just
                    ' \localdata.ini.
                    iniPath = objReg.GetValue("RPOS7PATH") & "\localdata.ini"
                    objReg.Close()
                End If

            ElseIf Trim(UCase(pname)) = "RPOS6" Or Trim(UCase(pname)) = "RPOS6.5" Then
                Dim objReg As Microsoft.Win32.RegistryKey
                objReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\" & strReg, True)
                If Not objReg Is Nothing Then
                    iniPath = objReg.GetValue("RPOSPATH") & "\localdata.ini"
                    objReg.Close()
                End If
            ElseIf Trim(UCase(pname)) = "NT" Then
                Dim objReg As Microsoft.Win32.RegistryKey
                objReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
                If Not objReg Is Nothing Then
                    iniPath = objReg.GetValue("NTPATH") & "\localdata.ini"
                    objReg.Close()
                End If
            ElseIf Trim(UCase(pname)) = "DE" Or Trim(UCase(pname)) = "DE6" Then
                Dim objReg As Microsoft.Win32.RegistryKey
                objReg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
                If Not objReg Is Nothing Then
                    iniPath = objReg.GetValue("DEPATH") & "\localdata.ini"
                    objReg.Close()
                End If
            End If

        End If


        If IO.File.Exists(iniPath) Then
            ' With dsenabled equal to 1, credentials come from the ds_ keys through
            ' getBlowFishValue; any other value reads the plain keys with fndecript's default key.
            If readIniValue(iniPath, "LOCAL", "dsenabled") = "1" Then
                Dim s As String = getBlowFishValue("D", "testttt")
                sql_username = getBlowFishValue("D", readIniValue(iniPath, "LOCAL", "ds_username"))
                sql_password = getBlowFishValue("D", readIniValue(iniPath, "LOCAL", "ds_password"))
            Else
                sql_username = fndecript(readIniValue(iniPath, "LOCAL", "username"))
                ' readIniValue redirects the password key to pwassword, so that is the entry
                ' actually read.
                sql_password = fndecript(readIniValue(iniPath, "LOCAL", "password"))
            End If
            pSqlpassword = sql_password
            ' The remaining settings are always decoded with fndecript, whichever credential
            ' branch ran.
            sql_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "datasourcename"))
            sql_type = fndecript(readIniValue(iniPath, "LOCAL", "sqltype"))
            installation_type = fndecript(readIniValue(iniPath, "LOCAL", "instype"))
            Client_datasource_name = fndecript(readIniValue(iniPath, "LOCAL", "clientdatasourcename"))
            Return True

        Else
            MsgBox("Product license information not available!")
            Return False
        End If
    End Function


    ''' <summary>
    ''' Reads from the iniPath chosen by the last initializeConnectionObject call; if the read
    ''' throws, it shows the error and returns Nothing.
    ''' </summary>
    Public Function getLocalData(ByVal key As String, Optional ByVal section As String = "LOCAL") As Object
        Try
            Return readIniValue(iniPath, section, key)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return Nothing
        End Try
    End Function

    Public Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String

        ' Values are limited to the 255-character buffer. Padding and any leading or trailing
        ' spaces are trimmed, and a missing key yields an empty string.
        Dim strTempValue As New StringBuilder(255)
        Dim intTempSize As Integer
        strTempValue.Append(Space(255))
        intTempSize = strTempValue.Capacity
        ' A key of password in any case is read from pwassword instead; the write functions do no
        ' such mapping.
        If (key.ToUpper() = "PASSWORD") Then
            key = "pwassword"
        End If
        GetPrivateProfileString(section, key, "", strTempValue, intTempSize, iniPath)
        Return Trim(Left(strTempValue.ToString, intTempSize))
    End Function

    Public Function writeIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String, ByVal value As String) As String
        WritePrivateProfileString(section, key, value, iniPath)
    End Function

    ''' <summary>
    ''' Writes to the current iniPath; returns True when the API reports a nonzero result.
    ''' </summary>
    Public Function setLocalData(ByVal key As String, ByVal value As String, Optional ByVal section As String = "LOCAL") As Boolean
        Return WritePrivateProfileString(section, key, value, iniPath) <> 0
    End Function

    ''' <summary>
    ''' Replaces only the main data source for later connections, until initializeConnectionObject
    ''' runs again; the offline client data source is unchanged.
    ''' </summary>
    Sub OverrideDatasourceName(ByVal insname As String)
        sql_datasource_name = insname
    End Sub
    ''' <summary>
    ''' Creates the licence COM object by ProgID on each call; "E" encrypts and "D" decrypts through
    ''' it. Any other encType leaves the result Nothing. A failure, such as the object not being
    ''' registered, is logged without stopping and also returns Nothing.
    ''' </summary>
    Public Function getBlowFishValue(ByVal encType As String, ByVal encStr As String) As String
        Try
            Dim oLicencerob As Object
            oLicencerob = Nothing
            oLicencerob = CreateObject("Ray_SubscribSOLBENIA.clsLicence")
            If encType = "E" Then
                getBlowFishValue = oLicencerob.EncryptStrToBlowFish(encStr)
            ElseIf encType = "D" Then
                getBlowFishValue = oLicencerob.DecryptBlowFishToString(encStr)

            End If
            oLicencerob = Nothing

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmSetupWizard", "getBlowFishValue")
        End Try

    End Function
End Module
