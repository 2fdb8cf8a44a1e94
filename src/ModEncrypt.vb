''' <summary>
''' Shares public fields and constants and provides a character-shift cipher keyed by an upper-cased
''' password. fnencrypt adds the code of a key character to each text character and fndecript
''' subtracts it. Both keep only the low eight bits and use the same key-position formula, so each
''' undoes the other's shift.
''' </summary>
Module ModEncrypt

#Region "Confirmation Arguments "
    Public Const MSGERR_ERROR As Integer = 1
    Public strname As String, cmdvalue, cmdpatch As Object, dbvalue, patchvalue As Integer
    Public hKey As Int64
    Public Clssublic As Object
#End Region

#Region "functions"

    Public Function fndecript(ByVal strtext As String, Optional ByVal strpwd As String = "lambent") As Object
        Dim strsubtext As String = ""

        Dim intpos As Integer, intasc As Integer
        strpwd = UCase(strpwd)
        If Len(strpwd) <> 0 Then
            For intpos = 1 To Len(strtext)
                intasc = Asc(Mid$(strtext, intpos, 1))
                ' Key position is intpos Mod keyLength + 1, so it starts at the second key
                ' character: with key "AB", position 1 uses B (66), and 10 - 66 = -56 wraps to 200
                ' after And 255.
                intasc = intasc - Asc(Mid$(strpwd, intpos Mod Len(strpwd) + 1, 1))
                strsubtext = strsubtext & ChrW(intasc And 255)
            Next
        Else
            strsubtext = strtext
        End If
        fndecript = strsubtext
    End Function

    Public Function fnencrypt(ByVal strtext As String, ByVal strpwd As String) As Object
        Dim strsubtext As String = ""

        Dim intpos As Integer, intasc As Integer

        ' Unlike fndecript, an explicitly empty key falls back to the default here, so the loop
        ' always runs.
        If Len(strpwd) = 0 Then
            strpwd = "lambent"
        End If
        strpwd = UCase(strpwd)

        If Len(strpwd) <> 0 Then
            For intpos = 1 To Len(strtext)
                intasc = Asc(Mid$(strtext, intpos, 1))
                intasc = intasc + Asc(Mid$(strpwd, intpos Mod Len(strpwd) + 1, 1))
                strsubtext = strsubtext + Chr(intasc And 255).ToString
            Next
        Else
            strsubtext = strtext
        End If
        fnencrypt = strsubtext
    End Function


#End Region

#Region "Registry"

    ' Constants declaration
    Public Const KEY_ALL_ACCESS As Integer = 63
    Public Const REG_DWORD As Long = 4

#End Region

End Module
