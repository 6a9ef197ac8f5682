Option Strict On
Option Explicit On

Partial Public Class Berufsverwaltung

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''RadScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''RadAjaxManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''RadAjaxLoadingPanel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header1

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''RadGrid1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''DropKlasse-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents DropKlasse As Global.Telerik.Web.UI.GridDropDownListColumnEditor

    '''<summary>
    '''EditBezeichnung-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents EditBezeichnung As Global.Telerik.Web.UI.GridTextBoxColumnEditor

    '''<summary>
    '''EditLehrjahre-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents EditLehrjahre As Global.Telerik.Web.UI.GridNumericColumnEditor

    '''<summary>
    '''EditBemerkung-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents EditBemerkung As Global.Telerik.Web.UI.GridTextBoxColumnEditor

    '''<summary>
    '''EditAnmerkung-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents EditAnmerkung As Global.Telerik.Web.UI.GridTextBoxColumnEditor

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer

    '''<summary>
    '''SqlDataSource1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents SqlDataSource2 As Global.System.Web.UI.WebControls.SqlDataSource
End Class
