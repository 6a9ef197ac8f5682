Option Strict On
Option Explicit On

Partial Public Class Menu

    '''<summary>
    '''NavigationMenu-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Deklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents NavigationMenu As Global.System.Web.UI.WebControls.Menu
End Class
