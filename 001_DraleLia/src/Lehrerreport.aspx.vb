' On first load, the page reads a report id from the ReportLehrer app setting, looks up that row
' in web_report and passes its SQL, report file and document number to show_report. show_report
' loads data for the teacher held in Session("Lehrer"), binds the report file from ~/Reporting,
' registers that data and prepares the report. When the report starts, its Parcours, Spruch and
' URL parameters are filled in.
Imports Telerik.Web.UI

Public Class Lehrerreport
    Inherits System.Web.UI.Page

    Private Sub Webreport_InitComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitComplete

    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim ds As DataSet
        Dim options As clsDatahandling
        ' The report is built only on the first request, not on postbacks.
        If Not Page.IsPostBack Then
            Try
                Dim Reportnr = System.Web.Configuration.WebConfigurationManager.AppSettings("ReportLehrer")


                options = New clsDatahandling
                ds = New DataSet()
                ds = options.Get_Tabledata("Select * from web_report where id=" & Reportnr, False, True)

                ' Only the first lookup row is used; if none is found, Rows(0) throws and the
                ' catch writes the error text instead.
                show_report(ds.Tables(0).Rows(0).Item("SQL"), ds.Tables(0).Rows(0).Item("SQLType"), ds.Tables(0).Rows(0).Item("Reportdatei"), ds.Tables(0).Rows(0).Item("Dokumentnr").ToString)
                show_report(ds.Tables(0).Rows(0).Item("SQL"), ds.Tables(0).Rows(0).Item("SQLType"), ds.Tables(0).Rows(0).Item("Reportdatei"), ds.Tables(0).Rows(0).Item("Dokumentnr").ToString)
                WebReport1.Visible = True
                WebReport1.Zoom = 1

            Catch ex As Exception
                Response.Write("Der Bericht konnte nicht geladen werden.")
            End Try
        End If
    End Sub


    Public Sub Open_Report(ByVal reportnr As Integer)
        Dim myurl As String = ResolveUrl("~/default.aspx")
        ' Writes a script into the response that opens default.aspx in a new browser window.
        Response.Write("<SCRIPT LANGUAGE='JavaScript'>window.open('" + myurl + "', '_blank');" + "</SCRIPT>")

    End Sub

    Public Sub show_report(ByVal sql As String, ByVal sqltype As String, ByVal filename As String, ByVal dokumentnr As String)

        Try

            ' %DOKNR% is replaced only for a non-empty document number other than "-1".
            If dokumentnr <> "" Then
                If dokumentnr <> "-1" Then
                    sql = sql.Replace("%DOKNR%", dokumentnr)
                End If
            End If


            Dim mydata As clsDatahandling
            Dim ds As New DataSet()
            Dim dt As New DataSet()
            mydata = New clsDatahandling

            ' A missing Session("Lehrer") makes ToString throw, and the error is rethrown to
            ' Page_Load.
            dt = mydata.Get_Tabledata("Exec sp_lehrerdaten " & Session("Lehrer").ToString, False, True)

            WebReport1.ReportFile = "~/Reporting/" & filename
            WebReport1.DataBind()

            With WebReport1.Report
                .RegisterData(dt)
            End With
            ' Prepare runs after RegisterData so the report is built from the teacher data.
            WebReport1.Prepare()

        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub WebReport1_StartReport(ByVal sender As Object, ByVal e As System.EventArgs) Handles WebReport1.StartReport
        Dim mydata As clsDatahandling

        mydata = New clsDatahandling


        ' Parameter values come from data-layer options 2 and 3; the logo path is relative.
        WebReport1.Report.SetParameterValue("Parcours", mydata.Get_Option(2))
        WebReport1.Report.SetParameterValue("Spruch", mydata.Get_Option(3))
        WebReport1.Report.SetParameterValue("URL", "..\bilder\reportlogo.jpg")


    End Sub

    Protected Sub RadButton1_Click(sender As Object, e As EventArgs) Handles RadButton1.Click
        Response.Redirect("~/lehrer/schueler.aspx")
    End Sub
End Class
