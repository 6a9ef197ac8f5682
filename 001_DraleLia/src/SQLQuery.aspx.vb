''' <summary>
''' Passes the text in RadTextBox1 to clsDatahandling.Get_Tabledata and binds the first returned
''' table to RadGrid1; RadButton1 starts this by rebinding the grid.
''' </summary>
Public Class SQLQuery
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub RadButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RadButton1.Click
        RadGrid1.Rebind()
    End Sub

    Private Sub RadGrid1_NeedDataSource(sender As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        Try
            Label1.Text = ""
            Dim clsD As New clsDatahandling
            Dim DS As New DataSet
            DS = clsD.Get_Tabledata(RadTextBox1.Text, False, True)

            RadGrid1.DataSource = DS.Tables(0)
        Catch ex As Exception
            ' Any failure, including a DataSet with no tables, ends up only in Label1, which is
            ' blanked first so old messages disappear.
            Label1.Text = ex.Message
        End Try

    End Sub



End Class
