Option Strict On
Option Explicit On

Partial Public Class Report_Definition

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''mainForm-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents mainForm As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''RadGrid1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''EditSQL-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents EditSQL As Global.Telerik.Web.UI.GridTextBoxColumnEditor

    '''<summary>
    '''DropDokumentnr-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DropDokumentnr As Global.Telerik.Web.UI.GridDropDownListColumnEditor

    '''<summary>
    '''FileUpload1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FileUpload1 As Global.System.Web.UI.WebControls.FileUpload

    '''<summary>
    '''btnUppload-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnUppload As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer

    '''<summary>
    '''SqlDataSource1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Felddeklaration von der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource2 As Global.System.Web.UI.WebControls.SqlDataSource
End Class
