' Maintains the pupils of a school class and the jobs assigned to them. RadComboBox1 picks the
' class, RadListBox1 lists its active pupils, and selecting one loads the edit fields and the
' RadGridSchuelerberuf assignment grid. Saving writes each column separately through
' clsDatahandling.UpdateTable, then rebinds the list and reloads the record. Delete and rename are
' confirmed through RadConfirm dialogs, and RadAjaxManager1_AjaxRequest handles the arguments
' "ok", "save" and "neu". After each change the class and pupil status labels are recomputed, and
' cbKlassentyp is locked whenever the grid shows assignments.
Imports System.Data
Imports Telerik.Web.UI
Imports System.Web.Configuration
Imports System.Drawing
Imports System.Web.UI.WebControls

Public Class Schueler
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Counts the list items colored red during RadListBox1_ItemDataBound; as a page field it
    ''' starts again at 0 on every request.
    ''' </summary>
    Dim schuelerstatus1 As Integer = 0

    Private Sub Schueler_InitComplete(sender As Object, e As System.EventArgs) Handles Me.InitComplete
    End Sub

    ''' <summary>
    ''' Runs on every request. The "all pupils" checkbox is only reset and hidden on the first
    ''' request, and Load_Admin shows it again for admins.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then
            chkAlleSchuler.Checked = False
            chkAlleSchuler.Visible = False
        End If
        ' Session("Admin") is compared with the string "True"; any other value, or a missing
        ' entry, keeps the non-admin setup.
        If Session("Admin") = "True" Then
            Load_Admin()
        Else
        End If
        lblklassestatus.Text = ""
        Form.DefaultButton = btnInsertBeruf.UniqueID
        ' Empties the window manager so that only dialogs added during this request are shown.
        RadWindowManager1.Windows.Clear()

        ' With no pupils listed there is nothing to edit, so the edit fields, the save and delete
        ' buttons, the job panel and the grid are all disabled.
        If RadListBox1.Items.Count < 1 Then
            txtname.Enabled = False
            txtvorname.Enabled = False
            txtBemerkung.Enabled = False
            RadButton3.Enabled = False
            RadButton1.Enabled = False
            Panel3.Enabled = False
            RadGridSchuelerberuf.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' For admins, SqlDataSource1 offers every active class, and the checkbox for listing all
    ''' pupils becomes usable.
    ''' </summary>
    Protected Sub Load_Admin()
        SqlDataSource1.SelectCommand = "SELECT [KlasseNr], [Bezeichnung] FROM [Klasse] WHERE aktiv=1"
        chkAlleSchuler.Visible = True
    End Sub

    ''' <summary>
    ''' Rebinds the pupil list for the new class and loads the first pupil. If the list is empty,
    ''' setting index 0 or loading the record throws; the catch then blanks the text fields. The
    ''' class status is updated on both paths.
    ''' </summary>
    Protected Sub RadComboBox1_SelectedIndexChanged(sender As Object, e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles RadComboBox1.SelectedIndexChanged
        RadListBox1.DataBind()
        Try
            RadListBox1.SelectedIndex = 0
            refresh_data(RadListBox1.SelectedValue)
            Update_Klassen_Status()
        Catch ex As Exception
            txtname.Text = ""
            txtvorname.Text = ""
            txtBemerkung.Text = ""
            Update_Klassen_Status()
        End Try

    End Sub

    ''' <summary>
    ''' Loads one schueler row by number into the edit controls. Rows(0) is read directly, so a
    ''' number without a row throws, and callers catch that. Only bemerkung goes through ToString,
    ''' which turns DBNull into an empty string.
    ''' </summary>
    Private Sub refresh_data(ByVal schuelernr As Integer)
        Dim db As New clsDatahandling
        Dim ds As New DataSet
        ds = db.Get_Tabledata("select * from schueler where schuelernr=" + schuelernr.ToString, False, True)
        txtname.Text = ds.Tables(0).Rows(0)("name")
        txtvorname.Text = ds.Tables(0).Rows(0)("vorname")
        txtBemerkung.Text = ds.Tables(0).Rows(0)("bemerkung").ToString
        chkaktiv.Checked = ds.Tables(0).Rows(0)("aktiv") = True
        cbklasse.SelectedValue = ds.Tables(0).Rows(0)("Klassenr")
        cbKlassentyp.SelectedValue = ds.Tables(0).Rows(0)("klassentyp")
        ' The assignment grid is rebound for this pupil, and the level combo is locked once it has
        ' rows. For example, one assigned job disables cbKlassentyp.
        RadGridSchuelerberuf.DataBind()
        If RadGridSchuelerberuf.MasterTableView.Items.Count > 0 Then
            cbKlassentyp.Enabled = False
        Else
            cbKlassentyp.Enabled = True
        End If
        ' Keeps the list selection in step with the pupil just loaded, falling back to the first
        ' item.
        selectentry(schuelernr)
        txtname.Focus()
        txtname.Enabled = True
        txtvorname.Enabled = True
        txtBemerkung.Enabled = True
        RadButton3.Enabled = True
        RadButton1.Enabled = True
    End Sub

    ''' <summary>
    ''' Saves the edited pupil. Both names are required only while the pupil is active, so an
    ''' inactive pupil can be saved with blank names.
    ''' </summary>
    Protected Sub RadButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadButton1.Click
        If (Trim(txtname.Text) = "" Or Trim(txtvorname.Text) = "") And chkaktiv.Checked Then
            Call Show_Message(1, "Name und Vorname vom Schüler sind zwingend zu erfassen")
        Else
            Dim ds As New DataSet
            Dim db As New clsDatahandling
            Dim schuelernr As Integer = CInt(RadListBox1.SelectedValue)
            ' While the pupil has active job assignments, the stored klassentyp must equal the
            ' combo value. For example, stored 2 against a selected 3 with one active assignment
            ' shows an error and saves nothing.
            ds = db.Get_Tabledata("Select * from schuelerberuf where aktiv=1 and schuelernr=" + schuelernr.ToString, False, True)
            If ds.Tables(0).Rows.Count > 0 Then
                ds.Tables.Clear()
                ds = db.Get_Tabledata("Select klassentyp from schueler where schuelernr=" + schuelernr.ToString, False, True)
                If ds.Tables(0).Rows(0).Item(0) <> cbKlassentyp.SelectedValue Then
                    Call Show_Message(1, "Die Stufe kann nicht angepasst werden, sofern Berufe dem Schüler zugeordnet sind.")
                    Exit Sub
                End If
            End If
            Dim schuelername As String = RadListBox1.SelectedItem.Text
            Dim nameneu As String = Trim(txtname.Text) + " " + Trim(txtvorname.Text)
            ' The list text is name+' '+vorname from SqlDataSource2, so a mismatch means the name
            ' was edited. A stored "Meier " with vorname "Hans" lists as "Meier  Hans" and also
            ' differs from the trimmed "Meier Hans". The placeholder entry saves directly;
            ' otherwise a type 4 confirm is shown and the save is left to AjaxRequest.
            If nameneu <> schuelername And Trim(schuelername) <> "*** Neuer Schüler" Then
                Call Show_Message(4, "Der Schülername wurde angepasst. Neuer Schüler erfassen (OK) oder sollen die Daten gespeichert werden (cancel)")
            Else
                Call save_schueler()
            End If
            ' Runs whether the save happened now or was deferred to the dialog.
            Update_Schueler_Status()
            Panel3.Enabled = True
            RadGridSchuelerberuf.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the edit fields to the selected pupil one column per UpdateTable call, passing True
    ''' with the text columns and False with the numeric ones. The list is then rebound and the
    ''' pupil reloaded. If reloading throws, the first list entry is tried, and if that also throws
    ''' the fields are left as they are.
    ''' </summary>
    Public Sub save_schueler()
        ' Needs a selected pupil; the list's string value is converted to Integer here.
        Dim idtemp As Integer = RadListBox1.SelectedValue
        Dim db As New clsDatahandling
        db.UpdateTable("schueler", "Name", txtname.Text, True, "schuelernr", idtemp)
        db.UpdateTable("schueler", "VorName", txtvorname.Text, True, "schuelernr", idtemp)
        db.UpdateTable("schueler", "bemerkung", txtBemerkung.Text, True, "schuelernr", idtemp)
        If chkaktiv.Checked Then
            db.UpdateTable("schueler", "Aktiv", 1, False, "schuelernr", idtemp)
        Else
            db.UpdateTable("schueler", "Aktiv", 0, False, "schuelernr", idtemp)
        End If
        db.UpdateTable("schueler", "klassenr", CInt(cbklasse.SelectedValue), False, "schuelernr", idtemp)
        db.UpdateTable("schueler", "klassentyp", CInt(cbKlassentyp.SelectedValue), False, "schuelernr", idtemp)
        Call Refresh_RadListBox1()
        Try
            refresh_data(idtemp)
        Catch ex As Exception
            Try
                RadListBox1.SelectedIndex = 0
                refresh_data(RadListBox1.SelectedValue)
            Catch ee As Exception
            End Try
        End Try
        Update_Klassen_Status()

    End Sub

    ''' <summary>
    ''' Each bound pupil is checked with Verify_Schueler. Any answer other than the exact completion
    ''' text colors the entry red. This costs one check per listed pupil.
    ''' </summary>
    Private Sub RadListBox1_ItemDataBound(sender As Object, e As RadListBoxItemEventArgs) Handles RadListBox1.ItemDataBound
        Dim objitem As RadListBoxItem
        If TypeOf e.Item Is Telerik.Web.UI.RadListBoxItem Then
            objitem = e.Item
            Dim db As New clsDatahandling
            Dim uebereinstimmung As String = db.Verify_Schueler(objitem.Value)
            If uebereinstimmung = "Schüler vollständig erfasst." Then
            Else
                objitem.ForeColor = Color.Red
                schuelerstatus1 += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the clicked pupil and refreshes both status labels. The job panel and the grid are
    ''' enabled only when the list has items.
    ''' </summary>
    Private Sub RadListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadListBox1.SelectedIndexChanged
        Call refresh_data(RadListBox1.SelectedValue.ToString)
        Update_Klassen_Status()
        Update_Schueler_Status()
        If RadListBox1.Items.Count > 0 Then
            Panel3.Enabled = True
            RadGridSchuelerberuf.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Assigns a job to the selected pupil. A job number typed into txtBerufnr takes precedence
    ''' over the cbBeruf choice, and Validate_Form has already reported an unknown number.
    ''' </summary>
    Protected Sub btnInsertBeruf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInsertBeruf.Click
        Dim meldung As String = ""
        meldung = Validate_Form()
        If meldung <> "" Then
            Call Show_Message(1, meldung)
            Exit Sub
        End If
        Dim idtemp As Integer = RadListBox1.SelectedValue
        Dim db As New clsDatahandling
        Try
            ' If the combo rejects the typed number, the handler stops silently, because
            ' Validate_Form already reported it.
            If txtBerufnr.Text <> "" Then
                cbBeruf.SelectedValue = txtBerufnr.Text
            End If
        Catch ex As Exception
            Exit Sub
        End Try
        Dim ds As New DataSet
        Dim klassentyp As Integer = CInt(cbKlassentyp.SelectedValue)
        Dim berufnr As Integer = CInt(cbBeruf.SelectedValue)
        ' The job must exist in an active firmaberuf row with klassenr at or above the pupil's
        ' level. For example, level 2 matches rows with klassenr 2 or 3 but not 1.
        ds = db.Get_Tabledata("Select * from firmaberuf where aktiv=1 and klassenr>=" + klassentyp.ToString + " and berufnr=" + berufnr.ToString, False, True)
        If ds.Tables(0).Rows.Count = 0 Then
            Show_Message(1, "Der gewählte Beruf steht für die Schulstufe (" + cbKlassentyp.Text + ") nicht zur Verfügung.")
            Exit Sub
        End If
        ds.Tables.Clear()
        ' An active assignment of the same job to this pupil blocks a duplicate.
        ds = db.Get_Tabledata("Select * from schuelerberuf where aktiv=1 and berufnr=" + berufnr.ToString + " and schuelernr=" + idtemp.ToString, False, True)
        If ds.Tables(0).Rows.Count > 0 Then
            Show_Message(1, "Der gewählte Beruf wurde dem Schüler bereits zugeordnet.")
            Exit Sub
        End If
        ' Creates an empty Schuelerberuf row and fills it column by column. The priority is
        ' fetched after that row exists but before its Schuelernr is set.
        Dim nr As Integer = db.Insert_new_record("Schuelerberuf", "Schuelerberufnr")
        Dim Priority As Integer = db.Get_Last_Schulerberuf_Priority_By_Schuler(RadListBox1.SelectedValue)
        db.UpdateTable("Schuelerberuf", "Schuelernr", idtemp, False, "Schuelerberufnr", nr)
        db.UpdateTable("Schuelerberuf", "Berufnr", berufnr, False, "Schuelerberufnr", nr)
        db.UpdateTable("Schuelerberuf", "Prioritaet", Priority, False, "Schuelerberufnr", nr)
        ' After a typed number, the box is cleared and refocused for the next entry.
        If txtBerufnr.Text <> "" Then
            txtBerufnr.Text = ""
            txtBerufnr.Focus()
        End If
        RadGridSchuelerberuf.DataBind()
        Update_Klassen_Status()
        Update_Schueler_Status()
        ' Rebinding recolors the list for the pupil's new status; the pupil is then reselected by
        ' value, since rebinding drops the selection.
        RadListBox1.DataBind()
        RadListBox1.SelectedValue = idtemp
        If RadGridSchuelerberuf.MasterTableView.Items.Count > 0 Then
            cbKlassentyp.Enabled = False
        Else
            cbKlassentyp.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Collects error lines joined with &lt;br/&gt; under a heading. An empty result means the form
    ''' is valid.
    ''' </summary>
    Private Function Validate_Form() As String
        Dim meldung As String = ""
        If RadListBox1.SelectedValue Is DBNull.Value Then
            If meldung <> "" Then meldung += "<br/>"
            meldung += "- Es wurde kein Schüler ausgewählt"
        End If
        If RadListBox1.SelectedValue = "" Then
            If meldung <> "" Then meldung += "<br/>"
            meldung += "- Es wurde kein Schüler ausgewählt"
        End If
        Try
            ' A typed job number counts as valid only if the combo keeps it. If "999" is not among
            ' the combo items, the value read back differs and the error is added; an exception
            ' from the combo adds the same error.
            If txtBerufnr.Text <> "" Then
                cbBeruf.SelectedValue = txtBerufnr.Text
                If cbBeruf.SelectedValue <> txtBerufnr.Text Then
                    If meldung <> "" Then meldung += "<br/>"
                    meldung += "- Die eingegebene Berufsnummer ist ungültig"
                End If
            End If
        Catch ex As Exception
            If meldung <> "" Then meldung += "<br/>"
            meldung += "- Die eingegebene Berufsnummer ist ungültig"
        End Try
        If meldung <> "" Then
            meldung = "Folgende Fehler sind vorhanden:<br/>" & meldung
        End If
        Return meldung
    End Function

    ''' <summary>
    ''' Inserts a pupil for the chosen class and level. A returned number of -1 or less changes
    ''' nothing. Otherwise the list is rebound and the new record loaded, and refresh_data also
    ''' selects it in the list.
    ''' </summary>
    Sub neuer_schueler()
        Dim db As New clsDatahandling
        Dim nr As Integer = db.Insert_Schueler(RadComboBox1.SelectedValue, cbKlassentyp.SelectedValue)
        If nr > -1 Then
            RadListBox1.DataBind()
            Call refresh_data(nr)
        End If

    End Sub


    ''' <summary>
    ''' After creating a pupil, the name is focused with select-all so typing replaces it. Job
    ''' assignment stays disabled until the pupil is saved.
    ''' </summary>
    Protected Sub RadButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnneuerschueler.Click
        Call neuer_schueler()
        txtname.Enabled = True
        txtvorname.Enabled = True
        txtBemerkung.Enabled = True
        RadButton3.Enabled = True
        RadButton1.Enabled = True
        Update_Klassen_Status()
        txtname.Focus()
        lblschuelerstatus.Text = ""
        txtname.SelectionOnFocus = SelectionOnFocus.SelectAll
        Panel3.Enabled = False
        RadGridSchuelerberuf.Enabled = False
    End Sub

   
    ''' <summary>
    ''' First clears every selection, then selects the item whose value equals nr. If none matches,
    ''' the first item is selected.
    ''' </summary>
    Protected Sub selectentry(nr As Integer)
        Dim treffer As Boolean = False
        For Each item As RadListBoxItem In RadListBox1.Items
            item.Selected = False
        Next
        For Each item As RadListBoxItem In RadListBox1.Items
            If item.Value = nr Then
                item.Selected = True
                treffer = True
            End If
        Next
        If Not treffer Then
            RadListBox1.SelectedIndex = 0
        End If
    End Sub

    Protected Sub chkAlleSchuler_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkAlleSchuler.CheckedChanged
        Call Refresh_RadListBox1()
    End Sub

    Protected Sub Refresh_RadListBox1()
        If chkAlleSchuler.Checked Then
            SqlDataSource2.SelectCommand = "select Schuelernr, name+' '+vorname as Schuelername from schueler where aktiv=1  order by name, vorname"
        Else
            SqlDataSource2.SelectCommand = "select Schuelernr, name+' '+vorname as Schuelername from schueler where aktiv=1 and klassenr=@klassenr order by name, vorname"
        End If
        RadListBox1.DataBind()
    End Sub

    Protected Sub RadButton2_Click2(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadButton2.Click
        Response.Redirect("~/lehrer/stammdaten.aspx")
    End Sub

    ''' <summary>
    ''' Only the exact text "Klasse komplett erfasst" from verify_klasse is shown in green; every
    ''' other text is shown in red.
    ''' </summary>
    Protected Sub Update_Klassen_Status()
        Dim db As New clsDatahandling
        lblklassestatus.Text = db.verify_klasse(RadComboBox1.SelectedValue)
        If lblklassestatus.Text = "Klasse komplett erfasst" Then
            lblklassestatus.ForeColor = Color.Green
        Else
            lblklassestatus.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Same rule for the selected pupil: green only for the exact completion text from
    ''' Verify_Schueler.
    ''' </summary>
    Protected Sub Update_Schueler_Status()
        Dim db As New clsDatahandling
        Dim ds As New DataSet
        lblschuelerstatus.Text = db.Verify_Schueler(RadListBox1.SelectedValue)
        If lblschuelerstatus.Text = "Schüler vollständig erfasst." Then
            lblschuelerstatus.ForeColor = Color.Green
        Else
            lblschuelerstatus.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' Only asks for confirmation here; the deactivation itself happens in AjaxRequest under "ok".
    ''' </summary>
    Protected Sub RadButton3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadButton3.Click
        Show_Message(3, "Schüler wirklich löschen?")
    End Sub

    ''' <summary>
    ''' Types 1 and 2 show alerts with the Error.png or Info1.png icon under the Imagepath setting.
    ''' Type 3 is the delete confirm with ConfirmCallBackFn, and type 4 the rename confirm with
    ''' ConfirmCallBackFn1. Any other type shows nothing.
    ''' </summary>
    Protected Sub Show_Message(ByVal type As Integer, ByVal meldung As String)
        Dim imagepath As String
        Select Case type
            Case 1       '= Error
                imagepath = WebConfigurationManager.AppSettings("Imagepath") & "Error.png"
                RadWindowManager1.RadAlert(meldung, 330, 100, "Fehler", "alertCallBackFnError", imagepath)
            Case 2      ' = Informationen
                imagepath = WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
                RadWindowManager1.RadAlert(meldung, 330, 100, "Fehler", "alertCallBackFnError", imagepath)
            Case 3
                imagepath = WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
                RadWindowManager1.RadConfirm(meldung, "ConfirmCallBackFn", 330, 100, Nothing, "Schüler löschen?")
            Case 4
                imagepath = WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
                RadWindowManager1.RadConfirm(meldung, "ConfirmCallBackFn1", 330, 100, Nothing, "Schülerdaten?")
        End Select

    End Sub

    ''' <summary>
    ''' After grid deletes and updates, the pupil status and the level lock follow the grid's
    ''' current row count.
    ''' </summary>
    Private Sub RadGridSchuelerberuf_DeleteCommand(sender As Object, e As GridCommandEventArgs) Handles RadGridSchuelerberuf.DeleteCommand
        Call Update_Schueler_Status()
        If RadGridSchuelerberuf.MasterTableView.Items.Count > 0 Then
            cbKlassentyp.Enabled = False
        Else
            cbKlassentyp.Enabled = True
        End If
    End Sub

    Private Sub RadGridSchuelerberuf_ItemUpdated(sender As Object, e As GridUpdatedEventArgs) Handles RadGridSchuelerberuf.ItemUpdated
        Call Update_Schueler_Status()
        If RadGridSchuelerberuf.MasterTableView.Items.Count > 0 Then
            cbKlassentyp.Enabled = False
        Else
            cbKlassentyp.Enabled = True
        End If
    End Sub

    Private Sub RadGridSchuelerberuf_UpdateCommand(sender As Object, e As GridCommandEventArgs) Handles RadGridSchuelerberuf.UpdateCommand
        Call Update_Schueler_Status()
        If RadGridSchuelerberuf.MasterTableView.Items.Count > 0 Then
            cbKlassentyp.Enabled = False
        Else
            cbKlassentyp.Enabled = True
        End If
    End Sub

    Protected Sub RadButton4_Click(sender As Object, e As EventArgs) Handles RadButton4.Click
        Response.Redirect("~/lehrer/lehrerreport.aspx")
    End Sub

    Private Sub RadAjaxManager1_AjaxRequest(sender As Object, e As AjaxRequestEventArgs) Handles RadAjaxManager1.AjaxRequest
        ' "ok" deletes softly: the pupil is saved as inactive, and both list queries filter on
        ' aktiv=1, so the pupil drops out of the list. The page is then reloaded.
        If e.Argument.ToString = "ok" Then
            chkaktiv.Checked = False
            Call save_schueler()
            Response.Redirect("~/Lehrer/Schueler.aspx")
            If RadListBox1.Items.Count < 1 Then
                Response.Redirect("~/Lehrer/Schueler.aspx")
                txtname.Text = ""
                txtvorname.Text = ""
                lblschuelerstatus.Text = ""
                txtname.Enabled = False
                txtvorname.Enabled = False
                txtBemerkung.Text = ""
                txtBemerkung.Enabled = False
                RadButton3.Enabled = False
                RadButton1.Enabled = False
                Panel3.Enabled = False
                RadGridSchuelerberuf.Enabled = False
            Else
                lblschuelerstatus.Text = ""
                Call refresh_data(RadListBox1.SelectedValue)
            End If
        End If
        ' "save" keeps the current pupil and stores the edited name on it.
        If e.Argument.ToString = "save" Then
            Call save_schueler()
        End If
        ' "neu" keeps the edited values in locals, because neuer_schueler loads the fresh record
        ' into the fields. The values are then put back and saved on the new pupil, so the
        ' originally selected pupil keeps its old data.
        If e.Argument.ToString = "neu" Then
            Dim name As String = txtname.Text.ToString
            Dim vorname As String = txtvorname.Text.ToString
            Dim bemerkung As String = txtBemerkung.Text.ToString
            Dim klasseid As Integer = cbklasse.SelectedValue
            Dim klassentypid As Integer = cbKlassentyp.SelectedValue
            Call neuer_schueler()
            txtname.Text = name
            txtvorname.Text = vorname
            txtBemerkung.Text = bemerkung
            cbKlassentyp.SelectedValue = klassentypid
            cbklasse.SelectedValue = klasseid
            Call save_schueler()
        End If
    End Sub

    Protected Sub RadGridSchuelerberuf_NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs) Handles RadGridSchuelerberuf.NeedDataSource
    End Sub

    ''' <summary>
    ''' After an assignment is deleted, the list is rebound so the pupil's color reflects the new
    ''' status, and the previous selection is restored by value.
    ''' </summary>
    Private Sub RadGridSchuelerberuf_ItemDeleted(sender As Object, e As GridDeletedEventArgs) Handles RadGridSchuelerberuf.ItemDeleted
        Dim idtmp As Integer = RadListBox1.SelectedValue
        Call Update_Schueler_Status()
        RadListBox1.DataBind()
        RadListBox1.SelectedValue = idtmp
    End Sub

    ''' <summary>
    ''' Choosing a job in the combo clears any typed number, so btnInsertBeruf uses the combo
    ''' choice.
    ''' </summary>
    Protected Sub cbBeruf_SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs) Handles cbBeruf.SelectedIndexChanged
        txtBerufnr.Text = ""
    End Sub
End Class
