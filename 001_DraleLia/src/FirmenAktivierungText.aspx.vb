''' <summary>
''' Edits the text stored as option 15. It loads that text into Editor1 on the first request and
''' writes Editor1.Text back to Optionen when the editor's save button is clicked.
''' </summary>
Public Class FirmenaktivierungText
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Loading only on the first request keeps a postback from replacing the user's edits
        ' before the save handler reads them.
        If Not Page.IsPostBack Then
            Dim dh As New clsDatahandling

            dh.Get_Option(15)
            Editor1.Text = dh.Get_Option(15)


        End If
    End Sub

    Private Sub Editor1_SaveButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles Editor1.SaveButtonClick
        Dim dh As New clsDatahandling
        dh.UpdateTable("Optionen", "Inhalt", Editor1.Text, True, "OptionNr", 15)
    End Sub

    Protected Sub Editor1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Editor1.TextChanged

    End Sub

End Class
