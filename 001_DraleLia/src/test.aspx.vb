Imports Telerik.Web.UI

Partial Public Class test
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Each click adds a new RadWindow for the dialog page; VisibleOnPageLoad makes it open as soon
    ''' as the returned page loads in the browser.
    ''' </summary>
    Protected Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim rw As New Telerik.Web.UI.RadWindow
        rw.NavigateUrl = "~/UserControls/Dialogbox.aspx"
        rw.ID = "RadWindow1"
        rw.VisibleOnPageLoad = True
        RadWindowManager1.Windows.Add(rw)
    End Sub
End Class
