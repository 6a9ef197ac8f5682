''' <summary>
''' Loads ~/styles/site.css into Editor1 only on the first request, so postbacks keep edits, and
''' writes it back when Editor1's save button fires.
''' </summary>
Public Class StyleSheetEditor
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then Editor1.LoadText("~/styles/site.css")
    End Sub

    Private Sub Editor1_SaveButtonClick(sender As Object, e As EventArgs) Handles Editor1.SaveButtonClick
        Editor1.SaveFile("~/styles/site.css")
    End Sub

End Class
