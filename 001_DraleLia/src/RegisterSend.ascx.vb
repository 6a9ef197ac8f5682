Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class RegisterSend
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Clears the company-registration flag on every load, so a later registration starts
        ' without it.
        Session("RegisterAsCompany") = Nothing
    End Sub

End Class
