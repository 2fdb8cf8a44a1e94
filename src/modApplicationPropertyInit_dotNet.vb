' Creates and keeps a late-bound application-properties object whose ProgID is built from the
' product name and the assembly's company name. When that object reports a dealership program,
' dealer contact fields are read from an auth.cfg file and pushed into it. INI values are read
' through the Win32 GetPrivateProfileString call. Option Strict Off is needed because every member
' of objAP is resolved at run time.
Option Strict Off
imports System.text
imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.Win32


Module modApplicationPropertyInit_dotNet
    ''' <summary>
    ''' Untyped, so all calls on it are late-bound. It is Nothing until InitApplicationPrep runs and
    ''' again after DestroyApplicationPrep.
    ''' </summary>
    Public objAP
    ''' <summary>
    ''' Drops the last five characters of the base directory, so "C:\Prod\Bin\" becomes "C:\Prod".
    ''' Files are then read from the parent of a three-letter folder. A base directory shorter than
    ''' five characters throws when the module is first used.
    ''' </summary>
    Private prodpath As String = AppDomain.CurrentDomain.BaseDirectory.Substring(0, (AppDomain.CurrentDomain.BaseDirectory.Length - 5))
    ''' <summary>
    ''' Kept at module level, so the key opened in OverRideDealerinfo stays referenced after the
    ''' call.
    ''' </summary>
    Dim regKey As RegistryKey   '' to get the product installation path information

    Public Sub InitApplicationPrep(ByVal propProdName)
        Dim strApplicationName As String = Trim(FileVersionInfo.GetVersionInfo((System.Reflection.Assembly.GetExecutingAssembly().Location)).CompanyName)
        Dim strForms As String = ""
        Dim strProduct As String = ""

        ' Several aliases map to the same form set and product. An unmatched name leaves both
        ' strings empty, so the ProgID lacks a form-set part and no dealer path is chosen.
        Select Case propProdName.ToString().ToUpper()
            Case "RPOS7"
                strForms = "Retail"
                strProduct = "RPOS7"
            Case "RPOS6", "RPOS6.5", "RPOS"
                strForms = "FNB"
                strProduct = "RPOS6"
            Case "DE", "DE6"
                strForms = "Dist"
                strProduct = "DE"
            Case "NT"
                strForms = "NT"
                strProduct = "NT"
        End Select

        ' For "RPOS7" the ProgID is "AppProp", then "Retail", then the company name, then
        ' ".clsInit".
        objAP = CreateObject("AppProp" & strForms & strApplicationName & ".clsInit")

        objAP.Class_Initialize()

        If objAP.IsDealerShipProgram = True Then
            OverRideDealerinfo(strProduct)
        End If

    End Sub

    Public Sub DestroyApplicationPrep()
        objAP = Nothing
    End Sub

    Public Function GetPrdName_AppProperty() As String
        ' Reads ProductName from the LOCAL section of localdata.ini under prodpath.
        Return readIniValue(prodpath & "\localdata.ini", "LOCAL", "ProductName")
    End Function

    Private Declare Auto Function GetPrivateProfileString _
            Lib "kernel32" Alias "GetPrivateProfileString" _
            (ByVal lpAppName As String, _
             ByVal lpKeyName As String, _
             ByVal lpDefault As String, _
             ByVal lpReturnedString As StringBuilder, _
             ByVal nSize As Integer, _
             ByVal lpFileName As String) _
    As Integer

    Private Function readIniValue(ByVal iniPath As String, ByVal section As String, ByVal key As String) As String
        'Declare variables.
        'Variable for outputted value.
        Dim sbTemp As StringBuilder
        'Variable for string length.
        Dim intTemp As Integer
        'Create instance of variable.
        sbTemp = New StringBuilder()
        'Create 255-character string for value.
        sbTemp.Append(Space(255))
        'Set size variable to capacity of string.
        intTemp = sbTemp.Capacity
        ' A request for "PASSWORD", in any letter case, reads the key "pwassword" instead.
        If key.ToUpper() = "PASSWORD" Then key = "pwassword"
        'Obtain value with Win32 function.
        Dim def As String = ""
        ' A missing key or file yields the empty default, so the caller gets "" rather than an
        ' error.
        GetPrivateProfileString(section, key, def, sbTemp, intTemp, iniPath)
        'Return value.
        Return Trim(Left(sbTemp.ToString, intTemp))
    End Function

    Public Sub OverRideDealerinfo(pname As String)
        Dim DealerNo, DealerName, DealerSupportEmail, ContactNumber, ProdLink As String
        Dim DealerShortName, DealerWebsite As String
        Dim authFile As String = ""

        Dim strApplicationName As String = Trim(FileVersionInfo.GetVersionInfo((System.Reflection.Assembly.GetExecutingAssembly().Location)).CompanyName)

        ' An empty name reads auth.cfg from prodpath. Known names take the folder from a
        ' per-product value under the current user's Software key, named after the company. If
        ' that key is missing, authFile stays empty and the File.Exists check below skips all
        ' dealer reads.
        If pname = "" Then
            authFile = prodpath + "\auth.cfg"
        ElseIf pname = "RPOS7" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & strApplicationName, True)
            If regKey IsNot Nothing Then authFile = regKey.GetValue("RPOS7PATH") & "\auth.cfg"
        ElseIf pname = "RPOS6" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & strApplicationName, True)
            If regKey IsNot Nothing Then authFile = regKey.GetValue("RPOSPATH") & "\auth.cfg"
        ElseIf pname = "NT" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & strApplicationName, True)
            If regKey IsNot Nothing Then authFile = regKey.GetValue("NTPATH") & "\auth.cfg"
        ElseIf pname = "DE" Then
            regKey = Registry.CurrentUser.OpenSubKey("Software\" & strApplicationName, True)
            If regKey IsNot Nothing Then authFile = regKey.GetValue("DEPATH") & "\auth.cfg"
        End If
        If regKey IsNot Nothing Then regKey.Close()

        If (File.Exists(authFile)) Then
            DealerNo = readIniValue(authFile, "DEALER", "DealerId")
            DealerName = readIniValue(authFile, "DEALER", "DealerName")
            ContactNumber = readIniValue(authFile, "DEALER", "ContactNumber")
            DealerSupportEmail = readIniValue(authFile, "DEALER", "ContactMailId")
            DealerWebsite = readIniValue(authFile, "DEALER", "Website")
            ProdLink = readIniValue(authFile, "DEALER", "HelpDocumentLink")
            DealerShortName = readIniValue(authFile, "DEALER", "ShortName")

            ' Passes the seven DEALER values in a fixed order, with any missing entry as "".
            objAP.OverRideDealerContactInfo(DealerNo, DealerName, ContactNumber, DealerSupportEmail, DealerWebsite, ProdLink, DealerShortName)
        End If
    End Sub

End Module
