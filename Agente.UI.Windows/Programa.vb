Public Module Programa

    ''' <summary>
    ''' Starts the agent: its main window searches the office's tasks and runs them on schedule.
    ''' </summary>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Application.Run(New AgenteXtraForm)
    End Sub

End Module
