''' <summary>
''' Shows the ErrorMessage session value in Label1 on each load.
''' </summary>
Public Class Dialogbox
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Label1.Text = Session("ErrorMessage")
    End Sub

End Class
