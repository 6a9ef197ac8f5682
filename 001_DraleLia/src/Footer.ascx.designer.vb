Option Strict On
Option Explicit On

Partial Public Class Footer

    '''<summary>
    '''ImageMap1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ImageMap1 As Global.System.Web.UI.WebControls.ImageMap

    '''<summary>
    '''HyperLink1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Inhalt des Felds aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents HyperLink1 As Global.System.Web.UI.WebControls.HyperLink
End Class
