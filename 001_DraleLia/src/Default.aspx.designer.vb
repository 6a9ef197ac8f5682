Option Strict On
Option Explicit On

Partial Public Class _Default

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''RadWindowManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadWindowManager1 As Global.Telerik.Web.UI.RadWindowManager

    '''<summary>
    '''ScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header1

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''lbltitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lbltitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtBenutzername-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtBenutzername As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''txtPasswort-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtPasswort As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''RadButton1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadButton1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''HyperLink1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents HyperLink1 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lblErrormessage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblErrormessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''HyperLink2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents HyperLink2 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''HyperLink3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents HyperLink3 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''LnkFirmen-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents LnkFirmen As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lnkLehrer-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lnkLehrer As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Panel1a-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Panel1a As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RadButton2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadButton2 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''Panel2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer
End Class
