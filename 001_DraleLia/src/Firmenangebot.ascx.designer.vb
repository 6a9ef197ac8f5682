Partial Public Class Firmenangebot

    '''<summary>
    '''Label1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''RadListBox1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadListBox1 As Global.Telerik.Web.UI.RadListBox

    '''<summary>
    '''RadButton2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadButton2 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadListBox2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadListBox2 As Global.Telerik.Web.UI.RadListBox

    '''<summary>
    '''RadListBox3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadListBox3 As Global.Telerik.Web.UI.RadListBox

    '''<summary>
    '''RadComboBox1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadComboBox1 As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''RadComboboxKlasse-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadComboboxKlasse As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''RadButton1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadButton1 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadButton4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadButton4 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadGrid1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadGrid1 As Global.Telerik.Web.UI.RadGrid

    '''<summary>
    '''EditSchuelerBemerkung-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents EditSchuelerBemerkung As Global.Telerik.Web.UI.GridTextBoxColumnEditor

    '''<summary>
    '''EditStandortBemerkung-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents EditStandortBemerkung As Global.Telerik.Web.UI.GridTextBoxColumnEditor

    '''<summary>
    '''RadButton3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadButton3 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadButton5-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadButton5 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''RadButton6-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadButton6 As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''SqlDataBerufe-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents SqlDataBerufe As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataZeiten-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents SqlDataZeiten As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataAnsprechpartner-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents SqlDataAnsprechpartner As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataFirmaBeruf-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents SqlDataFirmaBeruf As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''SqlDataSourceKlasse-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents SqlDataSourceKlasse As Global.System.Web.UI.WebControls.SqlDataSource

    '''<summary>
    '''RadWindowManager1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadWindowManager1 As Global.Telerik.Web.UI.RadWindowManager

    '''<summary>
    '''RadWindow1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents RadWindow1 As Global.Telerik.Web.UI.RadWindow

    '''<summary>
    '''SqlDataSourceAnzahl-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern das Feld in die Codedatei der Designerdatei (Firmenangebot.ascx.designer.vb) verschieben.
    '''</remarks>
    Protected WithEvents SqlDataSourceAnzahl As Global.System.Web.UI.WebControls.SqlDataSource
End Class
