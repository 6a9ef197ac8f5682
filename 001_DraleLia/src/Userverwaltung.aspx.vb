''' <summary>
''' Web page class whose Load handler is empty, so it adds no server-side logic.
''' </summary>
Public Class Userverwaltung
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
