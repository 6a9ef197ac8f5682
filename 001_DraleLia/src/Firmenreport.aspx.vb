Imports System.Web.UI.Page
Imports System.Web.UI

Imports FastReport
Imports FastReport.Export
Imports FastReport.Export.Pdf
Imports System.Configuration
Public Class Firmenreport
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Counts calls to show_report within one request and starts again at 0 on each request,
    ''' because the page object is new each time.
    ''' </summary>
    Dim scounter As Integer = 0
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only the first load builds the report, so a postback such as the button click skips this
        ' block.
        If Not IsPostBack Then
            Try

                Dim ReportNumber As String = System.Web.Configuration.WebConfigurationManager.AppSettings("ReportFirma")

                Dim objdatenbank As New clsDatahandling
                Dim mydataset As New DataSet
                ' The first row of web_report supplies the query, the report file and the document
                ' number, and an empty result makes Rows(0) throw into the Catch below.
                mydataset = objdatenbank.Get_Tabledata("Select * from web_report where id=" & ReportNumber, False, True)

                'Zuerst die Hauptdaten
                show_report(mydataset.Tables(0).Rows(0)("SQL"), mydataset.Tables(0).Rows(0)("SQLType"), mydataset.Tables(0).Rows(0)("Reportdatei"), mydataset.Tables(0).Rows(0)("Dokumentnr").ToString)
                show_report(mydataset.Tables(0).Rows(0)("SQL"), mydataset.Tables(0).Rows(0)("SQLType"), mydataset.Tables(0).Rows(0)("Reportdatei"), mydataset.Tables(0).Rows(0)("Dokumentnr").ToString)

                WebReport1.Visible = True
                WebReport1.Zoom = 1.0


            Catch
                ' Every failure here, including those rethrown by show_report, ends in this fixed
                ' message, and the exception details are dropped.
                Response.Write("Der Bericht konnte nicht geladen werden.")
            End Try
        End If

    End Sub

    Public Sub Open_Report(ByVal reportnr As Integer)
        Dim MyVariable As String = ResolveUrl("~/default.aspx")

        ' ResolveUrl turns the app-relative path into a site path, and the inline script opens
        ' that page in a new browser window.
        Response.Write("<SCRIPT LANGUAGE='JavaScript'>window.open('" + MyVariable + "', '_blank');</SCRIPT>")

    End Sub
    Public Sub show_report(ByVal sql As String, ByVal sqltype As String, ByVal filename As String, ByVal dokumentnr As String)

        Try
            'Der Platzhalter %DOKNR% muss natürlich ersetzt werden

            If dokumentnr <> "" Then
                ' An empty or "-1" document number leaves the placeholder untouched; with "42",
                ' "where nr=%DOKNR%" becomes "where nr=42".
                If dokumentnr <> "-1" Then


                    sql = sql.Replace("%DOKNR%", dokumentnr)
                End If
            End If
            Dim mydataset As New DataSet
            Dim mydatasetbrutto As New DataSet

            Dim objdatenbank As New clsDatahandling

            Dim firmanr As Long
            ' A non-numeric session value leaves firmanr at 0, so the query asks for firmanr=0,
            ' while a missing session entry throws on ToString and lands in Page_Load's Catch.
            Long.TryParse(Session("firmanr").ToString, firmanr)
            mydatasetbrutto = objdatenbank.Get_Tabledata("Select * from firmendaten where firmanr=" & firmanr.ToString, False, True)

            WebReport1.Prepare()

            WebReport1.ReportFile = "~/Reporting/" & filename

            WebReport1.DataBind()

            Dim myreport As FastReport.Report = WebReport1.Report

            ' Registers the company dataset's tables so the report file can use them as data
            ' sources.
            myreport.RegisterData(mydatasetbrutto)

            scounter = scounter + 1


        Catch ex As Exception
            Throw
        End Try
    End Sub


    Private Sub WebReport1_PreRender(sender As System.Object, e As System.EventArgs) Handles WebReport1.PreRender
        ' The report is prepared again on every render, so postbacks that skip Page_Load's block
        ' still produce output.
        WebReport1.Prepare()
    End Sub

    Private Sub WebReport1_StartReport(sender As System.Object, e As System.EventArgs) Handles WebReport1.StartReport
        Dim obj As New clsDatahandling

        ' Fills the report parameters Parcours and Spruch from options 2 and 3, and URL with a
        ' relative logo path.
        WebReport1.Report.SetParameterValue("Parcours", obj.Get_Option(2))

        WebReport1.Report.SetParameterValue("Spruch", obj.Get_Option(3))

        WebReport1.Report.SetParameterValue("URL", "..\bilder\reportlogo.jpg")

    End Sub

    Protected Sub RadButton1_Click(sender As Object, e As System.EventArgs) Handles RadButton1.Click


        Dim pdfexport As New PDFExport()

        ' Tab=3 sends the user to the third page, index 2, of the company-data view.
        Response.Redirect("~/Firmen/Firmendaten1.aspx?Tab=3")
    End Sub


End Class
