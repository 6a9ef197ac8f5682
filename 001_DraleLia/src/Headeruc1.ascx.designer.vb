Option Strict On
Option Explicit On


Partial Public Class Header1

    '''<summary>
    '''RadSkinManager1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeklaration aus dem Designer in die Code-Behinddatei verschieben.
    '''</remarks>
    Protected WithEvents RadSkinManager1 As Global.Telerik.Web.UI.RadSkinManager

    '''<summary>
    '''Image2 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeklaration aus dem Designer in die Code-Behinddatei verschieben.
    '''</remarks>
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''SiteTitle Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeklaration aus dem Designer in die Code-Behinddatei verschieben.
    '''</remarks>
    Protected WithEvents SiteTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUsername Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeklaration aus dem Designer in die Code-Behinddatei verschieben.
    '''</remarks>
    Protected WithEvents lblUsername As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblStrich Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeklaration aus dem Designer in die Code-Behinddatei verschieben.
    '''</remarks>
    Protected WithEvents lblStrich As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''HyperLink1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeindeklaration aus dem Designer in die Code-Behinddatei verschieben.
    '''</remarks>
    Protected WithEvents HyperLink1 As Global.System.Web.UI.WebControls.HyperLink
End Class
