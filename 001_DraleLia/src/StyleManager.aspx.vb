Imports System.Configuration.ConfigurationManager

Public Class StyleManager
    Inherits System.Web.UI.Page

    Protected Sub RadButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RadButton1.Click
        ' Skin takes effect for this response; the Session copy below is what Page_Load later
        ' reads back.
        Telerik.Web.UI.RadSkinManager.GetCurrent(Page).Skin = RadComboBox1.SelectedValue
        Session("Style") = RadComboBox1.SelectedValue

        Dim clsD As New clsDatahandling
        ' Also hands the choice to UpdateTable for the Optionen row keyed by Optionnr 22, field
        ' Inhalt.
        clsD.UpdateTable("Optionen", "Inhalt", RadComboBox1.SelectedValue, True, "Optionnr", 22)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.Page.IsPostBack = False Then
            ' Runs only on first load, so a postback keeps the user's pending selection.
            RadComboBox1.SelectedValue = Session("Style")
        End If

    End Sub

    Protected Sub RadComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs)

    End Sub
End Class
