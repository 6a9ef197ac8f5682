' A company user control for entering offers. On first load it preselects the first entry of three
' list boxes and a combo box. On every load, unless the session flag "admin" is "True", it limits
' the times data source to active public rows and hides grid column 8. The add button checks the
' place count and the contact selection, passes the selections with the session values Firmanr and
' Userid to clsDatahandling.Insert_FirmaBeruf, then rebinds RadGrid1. Other buttons reload the
' contact list, redirect, or show alerts through RadWindowManager1.
Imports Telerik.Web.UI
Imports System.Web.Mail
Imports System.Configuration
Imports System.Web.Configuration
Imports Telerik.Web.UI.Calendar

Public Class Firmenangebot
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' Each preselection has its own Try so that a failure on one control is swallowed and
            ' the others are still set.
            Try
                RadListBox1.SelectedIndex = 0
            Catch

            End Try
            Try
                RadListBox2.SelectedIndex = 0
            Catch

            End Try
            Try
                RadListBox3.SelectedIndex = 0
            Catch

            End Try

            Try
                RadComboBox1.SelectedIndex = 0
            Catch

            End Try
        End If
     
        ' This runs on postbacks too, so the limits apply to non-admins on every request. A
        ' missing session value also counts as not "True".
        If Session("admin") <> "True" Then
            SqlDataZeiten.SelectCommand = "SELECT ZeitNr, Bezeichnung FROM Zeiten WHERE (Aktiv = 1 and Oeffentlich=1) order by reihenfolge"
            RadGrid1.Columns(8).Visible = False
        End If
        

    End Sub

    Protected Sub RadButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadButton1.Click

        ' Clearing first stops windows added on an earlier request from showing again beside a new
        ' alert.
        RadWindowManager1.Windows.Clear()

        ' The selected value is compared with 0, so a choice whose value is 0 counts as no place
        ' count and nothing is saved.
        If RadComboBox1.SelectedValue = 0 Then
            Showmessage(1, "Bitte die Anzahl Plätze angeben.")
            RadComboBox1.Focus()
            Exit Sub
        End If

        ' At least one contact person must exist in the list, and one of them must be selected.
        If RadListBox2.Items.Count = 0 OrElse RadListBox2.SelectedItem Is Nothing Then
            HttpContext.Current.Response.Write("<SCRIPT LANGUAGE='JavaScript'>alert('Sie müssten zuerst mind. einen Ansprechpartner festlegen.')</SCRIPT>")
            Exit Sub
        End If

        Dim objData As New clsDatahandling
        objData.Insert_FirmaBeruf(Session("Firmanr"), RadListBox1.SelectedValue, RadListBox2.SelectedValue, RadListBox3.SelectedValue, RadComboBox1.SelectedValue, RadComboboxKlasse.SelectedValue, Session("Userid"))

        ' The grid reloads from its data source so the new row appears.
        RadGrid1.MasterTableView.Rebind()
    End Sub

    Protected Sub RadButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadButton2.Click
        RadListBox2.DataBind()
    End Sub

    Protected Sub RadButton3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadButton3.Click
        ' Response.Redirect with one argument ends the current response, so nothing after it runs.
        Response.Redirect("~/Firmen/Firmendaten1.aspx?Tab=2")
    End Sub

    Protected Sub RadButton4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadButton4.Click
        Response.Redirect("~/usercontrols/Berufsanfrage1.aspx")


    End Sub

    Private Sub ShowWindow()
        Dim window1 As New Telerik.Web.UI.RadWindow
        window1.NavigateUrl = "~/UserControls/Berufsanfrage.aspx"
        window1.ID = "RadWindow2"
        window1.Skin = "Default"
        window1.VisibleOnPageLoad = True
        window1.Height = 220
        window1.Width = 500


        ' The new 500x220 window replaces any windows the manager already holds and opens when the
        ' page loads.
        RadWindowManager1.Windows.Clear()
        RadWindowManager1.Windows.Add(window1)
    End Sub

    Protected Sub RadButton5_Click(sender As Object, e As EventArgs) Handles RadButton5.Click
        'Aktive Mitarbeit
        Dim image As String = String.Concat(System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath"), "info1.png")
        ' The image path is the Imagepath setting joined directly to info1.png, so the setting
        ' must end with a separator.
        RadWindowManager1.RadAlert("Besten Dank für Ihre aktive Mitarbeit.", 330, 100, "Bestätigung", "alertCallBackFn", image)
    End Sub

    Private Sub Showmessage(typ As Integer, meldung As String)
        Dim image As String = String.Concat(System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath"), "info1.png")
        ' The alert is 330x100, and the client function alertCallBackFn1 runs when it closes.
        RadWindowManager1.RadAlert(meldung, 330, 100, "Bestätigung", "alertCallBackFn1", image)
    End Sub

    Protected Sub RadButton6_Click(sender As Object, e As EventArgs) Handles RadButton6.Click
        Response.Redirect("~/Firmen/FirmenReport.aspx")

    End Sub
End Class
