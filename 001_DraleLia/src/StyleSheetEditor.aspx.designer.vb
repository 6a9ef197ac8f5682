Option Strict On
Option Explicit On


Partial Public Class StyleSheetEditor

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
    '''Editor1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Editor1 As Global.RTE.Editor

    '''<summary>
    '''Footer1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Designfeld.
    '''Zum Modifizieren die Deklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer
End Class
