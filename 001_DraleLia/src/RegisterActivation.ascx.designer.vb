Option Strict On
Option Explicit On


Partial Public Class RegisterActivation

    '''<summary>
    '''Panel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''HyperLink1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents HyperLink1 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Panel2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Register_as_Company-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents Register_as_Company As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''HyperLink2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents HyperLink2 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Panel3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtemail-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtemail As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''CV3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents CV3 As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''btnsend-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnsend As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''lblMessage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label
End Class
