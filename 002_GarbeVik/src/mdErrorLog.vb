' Appends an error entry (title, message, stack trace and time) to GARBEVIKLOG.txt in the current
' directory, starting a new file once the old one passes 10,000,000 bytes. Any failure while
' logging is swallowed, so the caller never sees it.
Imports System.IO
Module mdErrorLog
    ''' <summary>
    ''' Read once when the module starts, so it is the working directory at that moment, not
    ''' necessarily the program's folder.
    ''' </summary>
    Private glbAppStartupPath As String = Environment.CurrentDirectory

    ''' <summary>
    ''' 	Ghi lai tiep vao file loi
    ''' </summary>
    ''' <param name="strMSG">Ten loi</param>
    ''' <param name="strTrace">Noi dung loi</param>
    ''' <param name="strTitleFunction">Ten chuc nang phat sinh loi</param>
    Public Sub WriteToErrorLog(ByVal strMSG As String, _
                  ByVal strTrace As String, ByVal strTitleFunction As String)
        Dim fileInf As FileInfo
        Dim fs As FileStream
        Dim fs1 As FileStream
        Try

            fileInf = New FileInfo(glbAppStartupPath & "\GARBEVIKLOG.txt")
            If fileInf.Exists AndAlso fileInf.Length > 10000000 Then
                fileInf.Delete()
            End If

            ' Opening with OpenOrCreate and closing at once makes sure the file exists before it
            ' is reopened for appending.
            fs = New FileStream(glbAppStartupPath & "\GARBEVIKLOG.txt", _
                    FileMode.OpenOrCreate, FileAccess.ReadWrite)
            Dim SW1 As New StreamWriter(fs)
            SW1.Close()
            fs.Close()


            fs1 = New FileStream(glbAppStartupPath & "\GARBEVIKLOG.txt", FileMode.Append, FileAccess.Write)
            Dim sw As New StreamWriter(fs1)
            sw.Write("#Title: " & strTitleFunction & vbCrLf)
            sw.Write("#Message: " & strMSG & vbCrLf)
            sw.Write("#StackTrace: " & strTrace & vbCrLf)
            sw.Write("#Date/Time: " & DateTime.Now.ToString & vbCrLf)
            sw.Write("================================================" & vbCrLf)
            sw.Close()
            fs1.Close()

        Catch e As Exception
        Finally
            ' Closes the append stream again if an exception left it open.
            If fs1 IsNot Nothing Then fs1.Close()
            fs1 = Nothing
            fs = Nothing
            fileInf = Nothing
        End Try

    End Sub

End Module
