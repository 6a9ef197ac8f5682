''' <summary>Where the running program keeps its files: the folders of settings.sh.</summary>
Public Module Program
    Public ReadOnly Property Root As String
        Get
            Dim dir = AppDomain.CurrentDomain.BaseDirectory
            Do Until File.Exists(Path.Combine(dir, "settings.sh"))
                dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
            Loop
            Return dir
        End Get
    End Property

    ''' <summary>The mails that arrived since <paramref name="since"/>, oldest first.</summary>
    Public Function MailsSince(since As DateTime) As List(Of String)
        Dim folder = Path.Combine(If(Environment.GetEnvironmentVariable("RUN_DIR"), Path.Combine(Root, ".run")), "mail", "new")
        If Not Directory.Exists(folder) Then Return New List(Of String)
        Return Directory.GetFiles(folder).Where(Function(f) File.GetLastWriteTimeUtc(f) >= since).
            OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Select(Function(f) File.ReadAllText(f)).ToList()
    End Function
End Module
