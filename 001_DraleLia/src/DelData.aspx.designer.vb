Option Strict On
Option Explicit On

Partial Public Class DelData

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
    '''ScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''cbboxFirmen-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxFirmen As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbboxKlassen-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxKlassen As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbboxAnsprechpartner-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxAnsprechpartner As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbboxLehrer-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxLehrer As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbboxAngebot-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxAngebot As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbboxSchueler-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxSchueler As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbboxFirmenNotAktuell-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxFirmenNotAktuell As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''cbboxInaktieBerufsbilder-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxInaktieBerufsbilder As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btnZusammenfassung-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnZusammenfassung As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''cbboxDel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents cbboxDel As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Label1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren Feldeigenschaftendeklaration aus Designerdatei in Codebehind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer
End Class
