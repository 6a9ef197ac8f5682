Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Menu
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' A missing LogedIn flag and a False one both load menu type 1; only a logged-in session uses
    ''' the type stored in Menuhandler, which is converted to Integer when passed to get_menu.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Session("LogedIn") Is Nothing Then
            NavigationMenu.Items.Clear()
            get_menu(1)
        Else
            If Session("LogedIn") = False Then
                NavigationMenu.Items.Clear()
                get_menu(1)
            Else
                NavigationMenu.Items.Clear()
                get_menu(Session("Menuhandler"))
            End If
        End If

    End Sub
    ''' <summary>
    ''' Builds the tree from rows in the order returned. A row with Parentnr 0 becomes a top item,
    ''' and any other row is hung under a top item or second-level item whose Value equals its
    ''' Parentnr. A parent row must therefore come before its children, and parents deeper than the
    ''' second level are never found.
    ''' </summary>
    Public Sub get_menu(ByVal menutype As Integer)
        Dim db As New clsDatahandling

        Dim dt As New DataTable
        dt = db.Get_Menu(menutype)
        Dim done As Boolean = False
        For Each dr As DataRow In dt.Rows
            Dim MI As New MenuItem
            MI.Text = dr(1).ToString
            ' Value, taken from column 2, is what later rows' Parentnr is compared against.
            MI.Value = dr(2).ToString
            MI.ToolTip = dr(3).ToString
            MI.NavigateUrl = dr(4).ToString

            If dr("Parentnr") = 0 Then
                NavigationMenu.Items.Add(MI)
            Else
                done = False
                For Each menuitem As MenuItem In NavigationMenu.Items

                    If menuitem.Value.ToString = dr("Parentnr").ToString Then
                        menuitem.ChildItems.Add(MI)
                        done = True
                        Exit For
                    End If
                Next
                ' Exit For below leaves only the inner loop; a row whose parent is found at
                ' neither level is not added to the menu.
                If done = False Then
                    For Each menuitem As MenuItem In NavigationMenu.Items
                        For Each SubItem As MenuItem In menuitem.ChildItems
                            If SubItem.Value.ToString = dr("Parentnr").ToString Then
                                SubItem.ChildItems.Add(MI)
                                done = True
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If

        Next

    End Sub

    Protected Sub NavigationMenu_MenuItemClick(sender As Object, e As System.Web.UI.WebControls.MenuEventArgs) Handles NavigationMenu.MenuItemClick

    End Sub
End Class
