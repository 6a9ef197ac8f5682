' Runs an allocation from a radio-button choice and reports the result in a Telerik alert. The
' first load preselects option "0". On submit, the selected value is passed as an integer to
' clsDatahandling.Zuteilen, and then a confirmation is shown.
Imports Telerik.Web.UI

Public Class Zuteilung
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' This runs only on the first request, so a postback keeps the user's choice.
            RadioButtonList1.SelectedValue = CStr(0)
        End If
    End Sub

    Protected Sub buttonSubmit_Click(sender As Object, e As EventArgs) Handles buttonSubmit.Click

        Dim objDB As New clsDatahandling
        objDB.Zuteilen(CInt(RadioButtonList1.SelectedValue))

        ' The confirmation appears only if Zuteilen returns without throwing.
        Show_Message(2, "Zuteilung erfolgreich durchgeführt.")

    End Sub

    ''' <summary>
    ''' A type of 1 shows an error alert and 2 a confirmation; any other value shows nothing. The
    ''' icon URL is the "Imagepath" setting with the file name appended directly, so that setting
    ''' needs its trailing separator.
    ''' </summary>
    Protected Sub Show_Message(ByVal type As Integer, ByVal meldung As String)
        Dim imageUrl As String

        'Messageboxen
        Select Case type
            Case 1
                '..."Fehler"
                imageUrl = System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath") & "Error.png"
                RadWindowManager1.RadAlert(meldung, 330, 100, "Fehler", "alertCallBackFnError", imageUrl)
            Case 2
                '..."Bestätigung"

                imageUrl = System.Web.Configuration.WebConfigurationManager.AppSettings("Imagepath") & "Info1.png"
                RadWindowManager1.RadAlert(meldung, 330, 100, "Bestätigung", "alertCallBackFnError", imageUrl)
        End Select

    End Sub
End Class
