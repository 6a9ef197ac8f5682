Imports System.Text.RegularExpressions

''' <summary>The teacher's jobs, driven over HTTP as a teacher.</summary>
Public Class TeacherAreaTests
    ''' <summary>
    ''' This runs before every test. Deleting first lets reruns insert the same fixed keys.
    ''' </summary>
    Sub New()
        ' Offers for level 2 in professions 1, 4, 8 and 9201 (one only these tests use), so that a
        ' level-2 pupil may wish them.
        Sql("delete from beruf where berufnr = 9201")
        Sql("insert into beruf (berufnr, bezeichnung, klassenr) values (9201, 'Testberuf 9201', 2)")
        Sql("delete from firmaberuf where firmaberufnr between 9201 and 9204")
        Dim berufe = {1, 4, 8, 9201}
        For i = 0 To 3
            ' For i from 0 to 3 this gives offer 9201+i of company 9200 for berufe(i), with 2
            ' places and klassenr 2; for example, i = 3 gives offer 9204 for profession 9201.
            Sql("insert into firmaberuf (firmaberufnr, firmanr, berufnr, anzahl, klassenr) values (@p0, 9200, @p1, 2, 2)", 9201 + i, berufe(i))
        Next
    End Sub

    <Fact>
    Public Sub Teacher_edits_own_data_and_goes_on_to_the_pupils()
        ' Each test uses its own number, 9201 to 9207, for teacher, login and (as the queries
        ' show) class, so tests do not see each other's data.
        Teacher(9201)
        Dim app = Login("lehrer9201")
        Assert.EndsWith("/Lehrer/Stammdaten.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("value=""Lisa""", app.Html)

        ' Saving moves on to the pupil page, and the combo value 2 is stored as schulhausnr 2.
        app.Submit(Fields("txtNatel", "079 000 11 22", "RadComboBox1", "2"), "btnSpeichern")

        Assert.EndsWith("/Lehrer/Schueler.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Equal("079 000 11 22", Value("select natel from web_lehrer where lehrernr = 9201"))
        Assert.Equal(2, CInt(Value("select schulhausnr from web_lehrer where lehrernr = 9201")))
    End Sub

    <Fact>
    Public Sub Teacher_enters_a_class_before_the_pupils()
        ' Without a class, saving stays on the data page with a notice. A new grid row is opened
        ' and first sent with an empty ed0, which is refused. With R3b it is stored as the count
        ' query checks: ed1 gives schulhausnr, ed2 klassentyp, ed3 anzahl, and the checked box
        ' gives aktiv 1.
        Teacher(9202, withClass:=False)
        Dim app = Login("lehrer9202")
        app.Submit(Nothing, "btnSpeichern")
        Assert.EndsWith("/Lehrer/Stammdaten.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("Es ist noch keine Klasse erfasst.", app.Html)
        app.Submit(Nothing, eventTarget:="RadGrid1$ctl01$ctl00") ' new record
        Dim klasse = Fields("ed0", "", "ed1", "2", "ed2", "3", "ed3", "18", "RadGrid1$ctl03$ed4", "on")

        app.Submit(klasse, eventTarget:="RadGrid1$ctl03$ctl01")
        Assert.Contains("Es sind zwinged alle Felder zu befüllen.", app.Html)
        klasse("ed0") = "R3b"
        app.Submit(klasse, eventTarget:="RadGrid1$ctl03$ctl01")
        Assert.Equal(1, CInt(Value("select count(*) from klasse where lehrernr = 9202 and bezeichnung = 'R3b' and schulhausnr = 2 and klassentyp = 3 and anzahl = 18 and aktiv = 1")))
        app.Submit(Nothing, "btnSpeichern")

        Assert.EndsWith("/Lehrer/Schueler.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        ' The new class must appear as an option on the pupil page.
        Assert.Matches(">\s*R3b\s*</option>", app.Html)
    End Sub

    <Fact>
    Public Sub Teacher_enters_a_pupil_with_wished_professions()
        Teacher(9203)
        Dim app = Login("lehrer9203")
        app.Get("Lehrer/Schueler.aspx")

        ' Wishes 4 and 1 are chosen from the combo and 8 is typed as a number. Their order of
        ' entry sets the priorities 1 to 3, hence "4,1,8".
        app.Submit(Nothing, "btnneuerschueler")
        app.Submit(Fields("txtname", "Meier", "txtvorname", "Anna", "cbKlassentyp", "2"), "RadButton1")
        app.Submit(Fields("cbBeruf", "4"), "btnInsertBeruf")
        app.Submit(Fields("cbBeruf", "1"), "btnInsertBeruf")
        app.Submit(Fields("txtBerufnr", "8"), "btnInsertBeruf")

        Assert.Contains("Schüler vollständig erfasst.", Label(app, "lblschuelerstatus"))
        Assert.Equal("Klasse komplett erfasst", Label(app, "lblklassestatus"))
        Dim nr = Value("select schuelernr from schueler where klassenr = 9203 and name = 'Meier' and vorname = 'Anna' and klassentyp = 2 and aktiv = 1")
        Assert.Equal("4,1,8", Value("select string_agg(berufnr::text, ',' order by prioritaet) from schuelerberuf where schuelernr = @p0 and aktiv = 1", nr))
    End Sub

    <Fact>
    Public Sub Pupils_and_wishes_are_checked()
        Teacher(9204)
        Dim app = Login("lehrer9204")
        app.Get("Lehrer/Schueler.aspx")
        app.Submit(Nothing, "btnneuerschueler")

        ' A name of one space counts as empty.
        app.Submit(Fields("txtname", " ", "txtvorname", "Anna"), "RadButton1")
        Assert.Contains("Name und Vorname vom Schüler sind zwingend zu erfassen", app.Html)
        app.Submit(Fields("txtname", "Meier", "txtvorname", "Anna", "cbKlassentyp", "3"), "RadButton1")
        ' The offers exist only for klassenr 2, so level 3 is refused until the pupil is set to 2.
        ' After that, a repeat of 9201 and the unknown number 9999 are refused, leaving one active
        ' wish.
        app.Submit(Fields("cbBeruf", "9201"), "btnInsertBeruf")
        Assert.Contains("Der gewählte Beruf steht für die Schulstufe (Realschule) nicht zur Verfügung.", app.Html)
        app.Submit(Fields("cbKlassentyp", "2"), "RadButton1")
        app.Submit(Fields("cbBeruf", "9201"), "btnInsertBeruf")
        app.Submit(Fields("cbBeruf", "9201"), "btnInsertBeruf")
        Assert.Contains("Der gewählte Beruf wurde dem Schüler bereits zugeordnet.", app.Html)
        app.Submit(Fields("txtBerufnr", "9999"), "btnInsertBeruf")
        Assert.Contains("Die eingegebene Berufsnummer ist ungültig", app.Html)

        Assert.Equal(1, CInt(Value("select count(*) from schuelerberuf b join schueler s on s.schuelernr = b.schuelernr where s.klassenr = 9204 and b.aktiv = 1")))
        Assert.Equal(2, CInt(Value("select klassentyp from schueler where klassenr = 9204")))
    End Sub

    <Fact>
    Public Sub Renaming_asks_whether_to_add_a_new_pupil_and_deleting_asks_first()
        Teacher(9205)
        Dim app = Login("lehrer9205")
        app.Get("Lehrer/Schueler.aspx")
        app.Submit(Nothing, "btnneuerschueler")
        app.Submit(Fields("txtname", "Meier", "txtvorname", "Anna"), "RadButton1")

        ' Changing the first name of a saved pupil brings up a confirmation. "save" renames the
        ' pupil, and "neu" after the next change adds a second pupil instead.
        app.Submit(Fields("txtvorname", "Anna-Lena"), "RadButton1")
        Assert.Contains("""ConfirmCallBackFn1""", app.Html)
        app.Submit(Nothing, eventTarget:="RadAjaxManager1", eventArgument:="save")
        app.Submit(Fields("txtname", "Keller", "txtvorname", "Tim"), "RadButton1")
        app.Submit(Nothing, eventTarget:="RadAjaxManager1", eventArgument:="neu")
        Assert.Equal("Meier Anna-Lena,Keller Tim", Pupils())

        ' Deleting asks first, and "ok" removes the selected pupil, Keller Tim, from both the
        ' active list and the page.
        app.Submit(Nothing, "RadButton3")
        Assert.Contains("""ConfirmCallBackFn""", app.Html)
        app.Submit(Nothing, eventTarget:="RadAjaxManager1", eventArgument:="ok")
        Assert.Equal("Meier Anna-Lena", Pupils())
        Assert.DoesNotContain("Keller Tim", app.Html)
    End Sub

    <Fact>
    Public Sub Teacher_reorders_and_deletes_wishes()
        Teacher(9207)
        Sql("insert into schueler (klassenr, klassentyp, name, vorname) values (9207, 2, 'Wunsch', 'Willi')")
        Dim nr = Value("select schuelernr from schueler where klassenr = 9207")
        For Each beruf In {1, 4, 8}
            ' The wish numbers are max+1 inside the insert, and the priorities are the position
            ' plus one: 1, 2, 3 for professions 1, 4, 8.
            Sql("insert into schuelerberuf (schuelerberufnr, schuelernr, berufnr, prioritaet) values ((select coalesce(max(schuelerberufnr), 0) + 1 from schuelerberuf), @p0, @p1, @p2)", nr, beruf, Array.IndexOf({1, 4, 8}, beruf) + 1)
        Next
        Dim app = Login("lehrer9207")
        app.Get("Lehrer/Schueler.aspx")
        ' Choosing the pupil in the list box loads the wishes grid.
        app.Submit(Fields("RadListBox1", nr.ToString()), eventTarget:="RadListBox1")

        app.Submit(Nothing, eventTarget:="RadGridSchuelerberuf$ctl03$ctl00") ' edit the second wish
        ' Wish 4 gets priority 5 and wish 1 is deleted, leaving 8 (priority 3) before 4 (priority
        ' 5), one wish short of three.
        app.Submit(Fields("ed1", "5"), eventTarget:="RadGridSchuelerberuf$ctl03$ctl00") ' save
        app.Submit(Nothing, eventTarget:="RadGridSchuelerberuf$ctl02$ctl01") ' delete the first

        Assert.Equal("8,4", Value("select string_agg(berufnr::text, ',' order by prioritaet) from schuelerberuf where schuelernr = @p0 and aktiv = 1", nr))
        Assert.Contains("Es sind erst 2 von 3 Berufswünschen erfasst.", Label(app, "lblschuelerstatus"))
    End Sub

    <Fact>
    Public Sub Teacher_prints_the_class_report()
        Teacher(9206)
        Sql("insert into schueler (klassenr, klassentyp, name, vorname) values (9206, 2, 'Report', 'Rita')")
        Dim nr = Value("select schuelernr from schueler where klassenr = 9206")
        Sql("insert into schuelerberuf (schuelerberufnr, schuelernr, berufnr, prioritaet) values ((select coalesce(max(schuelerberufnr), 0) + 1 from schuelerberuf), @p0, 8, 1)", nr)
        Dim app = Login("lehrer9206")
        app.Get("Lehrer/Schueler.aspx")

        ' The button leads to the report page, which names its report file and lists the pupil
        ' with the title of profession 8.
        app.Submit(Nothing, "RadButton4")

        Assert.EndsWith("/Lehrer/Lehrerreport.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("Lehrerreport.frx", app.Html)
        Assert.Contains("<td>Report Rita</td>", app.Html)
        Assert.Contains("<td>Kauffrau/-mann</td>", app.Html)
    End Sub

    Private Shared Function Label(app As WebApp, id As String) As String
        ' A failed match gives an empty string rather than an exception.
        Return Regex.Match(app.Html, "<span id=""" & id & """[^>]*>([^<]*)</span>").Groups(1).Value
    End Function

    ''' <summary>The active pupils of class 9205, in the order they were entered.</summary>
    Private Shared Function Pupils() As String
        ' The order by schuelernr follows the order of entry.
        Return Value("select string_agg(name || ' ' || vorname, ',' order by schuelernr) from schueler where klassenr = 9205 and aktiv = 1")
    End Function
End Class
