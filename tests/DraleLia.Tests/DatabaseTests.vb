Imports System.Data
Imports System.Globalization
Imports System.Threading

''' <summary>The database of 001_DraleLia/db (schema, procedures, seed) through clsDatahandling and the stand-in.</summary>
Public Class DatabaseTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so this field and the constructor's reset below
    ''' run again before every test.
    ''' </summary>
    Private ReadOnly db As DraleLia.clsDatahandling = DatahandlingTests.Datahandling()

    ''' <summary>
    ''' Assignments are deleted first. As the Assigned query shows, they refer to wishes by
    ''' schuelerberufnr and to offers by firmaberufnr.
    ''' </summary>
    Sub New()
        ' The web application's culture: the code writes Now into SQL text in it.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-CH")
        ' Each test starts without pupils, offers and assignments (the program's own reset).
        db.Delete_Zuteilung()
        db.Delete_Schueler()
        db.Delete_Angebot()
    End Sub

    <Fact>
    Public Sub Check_User_logs_in_the_seeded_admin()
        Dim nr = db.Check_User("admin", "admin")
        Dim user = db.Get_UserUsertype(nr).Rows(0)

        Assert.Equal(-1, db.Check_User("admin", "falsch"))
        Assert.Equal(Of Object)(1, user("UserType"))
        Assert.True(user("Firmanr") = 0 And user("Lehrernr") = 0) ' Menuhandler 9
    End Sub

    <Fact>
    Public Sub Get_Option_reads_the_seeded_options()
        Assert.Contains("<p>", db.Get_Option(7))
        Assert.Contains("@", db.Get_Option(6))
        Assert.True(CInt(db.Get_Option(13)) > 0 And CInt(db.Get_Option(14)) > 0)
        Assert.Equal("NEIN", UCase(db.Get_Option(10)))
    End Sub

    <Fact>
    Public Sub Get_Menu_9_reaches_every_admin_page_with_children_after_parents()
        Dim menu = db.Get_Menu(9)
        ' Column 4 holds the page address. The query string is cut off and the text lowercased, so
        ' "~/Administration/Firmen.aspx?x=1" compares as "~/administration/firmen.aspx".
        Dim urls = menu.Rows.Cast(Of DataRow)().Select(Function(r) r(4).ToString().Split("?"c)(0).ToLower()).ToList()

        For Each page In {"firmen", "mailclient", "mailtexte", "optionen", "optiontexteditor", "firmenaktivierungtext",
                          "berufsverwaltung", "schulhaus", "schueleradmin", "zuteilung", "report_definition", "webreport",
                          "dokumente", "sqlquery", "userverwaltung", "webmenu", "stylemanager", "stylesheeteditor", "deldata"}
            Assert.Contains("~/administration/" & page & ".aspx", urls)
        Next
        Assert.Contains("~/default.aspx", urls) ' menutype 1 comes along
        ' Column 0 is the menu number of each row. A row whose Parentnr is not 0 must name a
        ' number already seen, so Get_Menu has to return parents before their children.
        Dim seen As New List(Of String)
        For Each r As DataRow In menu.Rows
            If r("Parentnr") <> 0 Then Assert.Contains(r("Parentnr").ToString(), seen)
            seen.Add(r(0).ToString())
        Next
        ' The menu of type 2 must hold no entries of type 9.
        Assert.DoesNotContain(db.Get_Menu(2).Rows.Cast(Of DataRow)(), Function(r) r("menutype") = 9)
    End Sub

    <Fact>
    Public Sub Insert_Firma_gives_a_current_company_with_empty_texts()
        ' Get_NewDBKey supplies the number, and Insert_Firma creates the company under it.
        Dim nr = db.Get_NewDBKey("Firma")
        Assert.True(db.Insert_Firma(nr))

        Dim firma = db.Get_Firma(nr).Rows(0)
        Assert.True(firma("Aktiv") = True And firma("Aktuell") = True)
        Assert.Equal("", firma("NameZ1"))
        Assert.Equal("", firma("Email"))
        db.Firmen_Inaktivieren(1)
        Assert.False(db.Get_Firma(nr).Rows(0)("Aktuell") = True)
    End Sub

    <Fact>
    Public Sub Verify_Schueler_and_verify_klasse_report_complete_and_incomplete()
        ' The class expects 2 pupils. The trace runs: none entered, then one without names, then
        ' names and 2 wishes ("2 von 3"), then a third wish makes the pupil complete. The class is
        ' then at 1 of 2, and lowering anzahl to 1 completes it.
        Dim klasse = NewKlasse(2)
        Assert.Equal("Es sind noch keine Schüler erfasst.", db.verify_klasse(klasse))
        Dim nr = db.Insert_Schueler(klasse, 2)
        Assert.NotEqual("Schüler vollständig erfasst.", db.Verify_Schueler(nr)) ' '*** Neuer Schüler'

        Pupil(nr, "Muster", "Anna")
        Wish(nr, 1) : Wish(nr, 4)
        Assert.Equal("Es sind erst 2 von 3 Berufswünschen erfasst.", db.Verify_Schueler(nr))
        Assert.NotEqual("Klasse komplett erfasst", db.verify_klasse(klasse))

        Wish(nr, 8)
        Assert.Equal("Schüler vollständig erfasst.", db.Verify_Schueler(nr))
        Assert.Equal("Es sind erst 1 von 2 Schülern erfasst.", db.verify_klasse(klasse))
        db.UpdateTable("klasse", "anzahl", "1", False, "klassenr", klasse)
        Assert.Equal("Klasse komplett erfasst", db.verify_klasse(klasse))
        Assert.Equal("Keine Klasse gewählt.", db.verify_klasse(0))
    End Sub

    <Fact>
    Public Sub Zuteilen_gives_one_place_to_the_higher_priority()
        Dim place = Offer(beruf:=1, zeit:=1, anzahl:=1, stufe:=3)
        Dim anna = NewPupil("Anna", 2), ben = NewPupil("Ben", 2)
        Wish(anna, 4) : Wish(anna, 1) ' entered first, but priority 2
        Wish(ben, 1)

        db.Zuteilen(0)

        Assert.Equal({ben & ":" & place}, Assigned())
    End Sub

    <Fact>
    Public Sub Zuteilen_keeps_to_level_and_time_slot()
        ' Level and slot trace: Ben has level 1, so he may take the level-1 offer. His two wishes
        ' lie in slots 1 and 2, so he gets both.
        Dim late = Offer(beruf:=1, zeit:=1, anzahl:=1, stufe:=3)
        Dim sameSlot = Offer(beruf:=4, zeit:=1, anzahl:=5, stufe:=3)
        Dim highLevel = Offer(beruf:=8, zeit:=2, anzahl:=5, stufe:=1)
        Dim anna = NewPupil("Anna", 2), ben = NewPupil("Ben", 1)
        Wish(anna, 1) : Wish(anna, 4) : Wish(anna, 8)
        Wish(ben, 4) : Wish(ben, 8)

        db.Zuteilen(0)

        ' Anna: slot 1 taken by her first wish, level 2 too low for an offer of level 1.
        Assert.Equal({anna & ":" & late, ben & ":" & sameSlot, ben & ":" & highLevel}, Assigned())
    End Sub

    <Fact>
    Public Sub Zuteilen_0_keeps_assignments_and_1_redoes_them()
        Dim a = Offer(beruf:=1, zeit:=1, anzahl:=1, stufe:=3)
        Dim b = Offer(beruf:=1, zeit:=2, anzahl:=1, stufe:=3)
        Dim anna = NewPupil("Anna", 2)
        Dim wishNr = Wish(anna, 1)
        Assert.True(db.Insert_Zuteilung(wishNr, b, 1)) ' by hand: active without naming aktiv

        db.Zuteilen(0)
        Assert.Equal({anna & ":" & b}, Assigned())
        ' a and b both offer one place, so the tie goes to a, which was created first.
        db.Zuteilen(1)
        Assert.Equal({anna & ":" & a}, Assigned()) ' most free places, then the first offer
    End Sub

    Private Function NewKlasse(anzahl As Integer) As Integer
        ' The raw SQL uses "returning klassenr", so the only cell of the result is the new class
        ' number.
        Dim t = db.Get_Tabledata("Insert klasse (bezeichnung, klassentyp, anzahl) values ('Test', 2, " & anzahl & ") returning klassenr", False, True)
        Return t.Tables(0).Rows(0)(0)
    End Function

    Private Function NewPupil(vorname As String, stufe As Integer) As Integer
        ' Every such pupil goes into class 1 with the given level, under the surname "Test".
        Dim nr = db.Insert_Schueler(1, stufe)
        Pupil(nr, "Test", vorname)
        Return nr
    End Function

    Private Sub Pupil(nr As Integer, name As String, vorname As String)
        ' Each column needs its own UpdateTable call.
        db.UpdateTable("schueler", "Name", name, True, "schuelernr", nr)
        db.UpdateTable("schueler", "VorName", vorname, True, "schuelernr", nr)
    End Sub

    ''' <summary>A wished profession, entered as Lehrer/Schueler.aspx does; the next priority.</summary>
    Private Function Wish(schuelernr As Integer, berufnr As Integer) As Integer
        ' The row is created with only its key. The priority is read before the row carries the
        ' pupil's number, and the tests expect successive wishes of a pupil to get 1, 2, 3.
        Dim nr = db.Insert_new_record("Schuelerberuf", "Schuelerberufnr")
        Dim priority = db.Get_Last_Schulerberuf_Priority_By_Schuler(schuelernr)
        db.UpdateTable("Schuelerberuf", "Schuelernr", schuelernr, False, "Schuelerberufnr", nr)
        db.UpdateTable("Schuelerberuf", "Berufnr", berufnr, False, "Schuelerberufnr", nr)
        db.UpdateTable("Schuelerberuf", "Prioritaet", priority, False, "Schuelerberufnr", nr)
        Return nr
    End Function

    ''' <summary>An offer of a new company, entered as Firmen/Firmenangebot.ascx does.</summary>
    Private Function Offer(beruf As Integer, zeit As Integer, anzahl As Integer, stufe As Integer) As Integer
        Dim firma = db.Get_NewDBKey("Firma")
        db.Insert_Firma(firma)
        Assert.True(db.Insert_FirmaBeruf(firma, beruf, 0, zeit, anzahl, stufe, 1))
        ' Get_LastKey is treated as the next unused key, so subtracting 1 gives the FirmaBerufnr
        ' just inserted.
        Return db.Get_LastKey("FirmaBeruf", "FirmaBerufnr") - 1
    End Function

    Private Function Assigned() As String()
        ' Only active assignments count. They are sorted by pupil, then by offer, and formatted as
        ' "schuelernr:firmaberufnr", e.g. "12:7", so the expected arrays list them in that order.
        Dim t = db.Get_Tabledata("Select sb.schuelernr, z.firmaberufnr from zuteilung z inner join schuelerberuf sb on sb.schuelerberufnr = z.schuelerberufnr where z.aktiv=1 order by sb.schuelernr, z.firmaberufnr", False, True)
        Return t.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0) & ":" & r(1))).ToArray()
    End Function
End Class
