''' <summary>
''' Accepts an uploaded file and stores it under ~/Reporting/ by its bare file name, only if its
''' extension is .frx in any letter case; otherwise the upload is silently ignored.
''' </summary>
Public Class Report_Definition
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub btnUppload_Click(sender As Object, e As EventArgs) Handles btnUppload.Click
        Dim File As String
        If Not FileUpload1.HasFile Then Exit Sub
        File = System.IO.Path.GetFileName(FileUpload1.FileName)
        Dim Ext As String = System.IO.Path.GetExtension(File).ToLowerInvariant()
        If Ext <> ".frx" Then Exit Sub
        FileUpload1.SaveAs(Server.MapPath("~/Reporting/") & File)
    End Sub
End Class
