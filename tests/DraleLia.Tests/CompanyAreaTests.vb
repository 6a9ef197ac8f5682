''' <summary>The company's jobs, driven over HTTP as a company user.</summary>
Public Class CompanyAreaTests
    ' The offer tab's controls sit in the third user control of Firmendaten1 (ctl04).
    Const Offer = "ctl04$"

    <Fact>
    Public Sub Company_confirms_its_entry_for_the_new_round()
        ' With current:=False the row has aktuell 0, so logging in sends the company to the
        ' confirmation page instead of its data.
        Company(9101, current:=False)
        Dim app = Login("firma9101")
        Assert.EndsWith("/Firmen/Firmenaktualisierung.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("bestätigen Sie, dass Sie wieder teilnehmen", app.Html)

        ' Confirming sets aktuell and moves the company on to its data page.
        app.Submit(Nothing, "RadButton1")

        Assert.EndsWith("/Firmen/Firmendaten1.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.True(Value("select aktuell from firma where firmanr = 9101") = True)
    End Sub

    <Fact>
    Public Sub Company_edits_its_data()
        Company(9102)
        Dim app = Login("firma9102")
        ' Login lands on the data page, which shows the name Company gave the row.
        Assert.Contains("value=""Muster 9102 AG""", app.Html)

        app.Submit(Fields("txtNameZ2", "Filiale Nord", "txtTelefon", "062 555 66 77"), "btnSave")

        ' A successful save moves on to the next tab.
        Assert.Equal("?Tab=2", app.Url.Query)
        Assert.Equal("Filiale Nord", Value("select namez2 from firma where firmanr = 9102"))
        Assert.Equal("062 555 66 77", Value("select tel from firma where firmanr = 9102"))
    End Sub

    <Fact>
    Public Sub Company_data_without_the_company_name_are_not_saved()
        Company(9108)
        Dim app = Login("firma9108")

        ' An empty company name refuses the whole save, so the changed town is not stored either.
        app.Submit(Fields("txtNameZ1", "", "txtOrt", "Baden"), "btnSave")

        Assert.Contains("Firmenname fehlt", app.Html)
        Assert.Equal("Muster 9108 AG", Value("select namez1 from firma where firmanr = 9108"))
        Assert.Equal("Aarau", Value("select ort from firma where firmanr = 9108"))
    End Sub

    <Fact>
    Public Sub Company_enters_a_contact_with_every_field_and_a_valid_mail_address()
        Company(9109, contact:=False)
        Dim app = Login("firma9109")
        app.Get("Firmen/Firmendaten1.aspx?Tab=2")
        ' ctl03 is the contacts grid's user control; this postback opens its insert form.
        app.Submit(Nothing, eventTarget:="ctl03$RadGrid1$ctl01$ctl00") ' new record
        Dim contact = Fields("ed0", "Herr", "ed1", "Neu", "ed2", "Nico", "ed3", "062 3", "ed4", "nico-muster", "ctl03$RadGrid1$ctl03$ed5", "on") ' the check box is named in full: unticked, it isn't in the form
        Const Insert = "ctl03$RadGrid1$ctl03$ctl01"

        app.Submit(contact, eventTarget:=Insert)
        ' The mail check runs first: an address without @ is refused.
        Assert.Contains("Die eingegebene E-Mail-Adresse ist ungültig.", app.Html)
        contact("ed4") = "nico@muster.example"
        ' A single space counts as an empty field, so the all-fields check fires once the mail is
        ' valid.
        contact("ed3") = " "
        app.Submit(contact, eventTarget:=Insert)
        Assert.Contains("Es sind zwinged alle Felder zu befüllen.", app.Html)
        ' Neither refused try stored a row.
        Assert.Equal(0, CInt(Value("select count(*) from ansprechpartner where firmanr = 9109")))
        contact("ed3") = "062 3"
        app.Submit(contact, eventTarget:=Insert)

        Assert.Contains("<td>nico@muster.example</td>", app.Html)
        Assert.Equal(1, CInt(Value("select count(*) from ansprechpartner where firmanr = 9109 and anrede = 'Herr' and name = 'Neu' and vorname = 'Nico' and tel = '062 3' and email = 'nico@muster.example' and aktiv = 1")))
    End Sub

    <Fact>
    Public Sub Company_adds_an_offer()
        Company(9103)
        ' Company inserted one contact for this company, and its number is posted as the offer's
        ' contact.
        Dim contact = Value("select ansprechpartnernr from ansprechpartner where firmanr = 9103")
        Dim app = Login("firma9103")
        app.Get("Firmen/Firmendaten1.aspx?Tab=3")

        ' The list boxes give profession 7, the contact and zeitnr 3; the combo boxes give 2
        ' places and klassenr 3. The count below checks each of these mappings.
        app.Submit(Fields("RadListBox1", "7", "RadListBox2", contact.ToString(), "RadListBox3", "3", "RadComboBox1", "2", "RadComboboxKlasse", "3"), Offer & "RadButton1")

        Assert.Equal(1, CInt(Value("select count(*) from firmaberuf where firmanr = 9103 and berufnr = 7 and zeitnr = 3 and anzahl = 2 and klassenr = 3 and ansprechpartnernr = @p0 and aktiv = 1", contact)))
    End Sub

    <Fact>
    Public Sub Company_describes_and_withdraws_an_offer()
        Company(9110)
        Sql("insert into firmaberuf (firmaberufnr, firmanr, berufnr, ansprechpartnernr, zeitnr, anzahl, klassenr) values (9110, 9110, 12, 0, 2, 4, 2)")
        Dim app = Login("firma9110")
        app.Get("Firmen/Firmendaten1.aspx?Tab=3")
        Assert.DoesNotContain("Zugeteilt", app.Html) ' the admin's column

        ' ctl02 is the grid's first data row; its ctl00 link opens editing and its ctl01 link
        ' deletes. The open edit form then takes ctl03.
        app.Submit(Nothing, eventTarget:=Offer & "RadGrid1$ctl02$ctl00") ' edit
        app.Submit(Fields("ed0", "Arbeitskleider mitbringen", "ed1", "Werkhalle 2"), eventTarget:=Offer & "RadGrid1$ctl03$ctl01")
        ' ed1 goes to the location note and ed0 to the note for pupils.
        Assert.Equal("Werkhalle 2", Value("select standortbemerkung from firmaberuf where firmaberufnr = 9110"))
        Assert.Equal("Arbeitskleider mitbringen", Value("select schuelerbemerkung from firmaberuf where firmaberufnr = 9110"))
        app.Submit(Nothing, eventTarget:=Offer & "RadGrid1$ctl02$ctl01") ' delete

        ' After the delete the offer no longer counts as active.
        Assert.False(Value("select aktiv from firmaberuf where firmaberufnr = 9110") = True)
        ' Profession 12's name is gone from the grid too.
        Assert.DoesNotContain("<td>Zeichner/in</td>", app.Html)
    End Sub

    <Fact>
    Public Sub An_offer_needs_a_number_of_places_and_a_contact()
        Company(9104, contact:=False)
        Dim app = Login("firma9104")
        app.Get("Firmen/Firmendaten1.aspx?Tab=3")

        ' Zero places is refused first. With places given, the missing contact is refused next,
        ' since this company has none.
        app.Submit(Fields("RadComboBox1", "0"), Offer & "RadButton1")
        Assert.Contains("Bitte die Anzahl Plätze angeben.", app.Html)
        app.Submit(Fields("RadComboBox1", "2"), Offer & "RadButton1")
        Assert.Contains("mind. einen Ansprechpartner", app.Html)

        Assert.Equal(0, CInt(Value("select count(*) from firmaberuf where firmanr = 9104")))
    End Sub

    <Fact>
    Public Sub Company_asks_for_a_missing_profession()
        Company(9105)
        Dim app = Login("firma9105")
        app.Get("Firmen/Firmendaten1.aspx?Tab=3")
        app.Submit(Nothing, Offer & "RadButton4")
        ' RadButton4 leads to the request page for a profession not yet listed.
        Assert.EndsWith("/UserControls/Berufsanfrage1.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Dim since = DateTime.UtcNow.AddSeconds(-1)

        app.Submit(Fields("RadTextBox1", "Drohnenpilot/in 9105"), "RadButton1")

        Assert.Contains("erfolgreich übermittelt", app.Html)
        ' Only the mail whose body names the requested profession is taken. It must go to the
        ' admin and name the company.
        Dim mail = MailsSince(since).Single(Function(m) MailBody(m).Contains("Drohnenpilot/in 9105"))
        Assert.Contains("To: admin@berufsparcours.example", mail)
        Assert.Contains("Muster 9105 AG", MailBody(mail))
    End Sub

    <Fact>
    Public Sub A_profession_that_exists_is_not_requested()
        Company(9106)
        Dim app = Login("firma9106")
        Dim since = DateTime.UtcNow.AddSeconds(-1)

        ' Both request pages refuse a name that already exists in the profession list.
        app.Get("UserControls/Berufsanfrage1.aspx")
        app.Submit(Fields("RadTextBox1", "Informatiker/in"), "RadButton1")
        Assert.Contains("bereits vorhanden", app.Html)
        app.Get("UserControls/Berufsanfrage.aspx")
        app.Submit(Fields("RadTextBox1", "Informatiker/in"), "RadButton1")
        Assert.Contains("bereits vorhanden", app.Html)

        ' A refused request sends no mail.
        Assert.DoesNotContain(MailsSince(since), Function(m) MailBody(m).Contains("Informatiker/in"))
    End Sub

    <Fact>
    Public Sub Company_prints_its_offer_report()
        Company(9107)
        Sql("insert into firmaberuf (firmaberufnr, firmanr, berufnr, ansprechpartnernr, zeitnr, anzahl, klassenr) values (9107, 9107, 12, 0, 2, 4, 2)")
        Dim app = Login("firma9107")
        app.Get("Firmen/Firmendaten1.aspx?Tab=3")

        ' RadButton6 opens the company's report page, which lists its offers.
        app.Submit(Nothing, Offer & "RadButton6")

        Assert.EndsWith("/Firmen/FirmenReport.aspx", app.Url.AbsolutePath, StringComparison.OrdinalIgnoreCase)
        Assert.Contains("Firmenreport.frx", app.Html)
        Assert.Contains("<td>Muster 9107 AG</td>", app.Html)
        Assert.Contains("<td>Zeichner/in</td>", app.Html)
        Assert.Contains("<td>Berufsparcours</td>", app.Html)
    End Sub
End Class
