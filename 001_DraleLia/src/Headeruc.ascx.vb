' Header user control that fills in the site title, skin, logo and login line on every load,
' reading its settings through Get_Option. The logo, its size and the skin are fetched once and
' kept in Session, so later requests in the same session reuse them. Visitors not marked as logged
' in are redirected to Default.aspx.
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Header
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim DBAccess As New clsDatahandling

        SiteTitle.Text = DBAccess.Get_Option(2)
        Dim logoUnit As Unit
        ' Each setting is fetched only while its session entry is Nothing, so a changed stored
        ' option shows up only in a new session.
        If Session("Logo") Is Nothing Then Session("Logo") = DBAccess.Get_Option(12)
        If Session("Logo_Height") Is Nothing Then Session("Logo_Height") = DBAccess.Get_Option(13)
        If Session("Logo_Width") Is Nothing Then Session("Logo_Width") = DBAccess.Get_Option(14)
        If Session("Style") Is Nothing Then Session("Style") = DBAccess.Get_Option(22)

        ' The file has no Option Strict, so the session object is compared with the string
        ' late-bound. An empty setting falls back to the Windows7 skin.
        If Session("Style") = "" Then
            RadSkinManager1.Skin = "Windows7"
        Else
            RadSkinManager1.Skin = Session("Style")
        End If

        If Session("Logo") = "" Then
            Image2.Visible = False
        Else
            Image2.Visible = True
            Image2.ImageUrl = Session("logo").ToString()
            Image2.Height = CInt(Session("Logo_Height").ToString())
            Image2.Width = CInt(Session("Logo_Width").ToString())

        End If


        ' Only an entry whose text is True counts as logged in, so a missing entry also leads to
        ' the redirect.
        If Session("LogedIn") = "True" Then
            HyperLink1.Visible = True
            lblUsername.Visible = True
            lblUsername.Text = "Angemeldet als " + Session("Username")
            lblStrich.Visible = True
        Else
            HyperLink1.Visible = False
            lblUsername.Visible = True
            lblUsername.Text = "Nicht angemeldet"
            lblStrich.Visible = False
            Response.Redirect("~/Default.aspx")
        End If


    End Sub

End Class
