Option Strict On
Option Explicit On


Partial Public Class KontoInformationen

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''ValidationSummary1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''txtBenutzername-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtBenutzername As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CV1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents CV1 As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''txtPasswort-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtPasswort As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Regex3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Regex3 As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''txtPasswort1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtPasswort1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CompareValidator1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents CompareValidator1 As Global.System.Web.UI.WebControls.CompareValidator

    '''<summary>
    '''txtEMail-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtEMail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Eegex1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Eegex1 As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''RadCaptcha1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents RadCaptcha1 As Global.Telerik.Web.UI.RadCaptcha

    '''<summary>
    '''btnSave-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnSave As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftsdeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer
End Class
