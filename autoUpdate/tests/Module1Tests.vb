''' <summary>
''' Tests for logError that run it while a timer closes every open form after 500 ms, so its message
''' box cannot block, then inspect the errLog folder beside the executable.
''' </summary>
Public Class Module1Tests
    Private ReadOnly logFolder As String = Path.Combine(Application.StartupPath, "errLog")

    ' logError shows a message box and waits; this timer closes it.
    Private Sub CallClosingTheBox(ByVal message As String)
        Using closer As New Timer With {.Interval = 500}
            AddHandler closer.Tick, Sub()
                                        ' ToArray snapshots the open forms first, because closing
                                        ' one changes Application.OpenForms while it is being
                                        ' enumerated.
                                        For Each openForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                            openForm.Close()
                                        Next
                                    End Sub
            closer.Start()
            autoUpdate.Module1.logError(message)
        End Using
    End Sub

    Private Shared Function Stamp(ByVal t As Date) As String
        ' Parts are not zero-padded: hour 9, minute 5, second 3 gives "9:5:3".
        Return t.Year & "/" & t.Month & "/" & t.Day & " - " & t.Hour & ":" & t.Minute & ":" & t.Second
    End Function

    <Fact>
    Public Sub logError_appends_the_timestamped_line_to_errLog()
        Dim created As Boolean = Not Directory.Exists(logFolder)
        Directory.CreateDirectory(logFolder)
        Dim logFile As String = Path.Combine(logFolder, "errLog.txt")
        Try
            Dim before As Date = Date.Now
            CallClosingTheBox("disk full")
            Dim after As Date = Date.Now
            Dim lastLine As String = File.ReadAllLines(logFile).Last()
            ' Either stamp is accepted because the second can roll over during the call.
            Assert.Contains(lastLine, {"""" & Stamp(before) & " disk full""", """" & Stamp(after) & " disk full"""})
        Finally
            ' Deletes the folder only if this test created it, so existing logs are kept.
            If created Then Directory.Delete(logFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub logError_without_errLog_folder_writes_nothing_and_returns()
        ' Fails at once if the folder already exists, since the test needs it absent.
        Assert.False(Directory.Exists(logFolder), "remove " & logFolder & " before this test")
        CallClosingTheBox("disk full")
        Assert.False(Directory.Exists(logFolder))
    End Sub
End Class
