''' <summary>Where the running program keeps its files: the folders of settings.sh.</summary>
Public Module Program
    Public ReadOnly Property Root As String
        Get
            ' The loop walks up from the test binary's folder to the first folder that holds
            ' settings.sh.
            Dim dir = AppDomain.CurrentDomain.BaseDirectory
            Do Until File.Exists(Path.Combine(dir, "settings.sh"))
                ' BaseDirectory ends in a slash, and GetDirectoryName("/a/b/") returns "/a/b".
                ' Without TrimEnd, the first step would not move up.
                dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
            Loop
            Return dir
        End Get
    End Property

    ''' <summary>The mails that arrived since <paramref name="since"/>, oldest first.</summary>
    Public Function MailsSince(since As DateTime) As List(Of String)
        ' RUN_DIR, when set, replaces Root/.run; arrived mails are single files in its mail/new
        ' folder.
        Dim folder = Path.Combine(If(Environment.GetEnvironmentVariable("RUN_DIR"), Path.Combine(Root, ".run")), "mail", "new")
        ' Before any mail was delivered, the folder may be absent, which yields an empty list
        ' instead of an exception.
        If Not Directory.Exists(folder) Then Return New List(Of String)
        ' The file times are UTC, so since must be UTC too. Callers pass UtcNow less one second so
        ' that a mail written just before the call still counts.
        Return Directory.GetFiles(folder).Where(Function(f) File.GetLastWriteTimeUtc(f) >= since).
            OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).Select(Function(f) File.ReadAllText(f)).ToList()
    End Function

    ''' <summary>The decoded body of a mail file (base64 or quoted-printable).</summary>
    Public Function MailBody(mail As String) As String
        ' Headers end at the first blank line, whether LF or CRLF. The limit of 2 keeps later
        ' blank lines inside the body.
        Dim parts = mail.Split(New String() {vbLf & vbLf, vbCrLf & vbCrLf}, 2, StringSplitOptions.None)
        If parts(0).Contains("Content-Transfer-Encoding: base64") Then
            ' Line breaks are stripped before decoding, since base64 bodies are wrapped.
            Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(parts(1).Replace(vbCr, "").Replace(vbLf, "")))
        End If
        If parts(0).Contains("quoted-printable") Then
            ' Soft breaks ("=" at line end) are joined first. Each =XX then becomes the character
            ' with that byte value; only uppercase hex matches.
            Dim bytes = Text.RegularExpressions.Regex.Replace(parts(1).Replace("=" & vbCrLf, "").Replace("=" & vbLf, ""), "=([0-9A-F]{2})",
                Function(m) ChrW(Convert.ToInt32(m.Groups(1).Value, 16)).ToString())
            ' Masking each character to a byte and decoding as UTF-8 rebuilds multi-byte
            ' characters: =C3=BC gives ü.
            Return Text.Encoding.UTF8.GetString(bytes.Select(Function(c) CByte(AscW(c) And 255)).ToArray())
        End If
        ' Any other encoding is returned as the raw body.
        Return parts(1)
    End Function
End Module
