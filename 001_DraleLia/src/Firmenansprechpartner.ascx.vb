' Checks contact-person rows typed into a Telerik RadGrid before the grid inserts or updates them,
' and offers two buttons that redirect to Firmendaten1.aspx with a Tab query value. The insert and
' update handlers hold the same logic. Each walks the table view's columns in order and reads
' every editable column's editor. It tests the fifth editable column with Verify_Mail and flags
' any blank text field. A failed check shows an alert through Show_Message and sets e.Canceled. No
' state is kept between requests.
Imports Telerik.Web.UI
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Public Class Firmenansprechpartner
    Inherits System.Web.UI.UserControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Sub RadButton1_Click(sender As Object, e As EventArgs) Handles RadButton1.Click
        ' Response.Redirect with default arguments ends the current response, so no later code in
        ' this request runs. Firmendaten1.aspx is left to interpret Tab=1.
        Response.Redirect("~/Firmen/Firmendaten1.aspx?Tab=1")
    End Sub
    Protected Sub RadButton2_Click(sender As Object, e As EventArgs) Handles RadButton2.Click
        ' Same as RadButton1_Click, but passes Tab=3 instead.
        Response.Redirect("~/Firmen/Firmendaten1.aspx?Tab=3")
    End Sub

    ''' <summary>
    ''' Writes nothing itself; its only effect is to set e.Canceled and show a message when the
    ''' entered values fail validation.
    ''' </summary>
    Private Sub RadGrid1_InsertCommand(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.InsertCommand
        Dim item As Telerik.Web.UI.GridEditableItem = DirectCast(e.Item, Telerik.Web.UI.GridEditableItem)
        Dim editMan As Telerik.Web.UI.GridEditManager = item.EditManager
        Dim column As Telerik.Web.UI.GridColumn
        Dim columnEditor As Telerik.Web.UI.IGridColumnEditor
        Dim editedControl As Telerik.Web.UI.IGridEditableColumn
        Dim value As String
        Dim rawValue As Object
        Dim displayText As String
        Dim fieldEmpty As Boolean = False
        ' Counts every editable column seen so far, whatever its editor type. So x = 5 means the
        ' fifth editable column in the table view's column order.
        Dim x As Integer = 0
        Dim res As Boolean
        For Each column In e.Item.OwnerTableView.Columns
            If TypeOf column Is Telerik.Web.UI.IGridEditableColumn Then
                editedControl = column
                If editedControl.IsEditable Then
                    columnEditor = editMan.GetColumnEditor(editedControl)
                    displayText = columnEditor.ToString()
                    ' Reset for each column, so a column whose editor matches none of the branches
                    ' carries this placeholder instead of the previous column's value.
                    value = "unknown"
                    rawValue = Nothing
                    If TypeOf columnEditor Is GridTextColumnEditor Then
                        value = DirectCast(columnEditor, GridTextColumnEditor).Text
                        rawValue = DirectCast(columnEditor, GridTextColumnEditor).Text
                        ' Only text editors can set fieldEmpty, and whitespace-only input such as
                        ' "  " counts as blank because of Trim. Checkbox, drop-down and date
                        ' columns are never flagged.
                        If value.Trim() = "" Then
                            fieldEmpty = True
                        End If
                    End If

                    x = x + 1

                    If x = 5 Then
                        res = Verify_Mail(value)
                        ' The Boolean is turned into "True" or "False" and back, which gives the
                        ' same value as res.
                        If Not CBool(res.ToString) Then
                            Show_Message(1, "Die eingegebene E-Mail-Adresse ist ungültig.")
                            e.Canceled = True
                            ' Leaving here means an invalid address is the only message shown,
                            ' even when other text fields are also blank.
                            Exit Sub
                        End If
                    End If

                    If (TypeOf columnEditor Is GridBoolColumnEditor) Then
                        value = DirectCast(columnEditor, GridBoolColumnEditor).Value.ToString
                        rawValue = DirectCast(columnEditor, GridBoolColumnEditor).Value
                    End If
                    If TypeOf columnEditor Is GridDropDownColumnEditor Then
                        ' Builds a display form such as "Text; 7" from the selected text and
                        ' value, while rawValue keeps only the selected value.
                        value = DirectCast(columnEditor, GridDropDownColumnEditor).SelectedText & "; " & DirectCast(columnEditor, GridDropDownColumnEditor).SelectedValue
                        rawValue = DirectCast(columnEditor, GridDropDownColumnEditor).SelectedValue
                    End If
                    If TypeOf columnEditor Is GridDateTimeColumnEditor Then
                        value = DirectCast(columnEditor, GridDateTimeColumnEditor).Text
                        rawValue = DirectCast(columnEditor, GridDateTimeColumnEditor).Text
                    End If

                End If
            End If
        Next

        ' Checked once after the loop, so a single message covers any number of blank text fields.
        If fieldEmpty = True Then
            Show_Message(1, "Daten können nicht gespeichert werden. Es sind zwinged alle Felder zu befüllen.")
            e.Canceled = True
        End If
    End Sub

    ''' <summary>
    ''' Same checks as RadGrid1_InsertCommand, applied when the edit form of an existing row is
    ''' submitted.
    ''' </summary>
    Private Sub RadGrid1_UpdateCommand(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGrid1.UpdateCommand
        Dim item As Telerik.Web.UI.GridEditableItem = DirectCast(e.Item, Telerik.Web.UI.GridEditableItem)
        Dim editMan As Telerik.Web.UI.GridEditManager = item.EditManager
        Dim column As Telerik.Web.UI.GridColumn
        Dim columnEditor As Telerik.Web.UI.IGridColumnEditor
        Dim editedControl As Telerik.Web.UI.IGridEditableColumn
        Dim value As String
        Dim rawValue As Object
        Dim displayText As String
        Dim fieldEmpty As Boolean = False
        Dim x As Integer = 0
        Dim res As Boolean
        For Each column In e.Item.OwnerTableView.Columns
            If TypeOf column Is Telerik.Web.UI.IGridEditableColumn Then
                editedControl = column
                If editedControl.IsEditable Then
                    columnEditor = editMan.GetColumnEditor(editedControl)
                    displayText = columnEditor.ToString()
                    value = "unknown"
                    rawValue = Nothing
                    If TypeOf columnEditor Is GridTextColumnEditor Then
                        value = DirectCast(columnEditor, GridTextColumnEditor).Text
                        rawValue = DirectCast(columnEditor, GridTextColumnEditor).Text
                        If value.Trim() = "" Then
                            fieldEmpty = True
                        End If
                    End If

                    x = x + 1

                    If x = 5 Then
                        res = Verify_Mail(value)
                        If Not CBool(res.ToString) Then
                            Show_Message(1, "Die eingegebene E-Mail-Adresse ist ungültig.")
                            e.Canceled = True
                            Exit Sub
                        End If
                    End If

                    If (TypeOf columnEditor Is GridBoolColumnEditor) Then
                        value = DirectCast(columnEditor, GridBoolColumnEditor).Value.ToString
                        rawValue = DirectCast(columnEditor, GridBoolColumnEditor).Value
                    End If
                    If TypeOf columnEditor Is GridDropDownColumnEditor Then
                        value = DirectCast(columnEditor, GridDropDownColumnEditor).SelectedText & "; " & DirectCast(columnEditor, GridDropDownColumnEditor).SelectedValue
                        rawValue = DirectCast(columnEditor, GridDropDownColumnEditor).SelectedValue
                    End If
                    If TypeOf columnEditor Is GridDateTimeColumnEditor Then
                        value = DirectCast(columnEditor, GridDateTimeColumnEditor).Text
                        rawValue = DirectCast(columnEditor, GridDateTimeColumnEditor).Text
                    End If

                End If
            End If
        Next

        If fieldEmpty = True Then
            Show_Message(1, "Daten können nicht gespeichert werden. Es sind zwinged alle Felder zu befüllen.")
            e.Canceled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows a modal RadAlert. The type parameter only chooses the icon: 1 gives Error.png, 2 gives
    ''' Info1.png, and any other number leaves symbolurl empty.
    ''' </summary>
    Protected Sub Show_Message(type As Integer, meldung As String)
        Dim symbolurl As String = ""
        Select Case type
            Case 1
                ' The file name is appended directly to the Imagepath app setting, so that setting
                ' has to end with a path separator.
                symbolurl = System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath") & "Error.png"
            Case 2
                symbolurl = System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
        End Select
        ' The title is "Fehler" for every type. The dialog is 330 by 100 pixels and names
        ' alertCallBackFnError as its client-side callback.
        RadWindowManager1.RadAlert(meldung, 330, 100, "Fehler", "alertCallBackFnError", symbolurl)
    End Sub

    Protected Function Verify_Mail(mail As String) As Boolean
        Dim objRegexEmail As New System.Text.RegularExpressions.Regex("^[^\s@]+@[^\s@]+\.[^\s@]+\z")
        If objRegexEmail.IsMatch(mail) Then
            Return True
        End If
        Return False
    End Function

End Class
