' Lets a user pick, create and edit RTF documents, each keyed by the number selected in
' RadComboBox1. Update_Dokument loads the title from Web_Dokumenttexte and the editor text from
' "<number>.rtf" under ~/temp/, creating that file from empty.rtf when it is missing. Creating a
' document inserts a record, selects it and rebinds the list, and the DataBound handler then
' reloads the editor. Saving writes the editor to the same file, hands that path to Save_rtf and
' writes the title back. Both load and save go through IsInFolder before touching a file.
Imports System.IO

Public Class Dokumente
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set only inside btnNeu_Click; like any page field it lasts for one request and is not kept
    ''' across postbacks.
    ''' </summary>
    Private doknr As Integer
    Private dh As New clsDatahandling


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            Try
                ' Any error on the first load is swallowed so the page still renders, for example
                ' when the query returns no row.
                Update_Dokument()
            Catch ex As Exception

            End Try
        End If

    End Sub


    Protected Sub btnNeu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNeu.Click
        doknr = dh.Insert_Dokument(txtBezeichnung.Text)
        ' The DataBind that follows raises DataBound, which calls Update_Dokument for the
        ' selection.
        RadComboBox1.SelectedValue = doknr.ToString
        RadComboBox1.DataBind()

    End Sub

    Private Sub RadComboBox1_DataBound(sender As Object, e As EventArgs) Handles RadComboBox1.DataBound
        ' An empty list is skipped because Update_Dokument needs a selected value and a matching
        ' row.
        If RadComboBox1.Items.Count > 0 Then Update_Dokument()
    End Sub

    Protected Sub RadComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadComboBoxSelectedIndexChangedEventArgs) Handles RadComboBox1.SelectedIndexChanged
        Update_Dokument()
    End Sub

    Sub Update_Dokument()
        Dim documentname As String
        Dim path As String
        Dim ds As New DataSet


        documentname = RadComboBox1.SelectedValue.ToString + ".rtf"
        'Beschreibung(Titel) des Dokumentes einlesen
        ds = dh.Get_Tabledata("select * from Web_Dokumenttexte where eintragnr=" & CLng(Val(RadComboBox1.SelectedValue)).ToString, False, True)
        ' Expects at least one row; with none, Rows(0) throws.
        txtDokumenttitel.Text = ds.Tables(0).Rows(0)("Beschreibung")

        path = Server.MapPath("~/temp/")
        documentname = path & documentname
        ' Stops without loading when the built path resolves outside ~/temp/.
        If Not IsInFolder(path, documentname) Then
            Exit Sub
        End If
        If Not File.Exists(documentname) Then

            Try
                ' A missing file is created from empty.rtf; if that copy fails, empty.rtf is
                ' loaded directly into the editor.
                File.Copy(path + "empty.rtf", documentname, True)
            Catch ex As Exception
                Editor1.LoadRTF(path + "empty.rtf")
                Exit Sub
            End Try
        End If

        Editor1.LoadRTF(documentname)

    End Sub

    Private Sub Editor1_SaveButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles Editor1.SaveButtonClick
        Dim documentname As String
        Dim path As String

        documentname = RadComboBox1.SelectedValue.ToString + ".rtf"

        path = Server.MapPath("~/temp/")
        documentname = path & documentname
        If Not IsInFolder(path, documentname) Then
            Exit Sub
        End If

        ' The editor is saved to disk first, so Save_rtf receives the path of the current file.
        Editor1.SaveRTF(documentname)
        dh.Save_rtf(RadComboBox1.SelectedValue, documentname, "")
        dh.UpdateTable("Web_Dokumenttexte", "Beschreibung", txtDokumenttitel.Text, True, "Eintragnr", RadComboBox1.SelectedValue.ToString)
    End Sub

    ''' <summary>
    ''' Resolves both paths to full form and checks the file path starts with the folder, ignoring
    ''' case; any exception while resolving gives False.
    ''' </summary>
    Private Shared Function IsInFolder(ByVal folder As String, ByVal fileName As String) As Boolean
        Try
            Dim basePath As String = System.IO.Path.GetFullPath(folder)
            ' The trailing separator makes "C:\site\temp" become "C:\site\temp\", so a file in
            ' "C:\site\temp2\" does not match.
            If Not basePath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString) Then
                basePath &= System.IO.Path.DirectorySeparatorChar
            End If
            Return System.IO.Path.GetFullPath(fileName).StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
