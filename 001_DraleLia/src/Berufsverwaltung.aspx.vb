''' <summary>
''' Web page whose load handler is empty, adding no server-side logic.
''' </summary>
Public Class Berufsverwaltung
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub

End Class
