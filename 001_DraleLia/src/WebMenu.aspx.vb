''' <summary>
''' Web page class with an empty Load handler, so it runs no server-side code.
''' </summary>
Public Class WebMenu
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub

End Class
