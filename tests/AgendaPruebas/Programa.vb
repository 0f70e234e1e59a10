''' <summary>
''' Runs the tests in this process, so that ConfigManager reads this program's own .config.
''' </summary>
Module Programa
    Function Main(ByVal args As String()) As Integer
        Using runner As New Xunit.Runner.InProc.SystemConsole.ConsoleRunner(args)
            Return runner.EntryPoint().GetAwaiter().GetResult()
        End Using
    End Function
End Module
