Imports System.Text.RegularExpressions

''' <summary>The admin's jobs, driven over HTTP as user admin.</summary>
Public Class AdminPagesTests
    ''' <summary>
    ''' Root folder of the web application's sources. Tests read files the pages write here
    ''' (temp/&lt;nr&gt;.rtf, styles/site.css, Reporting/&lt;name&gt;) and restore or delete them
    ''' afterwards.
    ''' </summary>
    ReadOnly Src As String = Path.Combine(Root, "001_DraleLia", "src")

    <Fact>
    Public Sub Admin_creates_a_company()
        Dim app = Admin("Administration/Firmen.aspx")

        ' Pressing the new-company button with no fields creates a company row at once and
        ' redirects to its data page, before anything is typed.
        app.Submit(Nothing, "btnNeueFirma")

        ' The redirect carries exactly one query pair, so splitting on '=' gives the number as
        ' element 1. For example, ?Firmanr=57 splits into "?Firmanr" and "57"; a second pair would
        ' leave "57&..." and CInt would fail.
        Dim nr = CInt(app.Url.Query.Split("="c)(1))
        Assert.EndsWith("/Firmen/Firmendaten1.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Equal("*** Neue Firma ***", Value("select namez1 from firma where firmanr = @p0", nr))
        ' The other fields are posted so the form saves a full set of values; only the salutation
        ' is read back from the row.
        app.Submit(Fields("txtNameZ1", "Neu AG", "txtStrasse", "Weg 1", "txtPLZ", "5000", "txtOrt", "Aarau", "txtEmail", "neu@muster.example", "txtAnredea", "Frau"), "btnSave")
        Assert.Equal("Frau", Value("select anrede from firma where firmanr = @p0", nr))
        Sql("delete from firma where firmanr = @p0", nr)
    End Sub

    <Fact>
    Public Sub Admin_mails_one_company()
        ' Inside this class the private Company(nr, name) hides the module's Company. So the
        ' company gets the user firma<nr>, the address firma<nr>@muster.example and the contact
        ' Herr Hans Muster.
        Company(9201, "Zzz Einzeln")
        ' Only mails stamped after this moment count. The one-second margin keeps a mail sent
        ' right after the page loads inside the window that MailsSince reads.
        Dim since = DateTime.UtcNow.AddSeconds(-1)
        Dim app = Admin("Administration/MailClient.aspx?Firmanr=9201")
        ' The page prefills the recipient from the company named by the Firmanr query value.
        Assert.Contains("value=""firma9201@muster.example""", app.Html)

        app.Submit(Nothing, "RadButton1")

        Assert.Contains("E-Mail wurde zugestellt", app.Html)
        ' Single fails on zero or on more than one matching mail, so this also checks that the
        ' company got exactly one mail.
        Dim mail = MailsSince(since).Single(Function(m) m.Contains("To: firma9201@muster.example"))
        ' The salutation and surname in the body come from the row that Company inserted.
        Assert.Contains("Sehr geehrter Herr Muster", mail)
        Assert.Contains("Benutzernamen firma9201", mail)
    End Sub

    <Fact>
    Public Sub Admin_mails_all_companies_one_after_the_other()
        Company(9202, "Zzz Reihe 1")
        Company(9203, "Zzz Reihe 2")
        Dim since = DateTime.UtcNow.AddSeconds(-1)
        Dim app = Admin("Administration/MailClient.aspx?Firmen=all")
        ' This is the order the page walks the active companies in (name, then number). Reading
        ' the first address here keeps the check independent of other rows in firma.
        Dim first = Value("select top 1 email from firma where aktiv = 1 order by namez1, firmanr")
        Assert.Contains("value=""" & first.ToString() & """", app.Html)

        ' The list box is the event target, so choosing 9202 posts back and loads that company's
        ' address without sending anything.
        app.Submit(Fields("RadListBox1", "9202"), eventTarget:="RadListBox1")
        Assert.Contains("value=""firma9202@muster.example""", app.Html)
        app.Submit(Nothing, "RadButton1")

        ' Exactly one mail went to the chosen company, and no others to it in this window.
        Assert.Single(MailsSince(since).Where(Function(m) m.Contains("To: firma9202@muster.example")))
        ' After sending, the page moves on to the next company in the list order. "Zzz Reihe 1"
        ' and "Zzz Reihe 2" sort next to each other, so 9203 becomes selected with its address
        ' loaded.
        Assert.Contains("value=""firma9203@muster.example""", app.Html)
        Assert.Matches("<option value=""9203"" selected", app.Html)
    End Sub

    <Fact>
    Public Sub Admin_edits_the_option_text_as_RTF()
        ' Row 8 is stored as RTF. Seeding a known text lets the test see the page convert stored
        ' RTF into editable HTML.
        Sql("update optionen set inhalt = @p0 where optionnr = 8", "{\rtf1\ansi Alter Standardtext\par}")
        Dim app = Admin("Administration/OptionTextEditor.aspx")
        Assert.Contains("Alter Standardtext", app.Html)

        ' The editor saves on a postback that names itself as target with "save" as argument, not
        ' through a button. Its HTML content is posted URL-escaped.
        app.Submit(Fields("Editor1", Uri.EscapeDataString("<p>Neuer <b>Standardtext</b></p>")), eventTarget:="Editor1", eventArgument:="save")

        Dim rtf = Value("select inhalt from optionen where optionnr = 8").ToString()
        Assert.StartsWith("{\rtf1", rtf)
        ' Saving converts the HTML back into RTF: the <b>…</b> element becomes a {\b …} group.
        Assert.Contains("Neuer {\b Standardtext}", rtf)
    End Sub

    <Fact>
    Public Sub Admin_edits_the_company_activation_text()
        ' The row's content is kept and written back in Finally, so it ends as it started even
        ' when an assertion fails.
        Dim old = Value("select inhalt from optionen where optionnr = 15")
        Try
            Sql("update optionen set inhalt = '<p>Alter Text</p>' where optionnr = 15")
            Dim app = Admin("Administration/FirmenAktivierungText.aspx")
            Assert.Contains("<p>Alter Text</p>", app.Html)

            app.Submit(Fields("Editor1", Uri.EscapeDataString("<p>Bitte Daten pruefen.</p>")), eventTarget:="Editor1", eventArgument:="save")

            ' This row is stored as HTML, so the saved value must equal the editor's markup
            ' character for character.
            Assert.Equal("<p>Bitte Daten pruefen.</p>", Value("select inhalt from optionen where optionnr = 15"))
        Finally
            Sql("update optionen set inhalt = @p0 where optionnr = 15", old)
        End Try
    End Sub

    <Fact>
    Public Sub Admin_runs_the_automatic_assignment()
        Company(9210, "Zzz Zuteilung")
        ' The profession is deleted and reinserted, so a rerun starts from the same single row for
        ' number 9210.
        Sql("delete from beruf where berufnr = 9210")
        Sql("insert into beruf (berufnr, bezeichnung) values (9210, 'Zuteilungsberuf')")
        ' Company(9210) has already removed this company's offers and their assignments, so this
        ' insert starts clean. Profession 9210 has only this one offer, so it is the only place
        ' the pupil's wish can get.
        Sql("insert into firmaberuf (firmaberufnr, firmanr, berufnr, zeitnr, anzahl, klassenr, aktiv) values (9210, 9210, 9210, 2, 1, 3, 1)")
        Pupil(9210, 9210)
        Dim app = Admin("Administration/Zuteilung.aspx")

        app.Submit(Nothing, "buttonSubmit")

        Assert.Contains("Zuteilung erfolgreich durchgeführt.", app.Html)
        ' The wish created by Pupil (number 9210) must now hold the one place 9210 in an active
        ' assignment.
        Assert.Equal(9210, CInt(Value("select firmaberufnr from zuteilung where schuelerberufnr = 9210 and aktiv = 1")))
    End Sub

    <Fact>
    Public Sub Admin_shows_a_report_chosen_in_the_tree()
        Company(9211, "Zzz Report")
        Dim app = Admin("Administration/Webreport.aspx")
        ' The tree renders each node as a __doPostBack link with &#39;-encoded quotes and a node
        ' path of digits and colons as argument. The group captures the path of the node labelled
        ' Firmenadressen.
        Dim node = Regex.Match(app.Html, "__doPostBack\(&#39;RadTreeView1&#39;,&#39;([0-9:]+)&#39;\)"">Firmenadressen<").Groups(1).Value

        ' Posting that path with the tree as event target selects the node, as a click would.
        app.Submit(Nothing, eventTarget:="RadTreeView1", eventArgument:=node)

        ' Choosing the node redirects to the page with that report's number as the only query
        ' value.
        Assert.Equal("?Reportnr=6", app.Url.Query)
        Assert.Contains("Firmenadressen.frx", app.Html)
        Assert.Contains("firma9211@muster.example", app.Html)
    End Sub

    <Fact>
    Public Sub Admin_writes_a_document_in_the_editor()
        ' Eight hex characters from a new GUID make the name unique per run, so the lookup by
        ' bezeichnung finds a single row.
        Dim name = "Brief " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim app = Admin("Administration/Dokumente.aspx")
        app.Submit(Fields("txtBezeichnung", name), "btnNeu")
        Dim nr = CInt(Value("select eintragnr from web_dokumenttexte where bezeichnung = @p0", name))
        ' The number is all digits, so it can go into the pattern unescaped. The new document must
        ' be the selected option.
        Assert.Matches("<option value=""" & nr & """ selected", app.Html)

        ' Title and text are saved together on the editor's save postback.
        app.Submit(Fields("txtDokumenttitel", "Einladung", "Editor1", Uri.EscapeDataString("<p>Liebe <b>Eltern</b></p>")), eventTarget:="Editor1", eventArgument:="save")

        Assert.Contains("Liebe {\b Eltern}", File.ReadAllText(Path.Combine(Src, "temp", nr & ".rtf")))
        ' The stored bytes must equal the RTF file written under temp, which ties the database
        ' column and the file to the same save.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Src, "temp", nr & ".rtf")), CType(Value("select dokument from web_dokumenttexte where eintragnr = @p0", nr), Byte()))
        Assert.Contains("Liebe {\b Eltern}", Value("select rtf from web_dokumenttexte where eintragnr = @p0", nr).ToString())
        Assert.Equal("Einladung", Value("select beschreibung from web_dokumenttexte where eintragnr = @p0", nr))
    End Sub

    <Fact>
    Public Sub Admin_chooses_the_skin()
        Try
            Dim app = Admin("Administration/StyleManager.aspx")

            ' Choosing a skin and pressing RadButton1 stores the name in row 22 and re-renders the
            ' page with it. This shows in the option's selected state and in the RadButton_Vista
            ' CSS class.
            app.Submit(Fields("RadComboBox1", "Vista"), "RadButton1")

            Assert.Equal("Vista", Value("select inhalt from optionen where optionnr = 22"))
            Assert.Contains("<option value=""Vista"" selected", app.Html)
            Assert.Contains("RadButton_Vista", app.Html)
        Finally
            ' Windows7 is written back whether or not the assertions pass.
            Sql("update optionen set inhalt = 'Windows7' where optionnr = 22")
        End Try
    End Sub

    <Fact>
    Public Sub Admin_edits_the_stylesheet()
        Dim css = Path.Combine(Src, "styles", "site.css")
        ' The page writes the stylesheet file itself rather than the database, so the file's text
        ' is kept and restored in Finally.
        Dim old = File.ReadAllText(css)
        Try
            Dim app = Admin("Administration/StyleSheetEditor.aspx")
            Assert.Contains(".header {", app.Html)

            ' A rule is appended to the current contents. The check then proves the page writes
            ' the editor's text out verbatim, down to the trailing vbLf.
            app.Submit(Fields("Editor1", Uri.EscapeDataString(old & ".neu { color: red; }" & vbLf)), eventTarget:="Editor1", eventArgument:="save")

            Assert.EndsWith(".neu { color: red; }" & vbLf, File.ReadAllText(css))
        Finally
            File.WriteAllText(css, old)
        End Try
    End Sub

    <Fact>
    Public Sub Deleting_data_needs_the_confirmation_box()
        Company(9220, "Zzz Inaktiv")
        Sql("update firma set aktiv = 0 where firmanr = 9220")
        ' An inactive company with an active offer is exactly what the inactive-offers cleanup
        ' should catch.
        Sql("insert into firmaberuf (firmaberufnr, firmanr, berufnr, zeitnr, anzahl, klassenr, aktiv) values (9220, 9220, 12, 1, 1, 3, 1)")
        Dim app = Admin("Administration/DelData.aspx")

        ' The first submit has no confirmation tick, so the page only asks for confirmation and
        ' leaves the offer active.
        app.Submit(Fields("cbboxInaktieBerufsbilder", "on"), "btnZusammenfassung")
        Assert.Contains("Bestätigen Sie bitte die Mutation", app.Html)
        Assert.True(Value("select aktiv from firmaberuf where firmaberufnr = 9220") = True)

        ' Posting both boxes performs the cleanup and sets the offer's aktiv to false.
        app.Submit(Fields("cbboxInaktieBerufsbilder", "on", "cbboxDel", "on"), "btnZusammenfassung")
        Assert.True(Value("select aktiv from firmaberuf where firmaberufnr = 9220") = False)
        ' After the change the confirmation box is rendered unticked, so a later submit has to be
        ' confirmed again.
        Assert.DoesNotContain("id=""cbboxDel"" type=""checkbox"" name=""cbboxDel"" checked", app.Html)
    End Sub

    <Fact>
    Public Sub Ticking_companies_ticks_their_contacts_and_offers()
        Dim app = Admin("Administration/DelData.aspx")

        ' The check box is the event target, so ticking it posts back at once and the page ticks
        ' the boxes for the company's contacts and offers.
        app.Submit(Fields("cbboxFirmen", "on"), eventTarget:="cbboxFirmen")

        Assert.Contains("name=""cbboxAnsprechpartner"" checked", app.Html)
        Assert.Contains("name=""cbboxAngebot"" checked", app.Html)
    End Sub

    <Fact>
    Public Sub Template_and_test_pages_open()
        Dim app = Admin("Template.aspx")
        Assert.Contains("Angemeldet als admin", app.Html)

        ' Get replaces the current page in the same logged-in session; Button1 is then pressed on
        ' test.aspx.
        app.Get("test.aspx")
        app.Submit(Nothing, "Button1")

        Assert.Contains("Dialogbox.aspx", app.Html)
    End Sub

    <Fact>
    Public Sub Admin_deactivates_a_company_in_the_list()
        ' A name starting "Aaa" sorts near the top, keeping the row on the list's first page of
        ' 30.
        Company(9230, "Aaa Liste")
        Sql("delete from firma where namez1 = ''")   ' nameless companies of other tests sort first, the list shows 30
        Dim app = Admin("Administration/Firmen.aspx")
        Assert.Contains("Firmendaten1.aspx?Firmanr=9230", app.Html)

        ' The row's Bearbeiten link opens it in edit mode; its editors then appear in the page.
        ClickInRow(app, "Aaa Liste", "Bearbeiten")
        ' The seventh editor of the open row is posted empty and the row saved. This must clear
        ' aktiv while leaving aktuell set.
        ClickInRow(app, "Aaa Liste", "Speichern", Fields(Editor(app, 6), ""))

        Assert.True(Value("select aktiv from firma where firmanr = 9230") = False)
        Assert.True(Value("select aktuell from firma where firmanr = 9230") = True)
    End Sub

    <Fact>
    Public Sub Admin_edits_a_mail_text()
        ' The subject of row 4 is kept and restored in Finally.
        Dim old = Value("select betreff from web_mailtexte where nreintrag = 4")
        Try
            Dim app = Admin("Administration/Mailtexte.aspx")
            ClickInRow(app, "Mail an Firmen", "Bearbeiten")

            ' Editor 0 is the subject. Link searches the whole page, and with one row open it
            ' finds that row's Speichern link.
            app.Submit(Fields(Editor(app, 0), "Einladung zum Parcours"), eventTarget:=Link(app.Html, "Speichern"))

            Assert.Equal("Einladung zum Parcours", Value("select betreff from web_mailtexte where nreintrag = 4"))
            ' Saving the subject leaves the body with its [Anrede] placeholder untouched.
            Assert.Contains("[Anrede]", Value("select inhalt from web_mailtexte where nreintrag = 4").ToString())
        Finally
            Sql("update web_mailtexte set betreff = @p0 where nreintrag = 4", old)
        End Try
    End Sub

    <Fact>
    Public Sub Admin_edits_an_option()
        Try
            Dim app = Admin("Administration/Optionen.aspx")
            ClickInRow(app, "Lehrpersonen (URL)", "Bearbeiten")

            app.Submit(Fields(Editor(app, 0), "http://schule.example/info"), eventTarget:=Link(app.Html, "Speichern"))

            ' The open row is option 17; its content gets the posted value.
            Assert.Equal("http://schule.example/info", Value("select inhalt from optionen where optionnr = 17"))
        Finally
            ' The option is set back to empty whether or not the assertions pass.
            Sql("update optionen set inhalt = '' where optionnr = 17")
        End Try
    End Sub

    <Fact>
    Public Sub Admin_adds_a_profession_and_a_school_building()
        ' Leftover rows of earlier runs are removed first, so the counts below can expect exactly
        ' one.
        Sql("delete from beruf where bezeichnung = 'Testberuf/in'")
        Sql("delete from schulhaus where bezeichnung = 'Schulhaus Test'")
        Dim app = Admin("Administration/Berufsverwaltung.aspx")
        app.Submit(Nothing, eventTarget:=Link(app.Html, "Neuer Eintrag"))
        ' In the profession insert form, editors 0, 1 and 2 map to bezeichnung, klassenr and
        ' lehrjahre, as the count below checks.
        app.Submit(Fields(Editor(app, 0), "Testberuf/in", Editor(app, 1), "3", Editor(app, 2), "4"), eventTarget:=Link(app.Html, "Einfügen"))
        app.Get("Administration/Schulhaus.aspx")
        app.Submit(Nothing, eventTarget:=Link(app.Html, "Neuer Eintrag"))
        app.Submit(Fields(Editor(app, 0), "Schulhaus Test"), eventTarget:=Link(app.Html, "Einfügen"))

        ' A new profession must come out active without any value for aktiv being posted.
        Assert.Equal(1, CInt(Value("select count(*) from beruf where bezeichnung = 'Testberuf/in' and klassenr = 3 and lehrjahre = 4 and aktiv = 1")))
        Assert.Equal(1, CInt(Value("select count(*) from schulhaus where bezeichnung = 'Schulhaus Test' and aktiv = 1")))
        ' A new WebApp has no login, so this is the teacher register as an anonymous visitor sees
        ' it. It lists the new building.
        Assert.Contains("Schulhaus Test", New WebApp().Get("Lehrer/LehrerRegister.aspx"))
        ClickInRow(app, "Schulhaus Test", "Bearbeiten")
        ' Posting the building's fourth editor empty and saving makes it inactive, and the
        ' register then leaves it out.
        ClickInRow(app, "Schulhaus Test", "Speichern", Fields(Editor(app, 3), ""))
        Assert.DoesNotContain("Schulhaus Test", New WebApp().Get("Lehrer/LehrerRegister.aspx"))
        Sql("delete from beruf where bezeichnung = 'Testberuf/in'")
        Sql("delete from schulhaus where bezeichnung = 'Schulhaus Test'")
    End Sub

    <Fact>
    Public Sub Admin_adds_a_user_who_can_log_in()
        Sql("delete from web_user where username = 'sekretariat'")
        Dim app = Admin("Administration/Userverwaltung.aspx")
        app.Submit(Nothing, eventTarget:=Link(app.Html, "Neuer Eintrag"))

        ' Editors 0 to 3 are the user name, password, mail and user type of the new user.
        app.Submit(Fields(Editor(app, 0), "sekretariat", Editor(app, 1), "geheim9", Editor(app, 2), "sek@schule.example", Editor(app, 3), "1"), eventTarget:=Link(app.Html, "Einfügen"))
        ' Logging out first ensures that the login below runs as the new user, not as admin.
        app.Get("Default.aspx?fnkt=Logout")
        app.Get("Default.aspx")
        app.Submit(Fields("txtBenutzername", "sekretariat", "txtPasswort", "geheim9"), "RadButton1")

        Assert.Contains("Angemeldet als sekretariat", app.Html)
        ' The new user's menu links the admin's data-cleanup page.
        Assert.Contains("Administration/DelData.aspx", app.Html)
        Sql("delete from web_user where username = 'sekretariat'")
    End Sub

    <Fact>
    Public Sub Admin_adds_a_menu_row_and_sees_it_in_the_menu()
        Sql("delete from web_menu where text = 'Testseite'")
        Dim app = Admin("Administration/WebMenu.aspx")
        app.Submit(Nothing, eventTarget:=Link(app.Html, "Neuer Eintrag"))

        ' Editor 3 is the target as an app-relative ~ path; editor 2 becomes the link's title.
        ' Editor 1 is left out.
        app.Submit(Fields(Editor(app, 0), "Testseite", Editor(app, 2), "Zum Testen", Editor(app, 3), "~/Template.aspx", Editor(app, 4), "103", Editor(app, 5), "neun", Editor(app, 6), "49"), eventTarget:=Link(app.Html, "Einfügen"))
        app.Get("Default.aspx")

        ' The menu renders the ~ path as a root-relative link with the given title and text.
        Assert.Contains("<a class=""rmLink"" href=""/Template.aspx"" title=""Zum Testen"">Testseite</a>", app.Html)
        Sql("delete from web_menu where text = 'Testseite'")
    End Sub

    <Fact>
    Public Sub Admin_defines_a_report_and_shows_it()
        Sql("delete from web_report where bezeichnung = 'Berufsliste'")
        Dim app = Admin("Administration/Report_Definition.aspx")
        app.Submit(Nothing, eventTarget:=Link(app.Html, "Neuer Eintrag"))

        ' The report's SQL selects profession 7. Running the report must therefore show that
        ' profession's name through the Berufe.frx layout.
        app.Submit(Fields(Editor(app, 0), "1", Editor(app, 1), "Berufsliste", Editor(app, 3), "SQL", Editor(app, 4), "select bezeichnung from beruf where berufnr = 7", Editor(app, 5), "Berufe.frx"), eventTarget:=Link(app.Html, "Einfügen"))
        ' The report page is opened by the id the insert gave the new definition.
        app.Get("Administration/Webreport.aspx?Reportnr=" & Value("select id from web_report where bezeichnung = 'Berufsliste'").ToString())

        Assert.Contains("Berufe.frx", app.Html)
        Assert.Contains("Informatiker/in", app.Html)
        Sql("delete from web_report where bezeichnung = 'Berufsliste'")
    End Sub

    <Fact>
    Public Sub Admin_uploads_a_report_file_and_defines_its_report()
        Dim name = "Upload" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".frx"
        Dim app = Admin("Administration/Report_Definition.aspx")

        ' The upload tuple gives the form field, the file name and the file text; btnUppload
        ' stores the file under Reporting.
        app.Submit(Nothing, "btnUppload", upload:=("FileUpload1", name, "<Report ReportInfo.Name=""Hochgeladen""/>"))
        app.Submit(Nothing, eventTarget:=Link(app.Html, "Neuer Eintrag"))
        ' Only the name and the file are set. The other columns take the page's defaults, checked
        ' below.
        app.Submit(Fields(Editor(app, 1), name, Editor(app, 5), name), eventTarget:=Link(app.Html, "Einfügen"))

        Assert.Equal("<Report ReportInfo.Name=""Hochgeladen""/>", File.ReadAllText(Path.Combine(Src, "Reporting", name)))
        ' concat_ws joins the columns with '|'. The expected string spells out the defaults:
        ' parent 0, not a folder, SQL type, the uploaded file, document -1 and active.
        Assert.Equal("0|f|SQL|" & name & "|-1|t", Value("select concat_ws('|', parentid, folder, sqltype, reportdatei, dokumentnr, aktiv) from web_report where bezeichnung = @p0", name))
        Sql("delete from web_report where bezeichnung = @p0", name)
        File.Delete(Path.Combine(Src, "Reporting", name))
    End Sub

    <Fact>
    Public Sub Admin_runs_an_SQL_query_and_sees_its_rows_or_its_error()
        Dim app = Admin("Administration/SQLQuery.aspx")

        ' A column that doesn't exist makes the query fail. The page shows the error text, which
        ' names the column, in Label1 instead of rows.
        app.Submit(Fields("RadTextBox1", "select gibtsnicht from beruf"), "RadButton1")
        Assert.Matches("<span id=""Label1""[^>]*>[^<]*gibtsnicht", app.Html)
        app.Submit(Fields("RadTextBox1", "select berufnr, bezeichnung from beruf where berufnr = 7"), "RadButton1")

        Assert.Contains("<td>Informatiker/in</td>", app.Html)
        ' After a good query Label1 is emptied again, so an old error doesn't stay on screen.
        Assert.Matches("<span id=""Label1""[^>]*></span>", app.Html)
    End Sub

    <Fact>
    Public Sub Admin_assigns_a_wish_to_a_free_place_by_hand()
        Company(9240, "Zzz Von Hand")
        Sql("insert into firmaberuf (firmaberufnr, firmanr, berufnr, zeitnr, anzahl, klassenr, aktiv) values (9240, 9240, 11, 3, 1, 3, 1)")
        Pupil(9240, 11)
        ' Class and pupil share the number 9240, so choosing the class also selects this pupil.
        Dim app = PupilPage(9240)
        ' Clicking row 0 of the wishes grid selects the pupil's only wish. The free-places grid
        ' then lists offers for its profession.
        app.Submit(Fields("RadGridSchuelerberuf", "0"), eventTarget:="RadGridSchuelerberuf", eventArgument:="RowClick$0")
        ' Only the HTML from the free-places grid on is searched, so a matching row in an earlier
        ' grid isn't taken.
        Dim free = app.Html.Substring(app.Html.IndexOf("id=""RadGridFreiePlaetze"""))
        Dim row = Regex.Match(free, "<tr data-index=""(\d+)""[^>]*>\s*<td>Zzz Von Hand<").Groups(1).Value

        ' Menu item 0 acts on the clicked free-place row (its data-index) and wish 0, assigning
        ' the wish to that place.
        app.Submit(Fields("radGridClickedRowIndex", row, "SchuelerBeruf", "0"), eventTarget:="RadMenu1", eventArgument:="0")

        Assert.Equal(9240, CInt(Value("select firmaberufnr from zuteilung where schuelerberufnr = 9240 and aktiv = 1")))
        Dim assigned = app.Html.Substring(app.Html.IndexOf("id=""RadGridZuteilung"""))
        ' The company must appear inside the assignments grid's own table, cut off at its first
        ' </table>.
        Assert.Contains("<td>Zzz Von Hand</td>", assigned.Substring(0, assigned.IndexOf("</table>")))
    End Sub

    <Fact>
    Public Sub Admin_finds_a_pupil_of_another_class_and_saves_him_unchanged()
        Pupil(9242, 11)
        Sql("update schueler set name = 'Zeller' where schuelernr = 9242") ' the search lists the first pupil as chosen
        Dim app = Admin("Administration/SchuelerAdmin.aspx")

        ' Choosing the pupil in the search box loads them even though no class was chosen first.
        app.Submit(Fields("RadComboBox2", "9242"), eventTarget:="RadComboBox2")
        Assert.Contains("value=""Zeller"" name=""txtname""", app.Html)
        ' Saving without any change must keep the name and the class number as they were.
        app.Submit(Nothing, "RadButton1")

        Assert.Equal("Zeller", Value("select name from schueler where schuelernr = 9242"))
        Assert.Equal(9242, CInt(Value("select klassenr from schueler where schuelernr = 9242")))

        Dim unselected = Admin("Administration/SchuelerAdmin.aspx")
        unselected.Submit(Fields("RadListBox1", ""), "RadButton1")   ' a list box with no selection posts no value
        ' Without a selected pupil, saving leads to the error dialog of type 1 instead of writing
        ' anything.
        Assert.Contains("Dialogbox.aspx?type=1", unselected.Html)
    End Sub

    <Fact>
    Public Sub A_wish_with_an_unknown_profession_number_is_refused()
        Pupil(9241, 11)
        Dim app = PupilPage(9241)

        ' No profession has number 999, so the wish is refused with the error dialog.
        app.Submit(Fields("txtBerufnr", "999"), "btnInsertBeruf")

        Assert.Contains("Dialogbox.aspx?type=1", app.Html)
        ' Only the wish inserted by Pupil remains; the refused one wasn't stored.
        Assert.Equal(1, CInt(Value("select count(*) from schuelerberuf where schuelernr = 9241")))
    End Sub

    ' --- rows and requests the tests start from ---

    Private Shared Function Admin(path As String) As WebApp
        ' Each call starts a new WebApp, so every test gets its own session, logged in as admin
        ' before the page is opened.
        Dim app As New WebApp()
        app.Get("Default.aspx")
        app.Submit(Fields("txtBenutzername", "admin", "txtPasswort", "admin"), "RadButton1")
        app.Get(path)
        Return app
    End Function

    ''' <summary>SchuelerAdmin with class nr chosen and its pupil nr selected.</summary>
    Private Shared Function PupilPage(nr As Integer) As WebApp
        Dim app = Admin("Administration/SchuelerAdmin.aspx")
        ' The combo box is the event target, so choosing the class posts back at once.
        app.Submit(Fields("RadComboBox1", nr.ToString()), eventTarget:="RadComboBox1")
        Return app
    End Function

    ''' <summary>An active company nr named name with user "firma&lt;nr&gt;" and its mail address.</summary>
    Private Shared Sub Company(nr As Integer, name As String)
        ' Deletes run from dependent rows to the company (assignments of its offers, offers,
        ' company, user), so leftovers of earlier runs don't block the inserts.
        Sql("delete from zuteilung where firmaberufnr in (select firmaberufnr from firmaberuf where firmanr = @p0)", nr)
        Sql("delete from firmaberuf where firmanr = @p0", nr)
        Sql("delete from firma where firmanr = @p0", nr)
        Sql("delete from web_user where username = @p0", "firma" & nr)
        ' The salutation, surname and the address built from nr are what the mail tests check in
        ' the sent mail.
        Sql("insert into firma (firmanr, namez1, anrede, name, vorname, ort, email, aktiv, aktuell) values (@p0, @p1, 'Herr', 'Muster', 'Hans', 'Aarau', @p2, 1, 1)",
            nr, name, "firma" & nr & "@muster.example")
        ' The password matches the one the module's Login posts, so this user can log in the same
        ' way.
        Sql("insert into web_user (username, passwort, usertype, provisorisch, firmanr, lehrernr, aktiv, verifystring, email) values (@p0, 'geheim1', 2, 0, @p1, 0, 1, '', '')",
            "firma" & nr, nr)
    End Sub

    ''' <summary>Class nr (level 2) with pupil nr and its first wish nr for profession beruf.</summary>
    Private Shared Sub Pupil(nr As Integer, beruf As Integer)
        ' Rows are removed from assignment to class. Class, pupil and wish all take nr as their
        ' own number, so each test needs a distinct nr.
        Sql("delete from zuteilung where schuelerberufnr = @p0", nr)
        Sql("delete from schuelerberuf where schuelerberufnr = @p0", nr)
        Sql("delete from schueler where schuelernr = @p0", nr)
        Sql("delete from klasse where klassenr = @p0", nr)
        Sql("insert into klasse (klassenr, bezeichnung, lehrernr, schulhausnr, klassentyp, aktiv) values (@p0, 'Admin-Klasse', 0, 1, 2, 1)", nr)
        ' Passing @p0 twice gives the pupil the number nr and places it in class nr, just created.
        Sql("insert into schueler (schuelernr, klassenr, klassentyp, name, vorname, aktiv) values (@p0, @p0, 2, 'Admin', 'Anna', 1)", nr)
        Sql("insert into schuelerberuf (schuelerberufnr, schuelernr, berufnr, prioritaet, aktiv) values (@p0, @p0, @p1, 1, 1)", nr, beruf)
    End Sub

    ''' <summary>The postback target of the link with this text.</summary>
    Private Shared Function Link(html As String, linkText As String) As String
        ' The match requires an empty postback argument, which is how the link buttons render.
        ' linkText goes into the pattern as it stands, so it must hold no regex special
        ' characters. If nothing matches, the result is "".
        Return Regex.Match(html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)""[^>]*>" & linkText & "<").Groups(1).Value
    End Function

    ''' <summary>Clicks the link in the grid row that shows rowText.</summary>
    Private Shared Sub ClickInRow(app As WebApp, rowText As String, linkText As String, Optional fields As Dictionary(Of String, String) = Nothing)
        ' Singleline lets .*? cross line breaks while still stopping at each row's own </tr>.
        ' First throws if no row shows rowText, and takes the first if several do.
        Dim row = Regex.Matches(app.Html, "<tr data-index.*?</tr>", RegexOptions.Singleline).
            Cast(Of Match)().First(Function(m) m.Value.Contains(rowText)).Value
        ' The link is looked up only in that row's HTML, so a link with the same text in another
        ' row isn't hit.
        app.Submit(fields, eventTarget:=Link(row, linkText))
    End Sub

    ''' <summary>The field name of the grid's k-th editor in its open edit or insert form.</summary>
    Private Shared Function Editor(app As WebApp, k As Integer) As String
        ' The closing quote in the pattern keeps k from matching a longer number: for k = 1, "ed1"
        ' matches but "ed10" does not. The first such editor in the page wins.
        Return Regex.Match(app.Html, "name=""(RadGrid1\$ctl\d+\$ed" & k & ")""").Groups(1).Value
    End Function

End Class
