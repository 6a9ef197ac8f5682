Option Strict On
Option Explicit On


Partial Public Class Firmenreport

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''Panel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''WebReport1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents WebReport1 As Global.FastReport.Web.WebReport

    '''<summary>
    '''RadButton1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadButton1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer

    '''<summary>
    '''SqlDataSource1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Wird verschoben in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource
End Class
