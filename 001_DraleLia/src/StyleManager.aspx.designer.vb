Option Strict On
Option Explicit On


Partial Public Class StyleManager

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
    '''RadWindowManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadWindowManager1 As Global.Telerik.Web.UI.RadWindowManager

    '''<summary>
    '''ScriptManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Header1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header1

    '''<summary>
    '''Menu1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''RadComboBox1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadComboBox1 As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''RadButton1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadButton1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''Image1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Footer1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer
End Class
