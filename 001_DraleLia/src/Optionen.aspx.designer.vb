Partial Public Class Optionen

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in eine Code-Datei.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in eine Code-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in eine Code-Datei.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in eine Code-Datei.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in eine Code-Datei.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''RadGrid1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in eine Code-Datei.
    '''</remarks>
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in eine Code-Datei.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer

    '''<summary>
    '''SqlDataSource1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern verschieben Sie die Felddeklaration von der Designerdatei in eine Code-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource
End Class
