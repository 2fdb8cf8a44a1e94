''' <summary>
''' Appends a timestamped entry to a text log in the startup path's logs folder and, for errors, may
''' launch an external alert program. If logging itself fails, a message box is shown instead. The
''' Finally block ends the whole process whenever stoprun is True, even if logging failed.
''' </summary>
Module ErrorHandler

    Public AppName As String
    Public Sub WriteErrorLog(ByVal Msg As String, Optional ByVal isError As Boolean = False, Optional ByVal Formname As String = "", Optional ByVal methodname As String = "", Optional ByVal stoprun As Boolean = False, Optional ByVal filename As String = "")
        Try


            Try

                AppName = Application.ProductName
                ' An empty filename selects the product-named default log; a given name is still
                ' placed inside the logs folder, so callers pass a bare file name.
                If filename = "" Then
                    filename = Application.StartupPath & "\logs\" & AppName & "_log.txt"
                Else
                    filename = Application.StartupPath & "\logs\" & filename
                End If
                Dim fi As New IO.FileInfo(filename)
                ' Creating the folder first lets File.Open append on first use; Create has no
                ' effect when the folder exists.
                fi.Directory.Create()
                fi = Nothing
                Using fs As New IO.StreamWriter(IO.File.Open(filename, IO.FileMode.Append, IO.FileAccess.Write))
                    Dim s As New Text.StringBuilder
                    s.AppendLine("Date : " & My.Computer.Clock.LocalTime.ToString)
                    If isError Then
                        s.AppendLine("Form/Module :" & Formname & vbCrLf & "Procedure/Function : " & methodname)
                    End If
                    s.AppendLine(Msg)
                    s.AppendLine("*********************************************************")
                    s.AppendLine()

                    fs.WriteLine(s.ToString)
                End Using


                If isError Then
                    If IO.File.Exists(Application.StartupPath & "\showAlert.exe") Then
                        ' Inner double quotes become single quotes so the whole message stays one
                        ' quoted argument to the alert program.
                        Msg = """" & Replace(Msg, """", "'") & """"
                        AppName = """" & AppName & """"
                        Shell("""" & Application.StartupPath & "\showAlert.exe"" " & Msg & " " & AppName & " " & "1 1")
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.Message & vbCrLf & Msg)
            End Try
        Finally
            If stoprun Then
                End
            End If
        End Try

    End Sub

End Module
