Imports RTE
Imports System.IO

Partial Class OptionTextEditor
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shared by all requests, so only one thread at a time writes through file number 1.
    ''' </summary>
    Private Shared ReadOnly FileNumberLock As New Object

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '/////////////////////////////////////
        'Datum: 20.01.2014
        'Bemerkung:
        'Anzeigen der Standardtexte in der Menüzeile und Externen Textdateien für die 
        '/////////////////////////////////////

        If Page.IsPostBack = False Then
            Dim studiim As New clsDatahandling
            Dim Studie As String

            Studie = studiim.Get_Option(8)

            ' A new GUID in "N" form (32 hex digits, no hyphens) gives each request its own file
            ' name under ~/temp.
            Dim rtfPath As String = Server.MapPath("~/temp") + "\8_" + System.Guid.NewGuid().ToString("N") + ".rtf"

            ' Write information to the per-request 8 rtf file.
            SyncLock FileNumberLock
                FileOpen(1, rtfPath, OpenMode.Output)
                WriteLine(1, Studie) ' Write string.
                FileClose(1)
            End SyncLock

            ' Rewrites the same file from the start with the plain option text, replacing what
            ' WriteLine wrote.
            Using writer As New StreamWriter(rtfPath)
                writer.Write(Studie)
                writer.Flush()
                writer.Close()
            End Using

            Editor1.LoadRTF(rtfPath)
            ' The file must exist until LoadRTF returns, so it is deleted only after loading.
            File.Delete(rtfPath)
        End If
    End Sub

    Private Sub Editor1_SaveButtonClick(sender As Object, e As EventArgs) Handles Editor1.SaveButtonClick

        Dim objRTF As New RTE.Convertor.RTF.HTML2RTF(Editor1.Text)

        Dim datahandling As New clsDatahandling

        ' Saves the converted RTF into the Inhalt column of the Optionen row with optionnr 8, the
        ' same option Page_Load reads.
        datahandling.UpdateTable("Optionen", "Inhalt", objRTF.RTF.ToString, True, "optionnr", 8)
    End Sub

End Class
