' Lets the teacher in the session view and edit their own row in web_lehrer. On the first request,
' Page_Load reads that row by the session value "lehrer" and fills the form. The save button
' writes each field back, one column per call. It then checks whether the teacher has an active
' class and either shows an alert or moves on to the pupil page. Two grid handlers refuse inserts
' and updates while any text editor is blank, and every message goes through Show_Message.
Imports Telerik.Web.UI
Imports System.Web.Configuration
Imports System.Data


Public Class Stammdaten
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' One helper instance serves every database read and write on this page, and a new page object
    ''' is built for each request.
    ''' </summary>
    Dim dh As New clsDatahandling

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Loading only on the first request matters because Page_Load runs before
        ' btnSpeichern_Click; reloading on postback would overwrite the user's edits with the
        ' stored values before they are saved.
        If Page.IsPostBack = False Then
            Try


                Dim ds As New DataSet
                ' The session value is turned into an Integer before it is concatenated into the
                ' SQL. If no row matches, Rows(0) throws and the Catch handles it.
                ds = dh.Get_Tabledata("Select * from web_lehrer where lehrernr=" & CInt(Session("lehrer")).ToString, False, True)
                txtAnredea.SelectedValue = ds.Tables(0).Rows(0)("Anrede").ToString
                txtName.Text = ds.Tables(0).Rows(0)("name").ToString
                txtVorname.Text = ds.Tables(0).Rows(0)("Vorname").ToString
                ' Unlike ToString on the other fields, CStr throws on a DBNull value, so a row
                ' without Schulhausnr also ends in the Catch.
                RadComboBox1.SelectedValue = CStr(ds.Tables(0).Rows(0)("Schulhausnr"))
                txtNatel.Text = ds.Tables(0).Rows(0)("Natel").ToString
                txtTelefon.Text = ds.Tables(0).Rows(0)("Telefon").ToString
                txtEMail.Text = ds.Tables(0).Rows(0)("email").ToString

                txtAnredea.Focus()

            Catch ex As Exception
                ' Every failure is handled the same way: a missing session value, a missing row or
                ' an unknown combo value sends the user to the start page.
                Response.Redirect("~/Default.aspx")
            End Try
            

        End If


    End Sub

   
    Protected Sub btnSpeichern_Click(sender As Object, e As EventArgs) Handles btnSpeichern.Click
        ' The fourth argument is True for every column except Schulhausnr. All seven updates use
        ' the same key taken from the session.
        dh.UpdateTable("web_lehrer", "Anrede", txtAnredea.SelectedValue, True, "lehrernr", CInt(Session("lehrer")))
        dh.UpdateTable("web_lehrer", "Name", txtName.Text, True, "lehrernr", CInt(Session("lehrer")))
        dh.UpdateTable("web_lehrer", "Vorname", txtVorname.Text, True, "lehrernr", CInt(Session("lehrer")))
        dh.UpdateTable("web_lehrer", "Schulhausnr", RadComboBox1.SelectedValue.ToString, False, "lehrernr", CInt(Session("lehrer")))
        dh.UpdateTable("web_lehrer", "Natel", txtNatel.Text, True, "lehrernr", CInt(Session("lehrer")))
        dh.UpdateTable("web_lehrer", "Telefon", txtTelefon.Text, True, "lehrernr", CInt(Session("lehrer")))
        dh.UpdateTable("web_lehrer", "EMail", txtEMail.Text, True, "lehrernr", CInt(Session("lehrer")))

        ' Prüfung ob Klasse erfasst ist !
        Dim ds As New DataSet
        ' A class counts only if it belongs to this teacher and has aktiv=1.
        ds = dh.Get_Tabledata("Select * from klasse where lehrernr=" & CInt(Session("Lehrer")).ToString & " and aktiv=1", False, True)
        ' With zero rows the user stays here and sees the alert. With one or more rows the user
        ' goes on to the pupil list.
        If ds.Tables(0).Rows.Count < 1 Then
            Show_Message(1, "Es ist noch keine Klasse erfasst. Bitte erfassen Sie Ihre Klasse.")
        Else
            Response.Redirect("~/lehrer/schueler.aspx")
        End If


    End Sub


    ''' <summary>
    ''' Validates a new grid row before the grid inserts it. Only editable columns are visited, and
    ''' only text editors can set fehler. Checkbox, dropdown and date editors are read but never
    ''' make the row fail.
    ''' </summary>
    Private Sub RadGrid1_InsertCommand(ByVal sender As Object, ByVal e As GridCommandEventArgs) Handles RadGrid1.InsertCommand
        Dim editedItem As GridEditableItem = CType(e.Item, GridEditableItem)
        Dim columnEditorCollection As GridEditManager = editedItem.EditManager
        Dim fehler As Boolean = False

        For Each column As GridColumn In e.Item.OwnerTableView.Columns
            If TypeOf column Is IGridEditableColumn Then
                Dim editableCol As IGridEditableColumn = CType(column, IGridEditableColumn)
                If editableCol.IsEditable Then
                    Dim columnEditor As IGridColumnEditor = columnEditorCollection.GetColumnEditor(editableCol)
                    Dim labelName As String = columnEditor.ToString()
                    Dim oldValue As String = "unknown"
                    Dim newValue As Object = Nothing
                    If TypeOf columnEditor Is GridTextColumnEditor Then
                        oldValue = DirectCast(columnEditor, GridTextColumnEditor).Text
                        newValue = DirectCast(columnEditor, GridTextColumnEditor).Text
                        ' Because of Trim, a value of only spaces counts as empty. For example, "
                        ' " becomes "" and sets fehler.
                        If oldValue.Trim = "" Then fehler = True
                    End If

                    If TypeOf columnEditor Is GridBoolColumnEditor Then
                        Dim isChecked As Boolean = DirectCast(columnEditor, GridBoolColumnEditor).Value
                        oldValue = isChecked.ToString()
                        newValue = DirectCast(columnEditor, GridBoolColumnEditor).Value
                    End If
                    If TypeOf columnEditor Is GridDropDownColumnEditor Then
                        oldValue = DirectCast(columnEditor, GridDropDownColumnEditor).SelectedText & "; " & DirectCast(columnEditor, GridDropDownColumnEditor).SelectedValue
                        newValue = DirectCast(columnEditor, GridDropDownColumnEditor).SelectedValue
                    End If
                    If TypeOf columnEditor Is GridDateTimeColumnEditor Then
                        oldValue = DirectCast(columnEditor, GridDateTimeColumnEditor).Text
                        newValue = DirectCast(columnEditor, GridDateTimeColumnEditor).Text
                    End If
                End If
            End If
        Next

        ' Setting e.Canceled stops the grid's own insert, so nothing is written and the user sees
        ' the alert.
        If fehler = True Then
            Show_Message(1, "Daten können nicht gespeichert werden. Es sind zwinged alle Felder zu befüllen.")
            e.Canceled = True
        End If

    End Sub


    ''' <summary>
    ''' Applies the same all-text-fields-required rule as the insert handler, this time to an edited
    ''' existing row.
    ''' </summary>
    Private Sub RadGrid1_UpdateCommand(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.UpdateCommand


        Dim editedItem As GridEditableItem = CType(e.Item, GridEditableItem)
        Dim columnEditorCollection As GridEditManager = editedItem.EditManager
        Dim fehler As Boolean = False

        For Each column As GridColumn In e.Item.OwnerTableView.Columns
            If TypeOf column Is IGridEditableColumn Then
                Dim editableCol As IGridEditableColumn = CType(column, IGridEditableColumn)
                If editableCol.IsEditable Then
                    Dim columnEditor As IGridColumnEditor = columnEditorCollection.GetColumnEditor(editableCol)
                    Dim labelName As String = columnEditor.ToString()
                    Dim oldValue As String = "unknown"
                    Dim newValue As Object = Nothing
                    If TypeOf columnEditor Is GridTextColumnEditor Then
                        oldValue = DirectCast(columnEditor, GridTextColumnEditor).Text
                        newValue = DirectCast(columnEditor, GridTextColumnEditor).Text
                        If oldValue.Trim = "" Then fehler = True
                    End If

                    If TypeOf columnEditor Is GridBoolColumnEditor Then
                        Dim isChecked As Boolean = DirectCast(columnEditor, GridBoolColumnEditor).Value
                        oldValue = isChecked.ToString()
                        newValue = DirectCast(columnEditor, GridBoolColumnEditor).Value
                    End If
                    If TypeOf columnEditor Is GridDropDownColumnEditor Then
                        oldValue = DirectCast(columnEditor, GridDropDownColumnEditor).SelectedText & "; " & DirectCast(columnEditor, GridDropDownColumnEditor).SelectedValue
                        newValue = DirectCast(columnEditor, GridDropDownColumnEditor).SelectedValue
                    End If
                    If TypeOf columnEditor Is GridDateTimeColumnEditor Then
                        oldValue = DirectCast(columnEditor, GridDateTimeColumnEditor).Text
                        newValue = DirectCast(columnEditor, GridDateTimeColumnEditor).Text
                    End If
                End If
            End If
        Next

        If fehler = True Then
            Show_Message(1, "Daten können nicht gespeichert werden. Es sind zwinged alle Felder zu befüllen.")
            e.Canceled = True
        End If

    End Sub

    ''' <summary>
    ''' type 1 picks the error image and type 2 the info image. Any other value leaves imageURL as
    ''' Nothing. The title stays "Fehler" for both types.
    ''' </summary>
    Protected Sub Show_Message(ByVal type As Integer, ByVal meldung As String)
        Dim imageURL As String = Nothing

        Select Case type
            Case 1
                ' The file name is appended straight to the Imagepath setting, so that setting
                ' must end with a path separator.
                imageURL = WebConfigurationManager.AppSettings("Imagepath") & "Error.png"
            Case 2
                imageURL = WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
        End Select
        ' Shows a 330 by 100 pixel client-side alert. When it closes, the client function
        ' alertCallBackFnError is called.
        RadWindowManager1.RadAlert(meldung, 330, 100, "Fehler", "alertCallBackFnError", imageURL)
    End Sub

End Class
