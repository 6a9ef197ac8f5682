Option Strict On
Option Explicit On


Partial Public Class Schulhaus

    '''<summary>
    '''Head1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''RadScriptManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''RadAjaxManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''RadAjaxLoadingPanel1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    '''<summary>
    '''Header1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header

    '''<summary>
    '''Menu1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''RadGrid1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''Footer1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer

    '''<summary>
    '''SqlDataSource1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource
End Class
