Imports System.Data.OleDb
''' <summary>
''' ASP.NET page whose code-behind adds nothing; its load handler is empty.
''' </summary>
Public Class Template
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
