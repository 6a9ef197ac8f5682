Imports System.Data.SqlClient
Imports System.Text

' The web tests and the database tests share one database (some empty whole tables) and one web host.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Rows the company and teacher tests start from (a user who has registered and been activated), and reading the database and mails.</summary>
Friend Module AreaData
    Function ConnectionString() As String
        Dim running As New WebApp() ' start.sh (re)starts the database stand-in: it runs once, before the first row is written
        Dim d As New DraleLia.clsDatahandling()
        Dim port = Environment.GetEnvironmentVariable("TDS_PORT")
        If String.IsNullOrEmpty(port) Then Return d.Connectionstring
        Return d.Connectionstring.Replace(",14330;", "," & port & ";")
    End Function

    ''' <summary>Runs a statement; values go in as @p0, @p1, ...</summary>
    Sub Sql(text As String, ParamArray values() As Object)
        Using c As New SqlConnection(ConnectionString()), cmd As New SqlCommand(text, c)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            c.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Function Value(text As String, ParamArray values() As Object) As Object
        Using c As New SqlConnection(ConnectionString()), cmd As New SqlCommand(text, c)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            c.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>An active company nr with user "firma&lt;nr&gt;" (password geheim1) and, if asked, one contact.</summary>
    Sub Company(nr As Integer, Optional contact As Boolean = True, Optional current As Boolean = True)
        For Each t In {"firmaberuf", "ansprechpartner", "firma"}
            Sql("delete from " & t & " where firmanr = @p0", nr)
        Next
        Sql("delete from web_user where username = @p0", "firma" & nr)
        Sql("insert into firma (firmanr, namez1, namez2, anrede, name, vorname, strasse, plz, ort, tel, email, aktiv, aktuell) values (@p0, @p1, '', 'Herr', 'Muster', 'Hans', 'Hauptstrasse 1', '5000', 'Aarau', '062 123 45 67', @p2, 1, @p3)",
            nr, "Muster " & nr & " AG", "info" & nr & "@muster.example", current)
        Sql("insert into web_user (username, passwort, usertype, provisorisch, firmanr, lehrernr, aktiv, verifystring, email) values (@p0, 'geheim1', 2, 0, @p1, 0, 1, '', @p2)",
            "firma" & nr, nr, "info" & nr & "@muster.example")
        If contact Then Sql("insert into ansprechpartner (firmanr, anrede, name, vorname, tel, email) values (@p0, 'Frau', 'Kontakt', 'Karin', '062 1', 'karin@muster.example')", nr)
    End Sub

    ''' <summary>A teacher nr with user "lehrer&lt;nr&gt;" (password geheim1) and, if asked, class nr (level 2, expecting one pupil).</summary>
    Sub Teacher(nr As Integer, Optional withClass As Boolean = True)
        Sql("delete from schuelerberuf where schuelernr in (select schuelernr from schueler where klassenr = @p0)", nr)
        Sql("delete from schueler where klassenr = @p0", nr)
        Sql("delete from klasse where lehrernr = @p0", nr)
        Sql("delete from web_lehrer where lehrernr = @p0", nr)
        Sql("delete from web_user where username = @p0", "lehrer" & nr)
        Sql("insert into web_lehrer (lehrernr, anrede, name, vorname, natel, telefon, email, schulhausnr) values (@p0, 'Frau', 'Lehrer', 'Lisa', '079 111 22 33', '062 222 33 44', 'lisa@schule.example', 1)", nr)
        Sql("insert into web_user (username, passwort, usertype, provisorisch, firmanr, lehrernr, aktiv, verifystring, email) values (@p0, 'geheim1', 3, 0, 0, @p1, 1, '', 'lisa@schule.example')", "lehrer" & nr, nr)
        If withClass Then Sql("insert into klasse (klassenr, bezeichnung, lehrernr, schulhausnr, klassentyp, anzahl, aktiv) values (@p0, @p1, @p0, 1, 2, 1, 1)", nr, "Klasse " & nr)
    End Sub

    Function Login(user As String) As WebApp
        Dim app As New WebApp()
        app.Get("Default.aspx")
        app.Submit(New Dictionary(Of String, String) From {{"txtBenutzername", user}, {"txtPasswort", "geheim1"}}, "RadButton1")
        Return app
    End Function

    Function Fields(ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 2 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function
End Module
