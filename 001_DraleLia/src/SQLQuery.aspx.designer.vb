Option Strict On
Option Explicit On


Partial Public Class SQLQuery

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
    '''ScriptManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''RadTextBox1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadTextBox1 As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''RadButton1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadButton1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadGrid1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''Label1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Footer1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer
End Class
