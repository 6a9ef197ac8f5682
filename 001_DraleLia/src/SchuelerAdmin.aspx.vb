Imports Telerik.Web.UI
Public Class SchuelerAdmin
    Inherits System.Web.UI.Page

    Private Sub Schueler_InitComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitComplete
    End Sub
    ''' <summary>
    ''' Runs the first-request setup only when the page is not a postback: it turns on admin mode
    ''' and, if the query string carries a student number, loads that student. On every request,
    ''' postbacks included, it refreshes the teacher name and the assignment grids and makes
    ''' btnInsertBeruf the Enter-key default. The windows are cleared here because event handlers
    ''' run after Load, so a dialog added by Showmessage in a handler survives only for the response
    ''' that added it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            chkAlleSchuler.Checked = False
            chkAlleSchuler.Visible = False
            Session("Admin") = "True"
            If Session("Admin") = "True" Then
                Session("Lehrer") = 0
                Load_Admin()
            Else
                Session("Lehrer") = 1
            End If
            ' The query value goes to selectentry and refresh_data, which take an Integer, so a
            ' non-numeric value throws during conversion.
            If Not Request.QueryString("Schuelernr") = "" Then
                ' The box is checked before Refresh_RadListBox1 so the list uses the query without
                ' the class filter, and the student appears even when their class differs from
                ' RadComboBox1.
                chkAlleSchuler.Checked = True
                Refresh_RadListBox1()
                Call selectentry(Request.QueryString("Schuelernr"))
                Call refresh_data(Request.QueryString("Schuelernr"))
            End If
        End If
        Get_Lehrername()
        update_zugeteilt()
        Me.Form.DefaultButton = btnInsertBeruf.UniqueID
        RadWindowManager1.Windows.Clear()
    End Sub
    ''' <summary>
    ''' Looks up the job of the row selected in RadGridSchuelerberuf, stores its number in
    ''' Session("Berufnr"), then rebinds both grids. Any failure skips the rebinds and is swallowed,
    ''' so the grids keep their previous data. Failures include no selected row, where
    ''' SelectedValue.ToString throws, or an empty result at Rows(0).
    ''' </summary>
    Sub update_zugeteilt()
        Try
            Dim fu As New clsDatahandling
            Dim datasetZuteilung As New DataSet
            datasetZuteilung = fu.Get_Tabledata("SELECT dbo.SchuelerBeruf.BerufNr, dbo.Beruf.Bezeichnung FROM dbo.SchuelerBeruf INNER JOIN dbo.Beruf ON dbo.SchuelerBeruf.BerufNr = dbo.Beruf.Berufnr where schuelerberufnr=" & RadGridSchuelerberuf.SelectedValue.ToString, False, True)
            Session("Berufnr") = datasetZuteilung.Tables(0).Rows(0).Item(0)
            RadGridZugeteilt.DataBind()
            RadGridFreiePlaetze.DataBind()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets SqlDataSource1 to active classes only before rebinding the class combos, so the rebinds
    ''' pick up the changed query.
    ''' </summary>
    Protected Sub Load_Admin()

        SqlDataSource1.SelectCommand = "SELECT [KlasseNr], [Bezeichnung] FROM [Klasse] WHERE aktiv=1"
        chkAlleSchuler.Visible = True

        RadComboBox1.DataBind()
        cbklasse.DataBind()
    End Sub
    ''' <summary>
    ''' Rebinds the student list for the new class and loads its first student. When the class has
    ''' no students, these steps throw and the catch empties the edit fields instead.
    ''' </summary>
    Protected Sub RadComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles RadComboBox1.SelectedIndexChanged
        RadListBox1.DataBind()
        Try
            RadListBox1.SelectedIndex = 0
            Call refresh_data(RadListBox1.SelectedValue)
        Catch ex As Exception
            txtname.Text = ""
            txtvorname.Text = ""
            txtBemerkung.Text = ""
        End Try
        Get_Lehrername()
    End Sub
    ''' <summary>
    ''' Fills RadTextBox1 with "Name Vorname" of the teacher of the class in RadComboBox1. An empty
    ''' selection fails the Integer conversion, and a class without a matching teacher fails at
    ''' Rows(0); both leave the box blank.
    ''' </summary>
    Private Sub Get_Lehrername()
        Try
            Dim fu As New clsDatahandling
            Dim KlasseNr As Integer = RadComboBox1.SelectedValue
            Dim datasetProjekt As New DataSet
            datasetProjekt = fu.Get_Tabledata("SELECT dbo.web_Lehrer.Name+' '+dbo.web_Lehrer.Vorname as Lehrername FROM dbo.Klasse INNER JOIN  dbo.web_Lehrer ON dbo.Klasse.Lehrernr = dbo.web_Lehrer.LehrerNr WHERE dbo.Klasse.KlasseNr = " & KlasseNr.ToString, False, True)
            RadTextBox1.Text = datasetProjekt.Tables(0).Rows(0).Item(0)
        Catch ex As Exception
            RadTextBox1.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Copies one student row into the edit fields, rebinds the job grid and highlights the student
    ''' in the list. There is no catch, so an unknown number throws at Rows(0) and callers must
    ''' handle it. Name and vorname are assigned directly, so a DBNull there throws, while bemerkung
    ''' uses ToString and turns DBNull into "".
    ''' </summary>
    Private Sub refresh_data(ByVal schuelernr As Integer)
        Dim fu As New clsDatahandling
        Dim datasetSchueler As New DataSet
        datasetSchueler = fu.Get_Tabledata("select * from schueler where schuelernr=" & schuelernr.ToString, False, True)
        txtname.Text = datasetSchueler.Tables(0).Rows(0).Item("name")
        txtvorname.Text = datasetSchueler.Tables(0).Rows(0).Item("vorname")
        txtBemerkung.Text = datasetSchueler.Tables(0).Rows(0).Item("bemerkung").ToString
        chkaktiv.Checked = IIf(datasetSchueler.Tables(0).Rows(0).Item("aktiv") = True, True, False)
        cbklasse.SelectedValue = datasetSchueler.Tables(0).Rows(0).Item("Klassenr")
        cbKlassentyp.SelectedValue = datasetSchueler.Tables(0).Rows(0).Item("klassentyp")
        RadGridSchuelerberuf.DataBind()
        Call selectentry(schuelernr)
        txtname.Focus()
    End Sub
    ''' <summary>
    ''' Saves each field with its own UpdateTable call keyed by the selected schuelernr. The fourth
    ''' argument is True for the text columns and False for the numeric ones. Aktiv is written as 1
    ''' or 0.
    ''' </summary>
    Protected Sub RadButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadButton1.Click
        If RadListBox1.SelectedValue = "" Then
            Call Showmessage(1, "- Es wurde kein Schüler ausgewählt")
            Exit Sub
        End If
        Dim schuelernr As Integer = RadListBox1.SelectedValue
        Dim fu As New clsDatahandling
        fu.UpdateTable("schueler", "Name", txtname.Text, True, "schuelernr", RadListBox1.SelectedValue)
        fu.UpdateTable("schueler", "VorName", txtvorname.Text, True, "schuelernr", RadListBox1.SelectedValue)

        fu.UpdateTable("schueler", "bemerkung", txtBemerkung.Text, True, "schuelernr", RadListBox1.SelectedValue)

        If chkaktiv.Checked = True Then
            fu.UpdateTable("schueler", "Aktiv", 1, False, "schuelernr", RadListBox1.SelectedValue)
        Else
            fu.UpdateTable("schueler", "Aktiv", 0, False, "schuelernr", RadListBox1.SelectedValue)

        End If
        fu.UpdateTable("schueler", "klassenr", cbklasse.SelectedValue, False, "schuelernr", RadListBox1.SelectedValue)
        fu.UpdateTable("schueler", "klassentyp", cbKlassentyp.SelectedValue, False, "schuelernr", RadListBox1.SelectedValue)

        ' The list is rebuilt first, so a student who was just made inactive or moved to another
        ' class drops out of it. refresh_data still reads that student by number, and selectentry
        ' then falls back to the first entry. If refresh_data throws, the inner fallback loads the
        ' first listed student, and any further failure is ignored.
        Refresh_RadListBox1()
        Try
            refresh_data(schuelernr)
        Catch ex As Exception
            Try
                RadListBox1.SelectedIndex = 0
                Call refresh_data(RadListBox1.SelectedValue)
            Catch ex2 As Exception
            End Try
        End Try

    End Sub
    Private Sub RadListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadListBox1.SelectedIndexChanged
        Call refresh_data(RadListBox1.SelectedValue.ToString)

    End Sub
    ''' <summary>
    ''' Adds a job wish for the selected student, but only after Validate_Form returns an empty
    ''' string. The job comes from txtBerufnr when filled, mapped onto cbBeruf, otherwise from
    ''' cbBeruf's own selection. An empty Schuelerberuf record is created first, then student, job
    ''' and priority are written into it by its new number.
    ''' </summary>
    Protected Sub btnInsertBeruf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsertBeruf.Click
        Dim meldung As String = ""
        meldung = Validate_Form()
        If Not meldung = "" Then
            Call Showmessage(1, meldung)
            Exit Sub
        End If
        Dim fu As New clsDatahandling
        Try
            If Not txtBerufnr.Text = "" Then
                cbBeruf.SelectedValue = txtBerufnr.Text
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Dim newrecordnr As Integer = fu.Insert_new_record("Schuelerberuf", "Schuelerberufnr")
        Dim newpriority As Integer = fu.Get_Last_Schulerberuf_Priority_By_Schuler(RadListBox1.SelectedValue)
        fu.UpdateTable("Schuelerberuf", "Schuelernr", RadListBox1.SelectedValue, False, "Schuelerberufnr", newrecordnr)
        fu.UpdateTable("Schuelerberuf", "Berufnr", cbBeruf.SelectedValue, False, "Schuelerberufnr", newrecordnr)
        fu.UpdateTable("Schuelerberuf", "Prioritaet", newpriority, False, "Schuelerberufnr", newrecordnr)
        ' Clearing and refocusing the number box readies it for the next typed job number.
        If Not txtBerufnr.Text = "" Then
            txtBerufnr.Text = ""
            txtBerufnr.Focus()
        End If
        RadGridSchuelerberuf.DataBind()
    End Sub
    ''' <summary>
    ''' Builds one message from all failed checks, joined by "&lt;br/&gt;" and prefixed by a
    ''' heading; an empty result means valid. For example, no selected student plus an unknown job
    ''' number gives "Folgende Fehler sind vorhanden:&lt;br/&gt;- Es wurde kein Schüler
    ''' ausgewählt&lt;br/&gt;- Die eingegebene Berufsnummer ist ungültig".
    ''' </summary>
    Private Function Validate_Form() As String
        Dim Meldung As String = ""
        If RadListBox1.SelectedValue Is DBNull.Value = True Then
            If Not Meldung = "" Then
                Meldung = Meldung & "<br/>"
            End If
            Meldung = Meldung & "- Es wurde kein Schüler ausgewählt"

        End If
        If RadListBox1.SelectedValue = "" Then
            If Not Meldung = "" Then
                Meldung = Meldung & "<br/>"
            End If
            Meldung = Meldung & "- Es wurde kein Schüler ausgewählt"
        End If
        Try
            ' Validity is tested by assigning the typed number to cbBeruf and reading it back. A
            ' value with no matching item either leaves a different selection or throws, and both
            ' cases add the same message. As a side effect, cbBeruf's selection changes.
            If Not txtBerufnr.Text = "" Then
                cbBeruf.SelectedValue = txtBerufnr.Text
                If Not cbBeruf.SelectedValue = txtBerufnr.Text Then
                    If Not Meldung = "" Then
                        Meldung = Meldung & "<br/>"
                    End If
                    Meldung = Meldung & "- Die eingegebene Berufsnummer ist ungültig"

                End If
            End If
        Catch ex As Exception
            If Not Meldung = "" Then
                Meldung = Meldung & "<br/>"
            End If
            Meldung = Meldung & "- Die eingegebene Berufsnummer ist ungültig"
        End Try
        If Not Meldung = "" Then
            Meldung = "Folgende Fehler sind vorhanden:<br/>" & Meldung
        End If
        Return Meldung
    End Function
    ''' <summary>
    ''' Creates a student in the class chosen in RadComboBox1 with the selected class type. A result
    ''' below 0 is treated as failure and leaves the page unchanged.
    ''' </summary>
    Protected Sub RadButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnneuerschueler.Click
        Dim fu As New clsDatahandling
        Dim schuelernr As Integer = fu.Insert_Schueler(RadComboBox1.SelectedValue, cbKlassentyp.SelectedValue)
        If schuelernr > -1 Then
            RadListBox1.DataBind()
            refresh_data(schuelernr)
        End If
    End Sub
    ''' <summary>
    ''' Clears every selection, then selects each item whose value equals nr, with VB converting the
    ''' item's string value for the comparison. If nothing matches, for example nr 42 not in the
    ''' current class, the first item is selected; on an empty list that assignment throws.
    ''' </summary>
    Protected Sub selectentry(ByVal nr As Integer)
        Dim btr As Boolean = False
        For Each RadListBoxItem As Telerik.Web.UI.RadListBoxItem In RadListBox1.Items
            RadListBoxItem.Selected = False
        Next

        For Each RadListBoxItem As Telerik.Web.UI.RadListBoxItem In RadListBox1.Items
            If RadListBoxItem.Value = nr Then
                RadListBoxItem.Selected = True
                btr = True
            End If
        Next
        If btr = False Then
            RadListBox1.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Hands the text to Dialogbox.aspx through Session("ErrorMessage") and the type through the
    ''' query string, in a popup that opens on page load. Clearing the manager first keeps at most
    ''' one dialog per response.
    ''' </summary>
    Private Sub Showmessage(ByVal typ As Integer, ByVal meldung As String)
        Dim radWindow2 As New RadWindow
        Session("ErrorMessage") = meldung
        radWindow2.NavigateUrl = "~/UserControls/Dialogbox.aspx?type=" & typ.ToString
        radWindow2.ID = "RadWindow2"
        radWindow2.Skin = "Default"
        radWindow2.VisibleOnPageLoad = True
        radWindow2.AutoSize = True
        RadWindowManager1.Windows.Clear()
        RadWindowManager1.Windows.Add(radWindow2)
    End Sub
    Protected Sub chkAlleSchuler_CheckedChanged(sender As Object, e As EventArgs) Handles chkAlleSchuler.CheckedChanged
        Refresh_RadListBox1()
    End Sub
    Protected Sub Refresh_RadListBox1()
        If chkAlleSchuler.Checked Then
            SqlDataSource2.SelectCommand = "select Schuelernr, name+' '+vorname as Schuelername from schueler where aktiv=1  order by name, vorname"
        Else
            SqlDataSource2.SelectCommand = "select Schuelernr, name+' '+vorname as Schuelername from schueler where aktiv=1 and klassenr=@klassenr order by name, vorname"
        End If
        RadListBox1.DataBind()
    End Sub
    ''' <summary>
    ''' Row indexes come from two posted form fields. SchuelerBeruf picks the row in
    ''' RadGridSchuelerberuf and radGridClickedRowIndex picks the row in RadGridFreiePlaetze. A
    ''' missing field converts to 0, the first row. Only the "Zuteilen" item acts, and any error,
    ''' such as an index past the grid's rows, is swallowed.
    ''' </summary>
    Protected Sub RadMenu1_ItemClick(sender As Object, e As Telerik.Web.UI.RadMenuEventArgs) Handles RadMenu1.ItemClick
        Try
            Dim indexzugeteilt As Int32 = System.Convert.ToInt32(Request.Form("radGridClickedRowIndex"))
            Dim indexfrei As Int32 = System.Convert.ToInt32(Request.Form("SchuelerBeruf"))
            Dim toolTip As String = e.Item.Text
            Select Case toolTip
                Case "Zuteilen"
                    Dim SchuelerBerufnr As Integer = RadGridSchuelerberuf.MasterTableView.DataKeyValues(indexfrei).Item("SchuelerBerufNr")
                    Dim FirmaBerufnr As Integer = RadGridFreiePlaetze.MasterTableView.DataKeyValues(indexzugeteilt).Item("FirmaBerufNr")
                    Dim fu As New clsDatahandling
                    fu.Insert_Zuteilung(SchuelerBerufnr, FirmaBerufnr, Session("Userid"))
                    RadGridZuteilung.DataBind()
                    RadGridFreiePlaetze.DataBind()
            End Select
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Both grids are rebound so the freed place and the removed assignment show right after the
    ''' delete.
    ''' </summary>
    Private Sub RadGridZuteilung_ItemDeleted(sender As Object, e As GridDeletedEventArgs) Handles RadGridZuteilung.ItemDeleted
        RadGridFreiePlaetze.DataBind()
        RadGridZugeteilt.DataBind()
    End Sub
    ''' <summary>
    ''' Choosing from the combo clears the typed number, so btnInsertBeruf_Click uses the combo's
    ''' choice instead of overwriting it from txtBerufnr.
    ''' </summary>
    Protected Sub cbBeruf_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles cbBeruf.SelectedIndexChanged
        txtBerufnr.Text = ""
    End Sub
    ''' <summary>
    ''' Checks chkAlleSchuler before refreshing, so the chosen student is in the list whatever class
    ''' RadComboBox1 shows.
    ''' </summary>
    Protected Sub RadComboBox2_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles RadComboBox2.SelectedIndexChanged
        chkAlleSchuler.Checked = True
        Refresh_RadListBox1()
        Call selectentry(RadComboBox2.SelectedValue)
        Call refresh_data(RadComboBox2.SelectedValue)
    End Sub
End Class
