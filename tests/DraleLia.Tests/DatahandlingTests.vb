Imports System.Data
Imports System.Data.SqlClient

''' <summary>clsDatahandling against the SQL Server stand-in (test.sh starts PostgreSQL and stubs/SqlServer).</summary>
Public Class DatahandlingTests
    Sub New()
        Sql("drop function if exists tds_aktive(); drop function if exists tds_ab(integer); drop table if exists tds_firma;
             create table tds_firma (nr integer primary key, name varchar(50), bemerkung text, aktiv boolean, erstellt_am timestamp, betrag numeric(10,2));
             insert into tds_firma values (1, 'Müller AG', 'lang', true, '2023-12-14 23:25:00', 12.5), (2, 'Beck', null, false, null, null), (3, 'Zaugg', '', true, null, 3);
             create function tds_aktive() returns setof tds_firma language sql as 'select * from tds_firma where aktiv order by nr';
             create function tds_ab(integer) returns setof tds_firma language sql as 'select * from tds_firma where nr >= $1 order by nr';
             create table if not exists key_tabelle (beschreibung varchar(50) primary key, key_wert integer);
             delete from key_tabelle where beschreibung = 'TdsTest'; insert into key_tabelle values ('TdsTest', 41)")
    End Sub

    <Fact>
    Public Sub Get_Tabledata_reads_a_table_with_its_types()
        Dim t = Datahandling().Get_Tabledata("tds_firma order by nr").Tables("Daten")

        Assert.Equal(3, t.Rows.Count)
        Dim r = t.Rows(0)
        Assert.Equal(Of Object)(1, r("nr"))
        Assert.Equal("Müller AG", r("Name"))
        Assert.Equal("lang", r("bemerkung"))
        Assert.True(r("aktiv") = True)
        Assert.Equal(Of Object)(New DateTime(2023, 12, 14, 23, 25, 0), r("erstellt_am"))
        Assert.Equal(Of Object)(12.5D, r("betrag"))
        Assert.Equal(DBNull.Value, t.Rows(1)("bemerkung"))
        Assert.False(t.Rows(1)("aktiv") = True)
    End Sub

    <Fact>
    Public Sub Get_Tabledata_runs_a_TSQL_string()
        Dim t = Datahandling().Get_Tabledata("Select top 1 [Nr], name + ' (' + bemerkung + ')' as Anzeige from dbo.[tds_firma] where aktiv=1 order by nr desc", False, True).Tables(0)

        Assert.Equal("Anzeige", t.Columns(1).ColumnName)
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(Of Object)(3, t.Rows(0)("Nr"))
        Assert.Equal("Zaugg ()", t.Rows(0)("Anzeige"))
    End Sub

    <Fact>
    Public Sub Get_Tabledata_calls_a_stored_procedure()
        Dim rpc = Datahandling().Get_Tabledata("tds_aktive", True).Tables(0)
        Dim exec = Datahandling().Get_Tabledata("Exec tds_ab 2", False, True).Tables(0)

        Assert.Equal({1, 3}, rpc.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("nr"))))
        Assert.Equal({2, 3}, exec.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("nr"))))
    End Sub

    <Fact>
    Public Sub Run_Statement_writes_and_returns_False_on_a_wrong_statement()
        Dim db = Datahandling()

        Assert.True(db.Run_Statement("Insert tds_firma(nr,name,aktiv,erstellt_am) values (4,'O''Neill',1,getdate())"))
        Assert.True(db.Run_Statement("Update tds_firma set aktiv=0 where nr = 1"))
        Assert.False(db.Run_Statement("Insert tds_firma(nr,name) values (4,'doppelt')"))
        Assert.False(db.Run_Statement("Update tds_firma set gibtsnicht=1"))

        Dim t = db.Get_Tabledata("tds_firma where aktiv=1 order by nr").Tables(0)
        Assert.Equal({3, 4}, t.Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("nr"))))
        Assert.Equal("O'Neill", t.Rows(1)("name"))
    End Sub

    <Fact>
    Public Sub Get_NewDBKey_counts_up_key_tabelle()
        Dim db = Datahandling()

        Assert.Equal(42, db.Get_NewDBKey("TdsTest"))
        Assert.Equal(43, db.Get_NewDBKey("TdsTest"))
        Assert.Equal(Of Object)(43, db.Get_Tabledata("key_tabelle where beschreibung='TdsTest'").Tables(0).Rows(0)("key_wert"))
    End Sub

    <Fact>
    Public Sub Get_Tabledata_throws_SqlException_for_a_wrong_statement()
        Dim ex = Assert.Throws(Of SqlException)(Sub() Datahandling().Get_Tabledata("gibtsnicht"))
        Assert.Contains("gibtsnicht", ex.Message)
    End Sub

    ''' <summary>clsDatahandling as the program makes it: its connection string from the configuration.</summary>
    Private Shared Function Datahandling() As DraleLia.clsDatahandling
        Dim d = New DraleLia.clsDatahandling()
        Dim port = Environment.GetEnvironmentVariable("TDS_PORT")
        If Not String.IsNullOrEmpty(port) Then d.Connectionstring = d.Connectionstring.Replace(",14330;", "," & port & ";")
        Return d
    End Function

    Private Shared Sub Sql(text As String)
        Using c = New SqlConnection(Datahandling().Connectionstring)
            c.Open()
            Call New SqlCommand(text, c).ExecuteNonQuery()
        End Using
    End Sub
End Class
