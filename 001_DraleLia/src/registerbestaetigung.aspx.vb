''' <summary>
''' Loads one of two user controls into RadAjaxPanel1 based on the fnkt query value: RegisterSend
''' for "Bestaetigung" and RegisterActivation for "Aktivierung".
''' </summary>
Public Class Registerbestaetigung
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim myParam As String

        'Registrierwuzrde bestaetigt – diese Seite anzeigen

        myParam = Request.QueryString("fnkt")

        ' Any other or missing fnkt value adds nothing to the panel.
        If (myParam = "Bestaetigung") Then
            RadAjaxPanel1.Controls.Add(Me.Page.LoadControl("~/UserControls/RegisterSend.ascx"))
        ElseIf (myParam = "Aktivierung") Then
            RadAjaxPanel1.Controls.Add(Me.Page.LoadControl("~/UserControls/RegisterActivation.ascx"))
        End If
    End Sub

End Class
