Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class Firmendaten1
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A non-empty Firmanr in the query string replaces the company number kept in session, so
        ' later requests without the parameter still refer to the last company passed in.
        If Request.QueryString("Firmanr") <> "" Then
            Session("Firmanr") = Request.QueryString("Firmanr")

        End If
        ' In register-as-company mode only the company-data control is loaded and the tab strip is
        ' hidden, so the contact and offer pages stay empty.
        If Request.QueryString("RegisterAsCompany") = "True" Then
            Session("RegisterAsCompany") = "True"
            RadTabStrip1.Visible = False

            RadPageView1.Controls.Add(Page.LoadControl("~/Firmen/Firmendaten.ascx"))
        Else

            ' The user controls are added on every request, postbacks included, because
            ' dynamically created controls must be recreated each time to keep their view state
            ' and events.
            RadPageView1.Controls.Add(Page.LoadControl("~/Firmen/Firmendaten.ascx"))
            RadPageView2.Controls.Add(Page.LoadControl("~/Firmen/Firmenansprechpartner.ascx"))
            RadPageView3.Controls.Add(Page.LoadControl("~/Firmen/Firmenangebot.ascx"))
        End If
        If Request.QueryString("Tab") = Nothing Then

        End If

        ' Tab in the URL counts from 1 while both indexes count from 0, so Tab=1 selects index 0,
        ' and strip and multipage are set together so header and visible page match.
        If Request.QueryString("Tab") = 1 Then

            RadTabStrip1.SelectedIndex = 0
            RadMultiPage1.SelectedIndex = 0

        End If
        If Request.QueryString("Tab") = 2 Then

            RadTabStrip1.SelectedIndex = 1
            RadMultiPage1.SelectedIndex = 1

        End If



        If Request.QueryString("Tab") = 3 Then

            RadTabStrip1.SelectedIndex = 2
            RadMultiPage1.SelectedIndex = 2

        End If
    End Sub
End Class
