''' <summary>
''' Passes the command-line arguments, joined with spaces, to logError as one message.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        autoUpdate.Module1.logError(String.Join(" ", args))
    End Sub
End Module
