' Shows a FastReport web report picked from a Telerik tree of web_report rows. On first load, a
' numeric Reportnr query value selects a row whose SQL, query type, report file and document
' number go to show_report, which runs the query and registers the result with the report.
' Clicking a report node redirects back here with its id. Failures appear as a browser alert
' through ShowError.
Imports FastReport
Imports FastReport.Data
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Public Class Webreport
    Inherits System.Web.UI.Page

    Private Sub Webreport_InitComplete(sender As Object, e As EventArgs) Handles Me.InitComplete
        ' Expands the whole report tree once the controls are initialized.
        RadTreeView1.ExpandAllNodes()

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Postbacks such as node clicks skip report loading.
        If Not Page.IsPostBack Then
            Try
                If Request.QueryString("Reportnr") <> "" Then
                    Dim dh As New clsDatahandling
                    Dim ds As New DataSet
                    Dim reportId As Integer = 0
                    ' Query-string lookup ignores case, so both spellings read one value; a
                    ' non-numeric value leaves reportId at 0.
                    Integer.TryParse(Request.QueryString("ReportNr"), reportId)

                    ds = dh.Get_Tabledata("Select * from web_report where id=" & reportId.ToString, False, True)
                    ' If no row matches, this throws; the Catch below shows the message to the user
                    ' and no report is set up.
                    show_report(ds.Tables(0).Rows(0)("SQL"), ds.Tables(0).Rows(0)("SQLType"), ds.Tables(0).Rows(0)("Reportdatei"), ds.Tables(0).Rows(0)("Dokumentnr").ToString)
                    show_report(ds.Tables(0).Rows(0)("SQL"), ds.Tables(0).Rows(0)("SQLType"), ds.Tables(0).Rows(0)("Reportdatei"), ds.Tables(0).Rows(0)("Dokumentnr").ToString)
                    WebReport1.Visible = True
                    WebReport1.Zoom = 1.0F

                Else
                    WebReport1.Visible = False
                End If


            Catch ex As Exception
                ShowError(ex.Message)
            End Try

        End If

    End Sub

    Protected Sub RadTreeView1_NodeClick(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeView1.NodeClick
        Dim dh As New clsDatahandling
        Dim ds As New DataSet
        Dim nodeId As Integer = 0
        Integer.TryParse(RadTreeView1.SelectedNode.Value, nodeId)
        ds = dh.Get_Tabledata("Select * from web_report where id=" & nodeId.ToString, False, True)

        ' Rows with Folder True do nothing on click; otherwise the redirect starts a fresh request
        ' whose first-load path shows that report.
        If ds.Tables(0).Rows(0)("Folder") = False Then
            Session("Reportnr") = RadTreeView1.SelectedNode.Value
            Response.Redirect("~/Administration/Webreport.aspx?Reportnr=" & RadTreeView1.SelectedNode.Value.ToString)

        End If

    End Sub
    Sub Open_Report(ByVal reportnr As Integer)

        Dim url As String = Server.MapPath("/default.aspx")

        Response.Write("<SCRIPT LANGUAGE='JavaScript'>window.open('" + url + "', '_blank');</SCRIPT>")

    End Sub


    Private Sub RadTreeView1_NodeCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.RadTreeNodeEventArgs) Handles RadTreeView1.NodeCreated
        e.Node.Expanded = True
    End Sub

    Sub show_report(sql As String, sqltype As String, filename As String, dokumentnr As String)
        Try
            ' %DOKNR% in the stored SQL becomes the document number unless it is empty or "-1";
            ' e.g. "nr=%DOKNR%" with "42" becomes "nr=42".
            If dokumentnr <> "" Then
                If dokumentnr <> "-1" Then
                    sql = sql.Replace("%DOKNR%", dokumentnr)
                End If
            End If

            Dim fr_data As New System.Data.DataSet
            Dim fr_table As New System.Data.DataSet
            Dim dh As New clsDatahandling
            ' The stored type picks Get_Tabledata's flags: "SP" passes True, False; "SQL" passes
            ' False, True; anything else passes False, False.
            If sqltype = "SP" Then
                fr_table = dh.Get_Tabledata(sql, True, False)
            ElseIf sqltype = "SQL" Then
                fr_table = dh.Get_Tabledata(sql, False, True)

            Else
                fr_table = dh.Get_Tabledata(sql, False, False)
            End If

            WebReport1.Prepare()
            WebReport1.ReportFile = "~/Reporting/" & filename
            WebReport1.DataBind()
            Dim report As Report = WebReport1.Report
            ' Registering the result makes its tables data sources of the report file loaded from
            ' ~/Reporting.
            report.RegisterData(fr_table)

        Catch ex As Exception
            ShowError(ex.Message)
        End Try
    End Sub

    Private Sub ShowError(ByVal message As String)
        ' JavaScriptStringEncode escapes quotes so the message cannot end the alert string; the
        ' fixed key keeps only the first error per request.
        ClientScript.RegisterStartupScript(Me.GetType(), "reporterror", "alert('" & HttpUtility.JavaScriptStringEncode(message) & "');", True)
    End Sub


    Private Sub WebReport1_StartReport(sender As Object, e As EventArgs) Handles WebReport1.StartReport
        Dim dh As New clsDatahandling
        ' Runs as the report starts, filling two parameters from stored options and one with a
        ' relative logo path.
        WebReport1.Report.SetParameterValue("Parcours", dh.Get_Option(2))
        WebReport1.Report.SetParameterValue("Spruch", dh.Get_Option(3))
        WebReport1.Report.SetParameterValue("URL", "..\bilder\reportlogo.jpg")
    End Sub
End Class
