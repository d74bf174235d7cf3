' Stand-in for the host programs that the agent launches: WinRAR (registered under
' HKEY_CLASSES_ROOT\WinRAR\Shell\Open\Command), a system's silent updater in the install folder
' (such as Lalur\lalur.exe) and the import and declaration programs (Aplicativos\Importacao.UI.Windows.exe,
' Aplicativos\Declaracao.UI.Windows.exe beside the agent). Copied under those names, it adds to the
' file <its name>.txt beside it the arguments it was given and, when there is one, the content of
' the config_agente.txt in the folder above it.
Module Registra

    Sub Main(pArgumentos() As String)
        Dim strExecutavel As String = Reflection.Assembly.GetEntryAssembly.Location
        Dim strConfig As String = IO.Path.Combine(IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(strExecutavel)), "config_agente.txt")
        Dim strTexto As String = String.Join(" ", pArgumentos) & vbLf
        If IO.File.Exists(strConfig) Then strTexto &= IO.File.ReadAllText(strConfig) & vbLf
        IO.File.AppendAllText(IO.Path.ChangeExtension(strExecutavel, ".txt"), strTexto)
    End Sub

End Module
