Public Module Module1
    Public Function logError(ByVal errDescription As String)
        Try
            ' Time parts are not zero-padded, so 9:05:07 is written as 9:5:7.
            errDescription = Date.Now.Year & "/" & Date.Now.Month & "/" & Date.Now.Day & " - " & Date.Now.Hour & ":" & Date.Now.Minute & ":" & Date.Now.Second & " " & errDescription
            Dim logFile As Integer = FreeFile()
            ' Append mode creates the file if it is missing, but the errLog folder must already
            ' exist or an exception goes to the Catch.
            FileOpen(logFile, System.Windows.Forms.Application.StartupPath & "/errLog/errLog.txt", OpenMode.Append)
            ' WriteLine puts the string in quotes.
            WriteLine(logFile, errDescription)
            FileClose(logFile)
            MessageBox.Show(errDescription)
        Catch ex As Exception
            ' The text shown here already carries the timestamp.
            MessageBox.Show("Please note this error and contact admin " & vbNewLine & errDescription & vbNewLine & ex.Message)
        End Try
    End Function
End Module
