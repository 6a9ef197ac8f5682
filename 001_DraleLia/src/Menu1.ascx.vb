Imports System.Web.UI
Imports System.Data
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Web.Configuration

Partial Public Class Menu1
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Uses the same session logic as the other menu control. Only for logged-in users is the help
    ''' entry in RadMenu2 given a target and shown or hidden; otherwise it keeps its markup
    ''' settings.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Session("LogedIn") Is Nothing Then
            RadMenu1.Items.Clear()
            get_menu(1)
        Else
            If Session("LogedIn") = False Then
                RadMenu1.Items.Clear()
                get_menu(1)
            Else
                RadMenu1.Items.Clear()
                get_menu(Session("Menuhandler"))
                Dim db As New clsDatahandling
                Dim ds As New DataSet
                ' Looks up the current page path in webhelp_mapper; single quotes are doubled so
                ' the path stays inside the SQL literal.
                ds = db.Get_Tabledata("select * from webhelp_mapper where sourceurl='" & Request.Url.LocalPath.Replace("'", "''") & "'", False, True)
                If ds.Tables(0).Rows.Count < 1 Then
                    ' With no mapping, the help link falls back to index.html under the HelpSource
                    ' setting; otherwise the first row's desturl is appended to that setting.
                    RadMenu2.Items(0).NavigateUrl = WebConfigurationManager.AppSettings("HelpSource") & "index.html"
                Else
                    RadMenu2.Items(0).NavigateUrl = WebConfigurationManager.AppSettings("HelpSource") & ds.Tables(0).Rows(0)("desturl").ToString
                End If
                ' Only the exact string True shows the item; a missing setting or any other
                ' spelling hides it.
                If WebConfigurationManager.AppSettings("ShowHelpLink") = "True" Then
                    RadMenu2.Items(0).Visible = True
                Else
                    RadMenu2.Items(0).Visible = False
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Unlike Menu, Value comes from column 0, so Parentnr must refer to that column here. As
    ''' there, parent rows must precede their children, and only two levels are searched.
    ''' </summary>
    Public Sub get_menu(ByVal menutype As Integer)
        Dim db As New clsDatahandling

        Dim dt As New DataTable
        dt = db.Get_Menu(menutype)
        Dim done As Boolean = False
        For Each dr As DataRow In dt.Rows
            Dim MI As New RadMenuItem
            MI.Text = dr(1).ToString
            MI.Value = dr(0).ToString
            MI.ToolTip = dr(3).ToString
            MI.NavigateUrl = dr(4).ToString

            If dr("Parentnr") = 0 Then
                RadMenu1.Items.Add(MI)
            Else
                done = False
                For Each menuitem As RadMenuItem In RadMenu1.Items

                    If menuitem.Value.ToString = dr("Parentnr").ToString Then
                        menuitem.Items.Add(MI)
                        done = True
                        Exit For
                    End If
                Next
                ' A row matching no top item is looked for among their children. Exit For ends
                ' only the inner loop, and rows still unmatched are dropped.
                If done = False Then
                    For Each menuitem As RadMenuItem In RadMenu1.Items
                        For Each SubItem As RadMenuItem In menuitem.Items
                            If SubItem.Value.ToString = dr("Parentnr").ToString Then
                                SubItem.Items.Add(MI)
                                done = True
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If

        Next

    End Sub

    Protected Sub RadMenu2_ItemClick(sender As Object, e As RadMenuEventArgs) Handles RadMenu2.ItemClick

    End Sub
End Class
