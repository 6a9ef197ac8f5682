Option Strict On
Option Explicit On


Partial Public Class Stammdaten

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''RadWindowManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadWindowManager1 As Global.Telerik.Web.UI.RadWindowManager

    '''<summary>
    '''ScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header1

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''Label3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtAnredea-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtAnredea As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''Panel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''DropSchulhaus-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DropSchulhaus As Global.Telerik.Web.UI.GridDropDownListColumnEditor

    '''<summary>
    '''RadPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''RadGrid1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''txtName-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtName As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''txtVorname-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtVorname As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''Label4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RadComboBox1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadComboBox1 As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''txtTelefon-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtTelefon As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''Label1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNatel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtNatel As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''Label2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEMail-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtEMail As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''btnSpeichern-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnSpeichern As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer

    '''<summary>
    '''SqlDataSource1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource2 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource3 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSourceAnzahl-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSourceAnzahl As Global.System.Web.UI.WebControls.SqlDataSource
End Class
