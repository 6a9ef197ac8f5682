Option Strict On
Option Explicit On


Partial Public Class Schueler

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.Telerik.Web.UI.RadScriptManager

    '''<summary>
    '''RadCodeBlock1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadCodeBlock1 As Global.Telerik.Web.UI.RadCodeBlock

    '''<summary>
    '''RadAjaxManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''RadAjaxLoadingPanel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadAjaxLoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    '''<summary>
    '''RadWindowManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadWindowManager1 As Global.Telerik.Web.UI.RadWindowManager

    '''<summary>
    '''RadWindow1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadWindow1 As Global.Telerik.Web.UI.RadWindow

    '''<summary>
    '''Header1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Header1 As Global.DraleLia.Header

    '''<summary>
    '''Menu1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Menu1 As Global.DraleLia.Menu1

    '''<summary>
    '''Panel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''RadComboBox1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadComboBox1 As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''lblklassestatus-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblklassestatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RadListBox1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadListBox1 As Global.Telerik.Web.UI.RadListBox

    '''<summary>
    '''chkAlleSchuler-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents chkAlleSchuler As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Panel2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''txtname-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtname As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''cbklasse-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents cbklasse As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''RadButton3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadButton3 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''btnneuerschueler-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnneuerschueler As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''txtvorname-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtvorname As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''cbKlassentyp-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents cbKlassentyp As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''txtBemerkung-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtBemerkung As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''chkaktiv-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents chkaktiv As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''RadButton1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadButton1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''Panel3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cbBeruf-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents cbBeruf As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''Label2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtBerufnr-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents txtBerufnr As Global.Telerik.Web.UI.RadTextBox

    '''<summary>
    '''btnInsertBeruf-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnInsertBeruf As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''lblschuelerstatus-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lblschuelerstatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''RadGridSchuelerberuf-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadGridSchuelerberuf As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''RadButton2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadButton2 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadButton4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents RadButton4 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''Footer1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Footer1 As Global.DraleLia.Footer

    '''<summary>
    '''SqlDataSource1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource1 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource2 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource3 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource4 As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSource5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um dies zu ändern, verschieben Sie die Feldeerklärung von der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SqlDataSource5 As Global.System.Web.UI.WebControls.SqlDataSource
End Class
