Imports System
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.Configuration
Imports System.IO
''' <summary>
''' Every method follows the same pattern: it builds a fresh SqlConnection from Connectionstring,
''' opens it, runs one or more commands, and closes it. Results come back as DataSets or DataTables,
''' as a Boolean or Integer status, or as a string. Many methods catch every exception and return a
''' sentinel instead (False, Nothing, 0, -1 or an empty string). The others let the exception reach
''' the caller, so callers must know which kind they are calling.
''' </summary>
Public Class clsDatahandling
    ''' <summary>
    ''' Filled once by the constructor and read again by every method at call time. Assigning a
    ''' different value after construction therefore redirects all later calls.
    ''' </summary>
    Public Connectionstring As String
    ''' <summary>
    ''' The connection string is resolved once here, not on each query.
    ''' </summary>
    Sub New()
        Connectionstring = Get_Connectionstring()
    End Sub
    ''' <summary>
    ''' There is no As clause, so the result is an Object holding whatever rs received. If the
    ''' configuration has no connection strings at all, rs is never assigned and Nothing is
    ''' returned. A present but empty entry yields an empty string after the message.
    ''' </summary>
    Function Get_Connectionstring()
        Dim rsm As ConnectionStringSettings
        Dim rs

        ' The web configuration is opened for the virtual path "~/MyWebSiteRoot". The connection
        ' strings visible there are the ones this lookup can find.
        Dim configuration As Configuration =
  WebConfigurationManager.OpenWebConfiguration("~/MyWebSiteRoot")
        ' Only when at least one connection string is configured does the code look for the named
        ' entry.
        If configuration.ConnectionStrings.ConnectionStrings.Count > 0 Then
            ' Get the connection information.
            rsm = configuration.ConnectionStrings.ConnectionStrings("LPConnectionString")

            ' Connect.
            If Not rsm.ConnectionString = Nothing Then
                rs = rsm.ConnectionString
            Else
                ' Shows a message box stating that no connection string exists, then falls back to
                ' an empty string so that the constructor still completes.
                MsgBox("Kein Connetionstring vorhanden")
                rs = ""
            End If
        Else
        End If
        Return rs
    End Function
    ''' <summary>
    ''' Has three modes, chosen by the flags. With no flags, Tablename is a table and all its rows
    ''' are selected. With StoredProc set, Tablename is the procedure name. With is_SQL_String set,
    ''' Tablename is the complete SQL text. is_SQL_String is applied last, so it wins when both
    ''' flags are set, and in that case the CommandType stays StoredProcedure. The result always
    ''' lands in a table named "Daten" at index 0. For example, Get_Tabledata("Beruf") runs "Select
    ''' * from Beruf".
    ''' </summary>
    Function Get_Tabledata(ByVal Tablename As String, Optional ByVal StoredProc As Boolean = False, Optional ByVal is_SQL_String As Boolean = False) As DataSet
        Dim dbConnection As New SqlConnection()
        Dim tmpTable As DataTable
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        ' The connection is opened explicitly before Fill. A DataAdapter leaves an already-open
        ' connection open, which is why the Close after Fill is required.
        dbConnection.Open()

        ' The adapter is created with empty select text only to bind it to the connection. The
        ' real command is attached through SelectCommand below.
        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        If StoredProc Then
            objCmd.CommandType = CommandType.StoredProcedure
            objCmd.CommandText = Tablename
        Else
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = "Select * from " & Tablename
        End If
        ' Checked after the StoredProc branch so that raw SQL text replaces whatever command text
        ' that branch set.
        If is_SQL_String Then
            objCmd.CommandText = Tablename
        End If
        objDA.SelectCommand = objCmd

        ' There is no Try, so failures in Open or Fill reach the caller directly.
        objDA.Fill(myDataSet, "Daten")
        dbConnection.Close()
        Return myDataSet
    End Function
    ''' <summary>
    ''' Runs any statement that returns no rows. The affected-row count is discarded, and every
    ''' exception is reduced to False, so the caller learns only whether the statement succeeded.
    ''' </summary>
    Function Run_Statement(ByVal Statement As String) As Boolean
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand

            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()


            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandText = Statement

            ' ExecuteNonQuery runs the statement text as given, with CommandType left at its
            ' default of Text.
            objCmd.ExecuteNonQuery()
            dbConnection.Close()
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Issues keys from a counter table with one row per description in key_tabelle. It reads
    ''' key_wert, adds one, writes the new value back and returns it. For example, a stored 41
    ''' becomes 42, and 42 is returned. If no row matches, Rows(0) throws and the exception reaches
    ''' the caller.
    ''' </summary>
    Function Get_NewDBKey(ByVal Tablename As String) As Integer
        Dim dbConnection As New SqlConnection()
        Dim k As DataSet
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand
        Dim Keyvalue

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()


        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.Text
        objCmd.CommandText = "Select key_wert from key_tabelle where beschreibung=@beschreibung"
        ' A parameter whose value is Nothing is not sent to the server at all, so Nothing is
        ' replaced by an empty string to keep @beschreibung bound.
        objCmd.Parameters.AddWithValue("@beschreibung", If(Tablename, ""))
        objDA.SelectCommand = objCmd

        objDA.Fill(myDataSet, "Daten")
        ' Keyvalue is an untyped Object. The addition on the next line is resolved at run time
        ' from the column's actual type.
        Keyvalue = myDataSet.Tables(0).Rows(0)(0)
        Keyvalue = Keyvalue + 1
        ' The same command object is reused, so the @beschreibung parameter added above is still
        ' attached and selects the same counter row for the update.
        objCmd.CommandText = "Update key_tabelle set key_wert = " & Keyvalue.ToString & " where beschreibung=@beschreibung"
        objCmd.ExecuteNonQuery()
        dbConnection.Close()

        ' The Object is implicitly narrowed to Integer on return.
        Return Keyvalue
    End Function
    ''' <summary>
    ''' Returns the next free value for a numeric key column, computed as the highest existing value
    ''' plus one. For example, a highest key of 17 returns 18. An empty table makes Rows(0) throw,
    ''' and the catch turns that into 0. A NULL in the top row fails the Integer conversion and also
    ''' yields 0.
    ''' </summary>
    Function Get_LastKey(ByVal Tablename As String, ByVal fieldname As String) As Integer
        Dim dbConnection As New SqlConnection()
        Dim lngResult As Integer
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()

        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.Text
        ' TOP 1 with a descending ORDER BY picks the maximum value of fieldname. Both names are
        ' inserted into the SQL text as given.
        objCmd.CommandText = "Select top 1 " & fieldname & " from " & Tablename & " order by " & fieldname & " desc"
        objDA.SelectCommand = objCmd

        objDA.Fill(myDataSet, "Daten")
        lngResult = 0
        Try
            lngResult = myDataSet.Tables(0).Rows(0)(0)
            lngResult = lngResult + 1
        Catch ex As Exception
            lngResult = 0
        End Try
        objCmd.Dispose()
        dbConnection.Close()
        myDataSet.Dispose()
        Return lngResult
    End Function
    ''' <summary>
    ''' Returns the active web_menu entries of type 1 together with those of the requested type.
    ''' Ordering by menutype then sort lists the type-1 entries first whenever Menutype is greater
    ''' than 1. For example, Menutype 3 yields all active type-1 rows followed by all active type-3
    ''' rows. Menutype 1 yields only type-1 rows.
    ''' </summary>
    Function Get_Menu(ByVal Menutype As Integer) As DataTable
        Dim dbConnection As New SqlConnection()
        Dim t As DataSet
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()


        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.Text
        ' Menutype is an Integer, so its ToString contributes only digits to the condition.
        objCmd.CommandText = "Select * from web_menu where aktiv=1 and ( menutype=1 or menutype = " & Menutype.ToString & ") order by menutype, sort"
        objDA.SelectCommand = objCmd

        objDA.Fill(myDataSet, "Daten")
        objCmd.Dispose()
        dbConnection.Close()
        Return myDataSet.Tables(0)
    End Function
    ''' <summary>
    ''' Creates a firma row under a caller-supplied key, with aktiv 1 and mutierer 1. Both
    ''' timestamps come from the server's getdate(). Any exception, for example the insert being
    ''' rejected, returns False.
    ''' </summary>
    Function Insert_Firma(keyvalue As Integer) As Boolean
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "Insert into firma (firmanr, aktiv, erstellt_am, mutiert_am, mutierer) values(" & keyvalue.ToString & ",1,getdate(),getdate(),1)"
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' There is no As clause, so the True or False result is returned boxed as Object. The update
    ''' marks one firm as aktuell and records userid as the last modifier.
    ''' </summary>
    Function Firma_aktivieren(firmanr As Integer, userid As Integer)
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "update firma set aktuell=1, mutiert_am=getdate(), mutierer=" & userid.ToString & " where firmanr=" & firmanr.ToString
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Clears aktuell on every firm that is currently both aktiv and aktuell, not on a single firm.
    ''' The result is boxed as Object, as in Firma_aktivieren.
    ''' </summary>
    Function Firmen_Inaktivieren(userid As Integer)
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            ' Rows with aktiv=0 are left untouched, so their aktuell value is preserved.
            strSQL = "update firma set aktuell=0, mutiert_am=getdate(), mutierer=" & userid.ToString & " where aktiv=1 and aktuell=1"
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rows are deactivated by setting aktiv=0, not removed. The subquery matches every offer whose
    ''' firm has aktiv=0 or aktuell=0. Running it right after Firmen_Inaktivieren therefore
    ''' deactivates the offers of every firm that call just marked as not current.
    ''' </summary>
    Function Inaktive_Berufsangebote_loeschen(userid As Integer)
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "update firmaberuf set aktiv=0, mutiert_am=getdate(),mutierer=" & userid.ToString & " where firmaberuf.firmanr in (select firmanr from firma where aktiv=0 or aktuell=0)"
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns every column of one firma row. An unknown number gives an empty table, and any
    ''' exception gives Nothing, so callers must handle both cases.
    ''' </summary>
    Function Get_Firma(Firmanr As Integer) As DataTable
        Try

            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            myDataSet.Tables.Clear()
            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = "Select * from firma where firmanr=" & Firmanr.ToString
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Daten")

            objCmd.Dispose()
            dbConnection.Close()
            Return myDataSet.Tables(0)

        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Lists number and first name line for every firm, with no aktiv filter and no ORDER BY, so
    ''' the row order is up to the server.
    ''' </summary>
    Function Get_Firmenliste() As DataTable
        Try

            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            myDataSet.Tables.Clear()
            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = "Select FirmaNr, NameZ1 from firma "
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Daten")

            objCmd.Dispose()
            dbConnection.Close()
            Return myDataSet.Tables(0)

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The five text values are sent as parameters, each mapped from Nothing to an empty string.
    ''' Only the Integer firm number is concatenated into the text. The result is True or False
    ''' boxed as Object.
    ''' </summary>
    Function Insert_Ansprechpartner(Firmanr As Integer, name As String, vorname As String, telefon As String, email As String, anrede As String)
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "Insert into Ansprechpartner (firmanr, name, vorname, tel, email, anrede, erstellt_am, mutiert_am, aktiv)"
            strSQL = strSQL & " values(" & Firmanr.ToString & ", @name,@vorname,@telefon,@email,@anrede,getdate(),getdate(),1)"
            objCmd.Parameters.AddWithValue("@name", If(name, ""))
            objCmd.Parameters.AddWithValue("@vorname", If(vorname, ""))
            objCmd.Parameters.AddWithValue("@telefon", If(telefon, ""))
            objCmd.Parameters.AddWithValue("@email", If(email, ""))
            objCmd.Parameters.AddWithValue("@anrede", If(anrede, ""))
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates an offer row with a key drawn from the FirmaBeruf counter. The klassenr column is
    ''' written from the argument.
    ''' </summary>
    Function Insert_FirmaBeruf(Firmanr As Integer, berufnr As Integer, ansprechpartnernr As Integer, zeitnr As Integer, anzahl As Integer, klassenr As Integer, userid As Integer)
        Try
            Dim myDataSet As New DataSet()
            myDataSet = Get_Tabledata("Select KlasseNr from Beruf where berufnr=" & berufnr.ToString, False, True)
            myDataSet.Dispose()
            ' The counter is advanced before the insert runs. If the insert then fails, that key
            ' number is consumed anyway and the sequence gets a gap.
            Dim newkey As Integer = Get_NewDBKey("FirmaBeruf")
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "Insert into FirmaBeruf ( FirmaBerufnr, FirmaNr, Berufnr, AnsprechpartnerNr, ZeitNr, Bemerkung, Aktiv, Erstellt_am, Mutiert_am, Mutierer, Anzahl, klassenr)"
            ' Bemerkung is written as an empty string and Aktiv as 1. Now is converted to text in
            ' the current culture's date format and quoted, so the server must be able to parse
            ' that format.
            strSQL = strSQL & " values(" & newkey.ToString & ", " & Firmanr.ToString & "," & berufnr.ToString & "," & ansprechpartnernr.ToString & "," & zeitnr.ToString & ",'',1,'" & Now & "','" & Now & "'," & userid.ToString & "," & anzahl.ToString & "," & klassenr.ToString & ")"
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Calls the stored procedure verify_klasse with the class number as an Int parameter and
    ''' returns the first cell of its first result set, converted to String. There is no Try, so an
    ''' empty result set makes Rows(0) throw to the caller.
    ''' </summary>
    Function verify_klasse(klassenr As Integer) As String
        Dim dbConnection As New SqlConnection()
        Dim tmpTable As DataTable
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()

        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.StoredProcedure

        objCmd.CommandText = "verify_klasse"
        objCmd.Parameters.Add("@klassenr", SqlDbType.Int)
        objCmd.Parameters(0).Value = klassenr

        objDA.SelectCommand = objCmd

        objDA.Fill(myDataSet, "Daten")

        Return myDataSet.Tables(0).Rows(0)(0)

    End Function
    ''' <summary>
    ''' Inserts a placeholder pupil named "*** Neuer Schüler" with an empty first name and returns
    ''' the number it received. That number is taken from Get_Last_Schueler, which relies on the new
    ''' row having the highest SchuelerNr. A failed insert returns -1, while a failed lookup
    ''' afterwards returns 0.
    ''' </summary>
    Function Insert_Schueler(klassenr As Integer, klassentyp As Integer) As Integer
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "Insert into schueler (name, vorname, klassenr, klassentyp, bemerkung, aktiv, erstellt_am, mutiert_am, mutierer) values('*** Neuer Schüler',''," & klassenr.ToString & "," & klassentyp.ToString & ",'',1,getdate(),getdate(),1)"
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()

            ' Runs on a separate connection after the insert has completed, so the new row is
            ' already visible to it.
            Return Get_Last_Schueler()
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest SchuelerNr, or 0 when the table is empty or any error occurs.
    ''' </summary>
    Function Get_Last_Schueler() As Integer
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand
            Dim DescLine As String = ""
            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text
            DescLine = "SELECT top 1 SchuelerNr "
            DescLine &= "FROM Schueler "

            DescLine &= "ORDER BY Schuelernr desc"


            ' Sets the text on the adapter's own SelectCommand, which the adapter constructor
            ' created already bound to dbConnection. objCmd is not involved in this query.
            objDA.SelectCommand.CommandText = DescLine
            objDA.Fill(myDataSet, "Daten")

            objCmd.Dispose()
            dbConnection.Close()
            Return myDataSet.Tables(0).Rows(0)(0)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns all pupils of every class, active or not, sorted by surname and then first name.
    ''' Returns Nothing on any error.
    ''' </summary>
    Function Get_Schueler_By_Schueler() As DataTable
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand
            Dim DescLine As String = ""
            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            DescLine = "SELECT Schueler.SchuelerNr, Schueler.KlasseNr, Schueler.Name, Schueler.Vorname, "
            DescLine &= "Schueler.Bemerkung, Schueler.Aktiv, Schueler.Erstellt_am, Schueler.Mutiert_am, Schueler.Mutierer "
            DescLine &= "FROM Schueler "

            DescLine &= "ORDER BY Schueler.Name, Schueler.Vorname"


            objDA.SelectCommand.CommandText = DescLine
            objDA.Fill(myDataSet, "Daten")

            objCmd.Dispose()
            dbConnection.Close()
            Return myDataSet.Tables(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Computes the next priority number for a pupil as the highest active prioritaet plus one. For
    ''' example, active priorities 1, 2 and 3 yield 4. Inactive rows are ignored, so a number held
    ''' only by an inactive row can be issued again.
    ''' </summary>
    Function Get_Last_Schulerberuf_Priority_By_Schuler(Schulernrnr As Integer) As Integer
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand
            Dim DescLine As String = ""

            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            DescLine = "SELECT top 1 prioritaet from schuelerberuf where aktiv=1 and schuelernr=" & Schulernrnr.ToString & " order by prioritaet desc"

            objDA.SelectCommand.CommandText = DescLine
            objDA.Fill(myDataSet, "Daten")

            objCmd.Dispose()
            dbConnection.Close()
            Try
                ' With no active rows, Rows(0) throws and the inner catch returns 1, making 1 the
                ' starting priority. The outer catch also returns 1, so connection failures look
                ' the same as "no rows yet".
                Return myDataSet.Tables(0).Rows(0)(0) + 1
            Catch ex As Exception
                Return 1
            End Try
        Catch ex As Exception
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' Returns at most one pupil, or an empty table when the number is unknown. Returns Nothing on
    ''' any error.
    ''' </summary>
    Function Get_Schueler_By_Schuelernr(nr As Integer) As DataTable
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand
            Dim DescLine As String = ""
            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            DescLine = "SELECT SchuelerNr, KlasseNr, Name, Vorname, "
            DescLine &= "Bemerkung, Aktiv, Erstellt_am, Mutiert_am, Mutierer "
            DescLine &= "FROM Schueler "
            DescLine &= "where schuelernr=" & nr.ToString


            objDA.SelectCommand.CommandText = DescLine
            objDA.Fill(myDataSet, "Daten")

            objCmd.Dispose()
            dbConnection.Close()
            Return myDataSet.Tables(0)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' The INNER JOIN drops any SchuelerBeruf row whose BerufNr has no Beruf row. Active and
    ''' inactive choices are both returned, and the profession name is exposed under the alias
    ''' Beruf.
    ''' </summary>
    Function Get_Schuelerberuf(Schuelernr As Integer) As DataTable
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand
            Dim DescLine As String = ""
            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            DescLine = "SELECT SchuelerBeruf.SchuelerBerufNr, SchuelerBeruf.SchuelerNr, SchuelerBeruf.BerufNr, SchuelerBeruf.Bemerkung, SchuelerBeruf.Aktiv, SchuelerBeruf.Erstellt_am, "
            DescLine &= "SchuelerBeruf.Mutiert_am, SchuelerBeruf.Mutierer, SchuelerBeruf.Prioritaet, Beruf.Bezeichnung AS Beruf FROM SchuelerBeruf INNER JOIN "
            DescLine &= "Beruf ON SchuelerBeruf.BerufNr = Beruf.Berufnr WHERE SchuelerBeruf.SchuelerNr = " & Schuelernr.ToString


            objDA.SelectCommand.CommandText = DescLine
            objDA.Fill(myDataSet, "Daten")

            objCmd.Dispose()
            dbConnection.Close()
            Return myDataSet.Tables(0)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Calls the stored procedure verify_schueler with the pupil number, the same way verify_klasse
    ''' is called. The first cell of its result is returned as String, and errors reach the caller.
    ''' </summary>
    Function Verify_Schueler(schuelernr As Integer) As String
        Dim dbConnection As New SqlConnection()
        Dim tmpTable As DataTable
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand
        Dim DescLine As String = ""
        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()

        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.StoredProcedure

        objCmd.CommandText = "verify_schueler"
        objCmd.Parameters.Add("@schuelernr", SqlDbType.Int)
        objCmd.Parameters(0).Value = schuelernr

        objDA.SelectCommand = objCmd

        objDA.Fill(myDataSet, "Daten")

        Return myDataSet.Tables(0).Rows(0)(0)
    End Function
    ''' <summary>
    ''' The function is declared Integer but returns Booleans. Visual Basic converts True to -1 and
    ''' False to 0, so callers see -1 on success. New accounts get provisorisch 1, which keeps
    ''' Check_User from accepting them until User_Activation clears the flag.
    ''' </summary>
    Function Insert_Web_User(Username As String, password As String, usertype As Integer, firmanr As Integer, lehrernr As Integer) As Integer
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            ' Username and password go in as parameters. The numeric fields and the
            ' culture-formatted Now text are concatenated into the statement.
            strSQL = "Insert into web_user (username, passwort, usertype, provisorisch, firmanr, lehrernr, erstellt_am, mutiert_am, aktiv, verifystring) values ("
            strSQL = strSQL & "@username,"
            strSQL = strSQL & "@passwort,"
            strSQL = strSQL & usertype.ToString & ","

            strSQL = strSQL & "1,"

            strSQL = strSQL & firmanr.ToString & ","
            strSQL = strSQL & lehrernr.ToString & ","
            strSQL = strSQL & "'" & Now() & "',"
            strSQL = strSQL & "'" & Now() & "',"

            strSQL = strSQL & "1,'')"
            objCmd.Parameters.AddWithValue("@username", If(Username, ""))
            objCmd.Parameters.AddWithValue("@passwort", If(password, ""))
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the eintragnr of an account whose username and password both equal the given values
    ''' and which is non-provisional and active, or -1 if none matches. If several rows match, the
    ''' first one returned by the server is used.
    ''' </summary>
    Function Check_User(ByVal Userid As String, ByVal UserPassword As String) As Integer
        Dim dbConnection As New SqlConnection()
        Dim lngResult As Integer
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()

        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.Text
        objCmd.CommandText = "Select eintragnr from web_user where provisorisch=0 and aktiv=1 and username=@username and passwort=@passwort"
        objCmd.Parameters.AddWithValue("@username", If(Userid, ""))
        objCmd.Parameters.AddWithValue("@passwort", If(UserPassword, ""))
        objDA.SelectCommand = objCmd

        objDA.Fill(myDataSet, "Daten")
        ' -1 is the "no match" sentinel. A real eintragnr from the table is returned otherwise.
        If myDataSet.Tables(0).Rows.Count = 0 Then
            lngResult = -1
        Else
            lngResult = myDataSet.Tables(0).Rows(0)(0)
        End If
        objCmd.Dispose()
        dbConnection.Close()
        myDataSet.Dispose()

        Return lngResult
    End Function
    ''' <summary>
    ''' Finds the account by its verifystring. It returns False if there is none, or if the first
    ''' match is already non-provisional. Otherwise it clears provisorisch through UpdateTable and
    ''' returns True once that update has been issued.
    ''' </summary>
    Function User_Activation(key As String) As Boolean
        Dim dbConnection As New SqlConnection()
        Dim lngResult As Integer
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()

        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.Text
        objCmd.CommandText = "Select * from web_user where verifystring=@verifystring"
        objCmd.Parameters.AddWithValue("@verifystring", If(key, ""))
        objDA.SelectCommand = objCmd

        objDA.Fill(myDataSet, "Daten")
        ' The connection is closed here because the rest of the method only reads the filled
        ' DataSet, and UpdateTable opens its own connection.
        dbConnection.Close()
        If myDataSet.Tables(0).Rows.Count = 0 Then
            Return False
        Else
            If myDataSet.Tables(0).Rows(0)("Provisorisch") = False Then
                Return False
            Else
                ' Column 0 of the Select * result is passed as the key value matched against
                ' Eintragnr. The literal "0" is embedded unquoted because stringvalue is False.
                UpdateTable("web_user", "provisorisch", "0", False, "Eintragnr", myDataSet.Tables(0).Rows(0)(0))
                Return True
            End If

        End If
    End Function
    ''' <summary>
    ''' Returns the firm number, teacher number and usertype of one account as a DataTable, or an
    ''' empty table if the eintragnr is unknown.
    ''' </summary>
    Function Get_UserUsertype(Eintragnr As Integer) As DataTable
        Dim dbConnection As New SqlConnection()
        Dim lngResult As Integer
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()

        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.Text
        objCmd.CommandText = "Select Firmanr, lehrernr, usertype from web_user where eintragnr = " & Eintragnr.ToString
        objDA.SelectCommand = objCmd

        objDA.Fill(myDataSet, "Daten")
        objCmd.Dispose()
        dbConnection.Close()
        myDataSet.Dispose()
        Return myDataSet.Tables(0)
    End Function
    Function UpdateTable(Tablename As String, Fieldname As String, fieldvalue As String, stringvalue As Boolean, KeyField As String, KeyValue As Integer) As Boolean
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "Update " & Tablename & " set " & Fieldname & "="
            If stringvalue Then
                strSQL = strSQL & "@fieldvalue"
                objCmd.Parameters.AddWithValue("@fieldvalue", If(fieldvalue, ""))
            Else
                strSQL = strSQL & fieldvalue
            End If
            strSQL = strSQL & " where " & KeyField & " = " & KeyValue.ToString
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Formats with a four-digit year, two-digit month and day, and a 24-hour clock. The fixed
    ''' layout does not depend on the current culture.
    ''' </summary>
    Function ConvertDate(ByVal indate As Date) As String
        Return Format(indate, "yyyy-MM-dd HH:mm:ss")

    End Function
    ''' <summary>
    ''' Creates an otherwise empty record with the next key from Get_LastKey and returns that key.
    ''' An empty table gets key 0, so a 0 result can mean either a first row inserted under key 0 or
    ''' a failed insert.
    ''' </summary>
    Function Insert_new_record(ByVal Tablename As String, ByVal Keyfield As String) As Integer
        Dim lngNewKey As Integer = Get_LastKey(Tablename, Keyfield)
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            ' T-SQL accepts INSERT without INTO. mutierer and aktiv are both written as 1, and the
            ' timestamps are the culture-formatted Now text.
            strSQL = "Insert " & Tablename & "(" & Keyfield & ",erstellt_am,mutiert_am, mutierer, aktiv) values(" & lngNewKey.ToString & ",'" & Now() & "','" & Now() & "',1,1)"
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return lngNewKey
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Lists the pupils already allocated to a profession. Only rows where both the Zuteilung and
    ''' the SchuelerBeruf are active count. Each row carries the pupil's full name, the profession
    ''' name, the priority and the time label.
    ''' </summary>
    Function Get_Reservierte_Plaetze(ByVal Berufnr As Integer) As DataTable
        Dim dbConnection As New SqlConnection()

        ' AdoDataAdapter, um die Daten abzurufen 
        Dim t As DataSet
        Dim myDataTbl As DataTable
        Dim objDA As SqlDataAdapter
        Dim objCmd As SqlCommand
        Dim myDataSet As DataSet
        myDataSet = New DataSet
        myDataTbl = New DataTable
        ' Under SQL Server's default null handling, a NULL surname or first name makes the whole
        ' Schueler_Name NULL.
        Dim filterTxt As String = "SELECT Schueler.SchuelerNr,Schueler.Name +' '+ Schueler.Vorname AS Schueler_Name, "
        filterTxt &= "  Beruf.Bezeichnung,  SchuelerBeruf.Prioritaet, Zeiten.Bezeichnung as Zeit "
        filterTxt &= " FROM Zuteilung INNER JOIN SchuelerBeruf ON (Zuteilung.SchuelerBerufNr = SchuelerBeruf.SchuelerBerufNr) INNER JOIN Schueler ON (SchuelerBeruf.SchuelerNr = Schueler.SchuelerNr) "
        filterTxt &= "  INNER JOIN Zeiten ON (Zuteilung.Zeitnr = Zeiten.ZeitNr) INNER JOIN Beruf ON (SchuelerBeruf.BerufNr = Beruf.Berufnr) "
        filterTxt &= "WHERE zuteilung.aktiv=1 and schuelerberuf.aktiv=1 and schuelerberuf.berufnr = " & Berufnr.ToString


        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()
        objCmd = New SqlCommand
        objDA = New SqlDataAdapter("", dbConnection)

        objCmd.Connection = dbConnection


        Try
            myDataSet.Tables.Clear()
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = filterTxt
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Reserviert ")
        Catch ex As Exception
            ' A failed query only shows a message box. Execution continues to the return below.
            MsgBox(ex.Message)
        End Try

        Return myDataSet.Tables(0)
    End Function
    ''' <summary>
    ''' Computes the remaining places per offer for a profession. It loads the active FirmaBeruf
    ''' offers, subtracts one place for each active allocation with the same offer, time and
    ''' contact, and drops offers with no places left. It then fetches firm, time and contact
    ''' details for each remaining offer. Each result row carries the remaining count in Anzahl.
    ''' </summary>
    Function Get_Freie_Plätze(ByVal Berufnr As Integer) As DataTable
        Dim dbConnection As New SqlConnection()
        Dim myDataTbl As DataTable
        Dim myDataSet As DataSet
        myDataSet = New DataSet
        myDataTbl = New DataTable
        Dim AnsprechpartneNr As Integer
        Dim reserviert As DataTable
        Dim zuteilung As DataTable
        Dim result As DataTable
        Dim filterTxt As String = ""
        Dim newFirmaRow As DataRow
        Dim found As Boolean

        ' Firmaberufe von betroffenem Beruf abrufen
        filterTxt = "Select * from FirmaBeruf where aktiv=1 and Berufnr=" & Berufnr.ToString

        ' AdoDataAdapter, um die Daten abzurufen 
        Dim objDA As SqlDataAdapter
        Dim objCmd As SqlCommand


        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()
        objCmd = New SqlCommand
        objDA = New SqlDataAdapter("", dbConnection)

        objCmd.Connection = dbConnection
        Try
            myDataSet.Tables.Clear()
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = filterTxt
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Angebot")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' Das erste Ergebnis ist das Angebot aus der Firmaberuftabelle
        myDataTbl = myDataSet.Tables(0)
        zuteilung = New DataTable

        'Aktive zuteilungen verrechnen
        filterTxt = "SELECT  Zuteilung.*, FirmaBeruf.FirmaBerufnr FROM zuteilung INNER JOIN firmaberuf ON (zuteilung.firmaberufnr = firmaberuf.FirmaBerufNr)  WHERE zuteilung.aktiv = 1 AND  firmaberuf.berufnr=" & Berufnr.ToString

        Try
            myDataSet.Tables.Clear()
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = filterTxt
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Zugeteilt")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' Das zweite Ergebnis ist die Zuteilungstabelle
        zuteilung = myDataSet.Tables(0)
        ' Each allocation is compared with every offer. A place is subtracted only when
        ' FirmaBerufNr, ZeitNr and Ansprechpartnernr all agree. For example, an offer with Anzahl
        ' 3 and two matching allocations ends at 1.
        For Each aRow As DataRow In zuteilung.Rows
            For Each bRow As DataRow In myDataTbl.Rows
                If aRow("FirmaBerufNr") = bRow("Firmaberufnr") Then
                    ' Zeit vergleichen
                    If aRow("ZeitNr") = bRow("Zeitnr") Then
                        'Ansprechpartner vergleichen
                        If aRow("Ansprechpartnernr") = bRow("Ansprechpartnernr") Then bRow("Anzahl") -= 1
                    End If
                End If
            Next
        Next
        ' Angebote ohne freie Plätze eliminieren
        For Each cRow As DataRow In myDataTbl.Rows
            ' Only an exact 0 removes an offer. Because the rows came from Fill, Delete only marks
            ' them as Deleted, so the collection does not shrink while it is being enumerated.
            If cRow("Anzahl") = 0 Then cRow.Delete()
        Next
        ' AcceptChanges physically removes the rows marked Deleted, so the following loop sees
        ' only offers that still have places.
        myDataTbl.AcceptChanges()

        ' Resultat
        result = New DataTable

        ' Ansprechpartner ermitteln 
        found = True
        For Each zuteilrow As DataRow In myDataTbl.Rows

            ' Joins firm, offer, time and contact for a single offer and contact pair. Anzahl is
            ' selected as the placeholder 0 and is overwritten from the offer below.
            filterTxt = "SELECT Firma.FirmaNr,Firma.NameZ1,FirmaBeruf.ZeitNr, firmaberuf.firmaberufnr,Zeiten.Bezeichnung, 0 as Anzahl, Ansprechpartner.AnsprechpartnerNr, " &
                " Ansprechpartner.Name +' ' + Ansprechpartner.Vorname As Ansprechpartner FROM Firma INNER JOIN FirmaBeruf ON (Firma.FirmaNr = FirmaBeruf.FirmaNr)" &
                "   INNER JOIN Zeiten ON (FirmaBeruf.ZeitNr = Zeiten.ZeitNr) INNER JOIN Ansprechpartner ON (Firma.FirmaNr = Ansprechpartner.FirmaNr) where firmaberuf.firmaberufnr=" & zuteilrow("FirmaBerufnr").ToString & " and ansprechpartner.ansprechpartnernr=" & zuteilrow("Ansprechpartnernr").ToString
            Try
                myDataSet.Tables.Clear()
                objCmd.CommandType = CommandType.Text
                objCmd.CommandText = filterTxt
                objDA.SelectCommand = objCmd
                objDA.Fill(myDataSet, "Angebot")
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            If found Then
                ' Copy takes both the schema and the rows, so result gets exactly the columns of
                ' the detail query.
                result = myDataSet.Tables(0).Copy
                found = False
            Else
                For Each sr As DataRow In myDataSet.Tables(0).Rows
                    newFirmaRow = result.NewRow
                    For Each col As DataColumn In result.Columns
                        ' Values are copied by column name. This works because every iteration
                        ' runs the same SELECT list and so produces the same columns.
                        newFirmaRow(col.ColumnName) = sr(col.ColumnName)
                    Next
                    result.Rows.Add(newFirmaRow)
                Next
            End If
            For Each ziRow As DataRow In result.Rows
                ' Every result row of this offer receives the remaining count. For example, an
                ' offer left with 1 place shows Anzahl 1 instead of the selected 0. If no offers
                ' remain at all, result stays a new DataTable with no columns.
                If ziRow("FirmaBerufnr") = zuteilrow("FirmaBerufnr") Then ziRow("Anzahl") = zuteilrow("Anzahl")
            Next
        Next
        dbConnection.Close()
        Return result

    End Function

    ''' <summary>
    ''' Records an allocation by linking a pupil's profession choice to an offer, with the user as
    ''' modifier. Only these three columns are written, and any other column is left to the
    ''' database.
    ''' </summary>
    Function Insert_Zuteilung(Schuelerberufnr As Integer, Firmaberufnr As Integer, usernr As Integer) As Boolean
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "insert zuteilung (firmaberufnr, schuelerberufnr, mutierer) values(" & Firmaberufnr.ToString & "," & Schuelerberufnr.ToString & "," & usernr.ToString & ")"
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs the stored procedure dbo.zuteilung_durchfuehren with the given type. The result is
    ''' always an empty string, and any failure reaches the caller as an exception.
    ''' </summary>
    Function Zuteilen(typ As Integer) As String
        Dim dbConnection As New SqlConnection()
        Dim tmpTable As DataTable
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()

        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.StoredProcedure

        objCmd.CommandText = "dbo.zuteilung_durchfuehren"
        objCmd.Parameters.Add("@typ", SqlDbType.Int)
        objCmd.Parameters(0).Value = typ

        objCmd.ExecuteNonQuery()
        dbConnection.Close()
        Return ""
    End Function
    ''' <summary>
    ''' Returns the Inhalt column of one option. An unknown option number makes Rows(0) throw, and a
    ''' NULL Inhalt fails the String conversion; both cases return an empty string.
    ''' </summary>
    Function Get_Option(onr As Integer) As String
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand

            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = "Select * from optionen where optionnr=" & onr.ToString
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Daten")

            Return myDataSet.Tables(0).Rows(0)("Inhalt")
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Creates a document entry with the given name and an empty description and rtf. It returns
    ''' the new number as found by Get_Last_Dokument, or -1 if the insert fails.
    ''' </summary>
    Function Insert_Dokument(bezeichnung As String) As Integer
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "Insert into web_dokumenttexte (Bezeichnung, beschreibung, aktiv,erstellt_am,mutiert_am, mutierer, rtf) values(@bezeichnung,'',1,getdate(),getdate(),1,'')"
            objCmd.Parameters.AddWithValue("@bezeichnung", If(bezeichnung, ""))
            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()

            Return Get_Last_Dokument()
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the highest eintragnr in web_dokumenttexte, or 0 when the table is empty or any
    ''' error occurs.
    ''' </summary>
    Function Get_Last_Dokument() As Integer
        Try
            Dim dbConnection As New SqlConnection()
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand
            Dim DescLine As String = ""

            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            DescLine = "SELECT top 1 eintragnr "
            DescLine &= "FROM web_dokumenttexte "

            DescLine &= "ORDER BY eintragnr desc"


            objDA.SelectCommand.CommandText = DescLine
            objDA.Fill(myDataSet, "Daten")

            objCmd.Dispose()
            dbConnection.Close()
            Return myDataSet.Tables(0).Rows(0)(0)
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Stores a document's content into its web_dokumenttexte row. The RTF text is irtf, or the
    ''' text of Filename when irtf is empty. The raw bytes of Filename are always read as well. The
    ''' row is loaded by EintragNr, modified in memory and written back through the command builder.
    ''' The result is "" on success, and "False" on both failure paths.
    ''' </summary>
    Function Save_rtf(NrEintrag As Integer, Filename As String, irtf As String) As String
        Dim RTFstring As String

        ' In Visual Basic, = "" is also true for Nothing. A missing irtf therefore falls back to
        ' the file, and an unreadable file leaves RTFstring as Nothing because GetFileContents
        ' returns Nothing on error.
        If irtf = "" Then
            RTFstring = GetFileContents(Filename)
        Else
            RTFstring = irtf
        End If
        Dim dbConnection As New SqlConnection
        ' Str puts a leading space before non-negative numbers, so 5 becomes " 5". SQL ignores
        ' that space in the comparison.
        Dim objDA As New SqlDataAdapter("select * from Web_Dokumenttexte where EintragNr = " & Microsoft.VisualBasic.Conversion.Str(NrEintrag), dbConnection)
        ' The SqlCommandBuilder derives the UPDATE command from this single-table select, and the
        ' Update call below relies on it.
        Dim objCB As New SqlCommandBuilder(objDA)

        Dim buf() As Byte
        Dim m_DataSet As DataSet

        Dim i_DataRowRichFile As DataRow
        Dim str As String

        m_DataSet = New DataSet()
        'Open the file to read from
        Dim fs As FileStream
        ' OpenOrCreate creates a missing file as empty instead of failing. A zero-length file then
        ' gives ReDim buf(-1), which is an empty array.
        fs = New FileStream(Filename, _
             FileMode.OpenOrCreate, FileAccess.Read)
        ' ReDim takes the upper bound, so Length - 1 yields an array of exactly Length bytes.
        ReDim buf(fs.Length - 1)
        fs.Read(buf, 0, fs.Length)
        fs.Close()


        ' Verbindung zur Datenquelle herstelllen und Datenadapter 
        ' mit der angeforderten Datasettabelle (RichFile) füllen 
        Try
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA.Fill(m_DataSet, "RichFile")

            ' Datensatz greifen und den Spalteneinträgen 
            ' Bild- und Dateiinhalt zuweisen. 
            If m_DataSet.Tables(0).Rows.Count = 0 Then
                MsgBox("Datei kann nicht gespeichert werden.", MsgBoxStyle.Critical)
                dbConnection.Close()
                Return "False"
            End If
            i_DataRowRichFile = m_DataSet.Tables(0).Rows(0)

            With i_DataRowRichFile
                ' Columns are addressed by position in the Select * result: 3 takes the bytes, 8
                ' the RTF text and 6 the modification time. Any change to the table's column order
                ' moves these targets.
                .Item(3) = buf 'BildInhalt
                .Item(8) = RTFstring 'RtfString
                .Item(6) = Now() 'Mutiert am
            End With

            ' Speicherung intitiieren. 
            ' Aufgrund der verwendeten CommandBuilder kann hier auf die 
            ' Angabe der SqlCommand-Objekte verzichtet werden.  
            objDA.Update(m_DataSet, "RichFile")
        Catch ex As Exception
            MsgBox(ex.Message)
            dbConnection.Close()
            ' Returning the Boolean False from a String function converts it to "False", which
            ' matches the not-found path above.
            Return False
        End Try

        fs = Nothing
        objCB = Nothing
        m_DataSet = Nothing
        objDA = Nothing
        dbConnection.Close()
        dbConnection = Nothing
        Return ""
    End Function
    ''' <summary>
    ''' Returns column 8 (the stored RTF text) of the document row. A missing row returns the German
    ''' "cannot be read" message text. Any exception, including a NULL that cannot convert to
    ''' String, returns an empty string.
    ''' </summary>
    Function Get_rtf(NrEintrag As Integer, filename As String) As String
        Dim dbConnection As New SqlConnection
        Dim objDA As New SqlDataAdapter("select * from Web_Dokumenttexte where EintragNr = " & Microsoft.VisualBasic.Conversion.Str(NrEintrag), dbConnection)
        Dim objCB As New SqlCommandBuilder(objDA)
        Dim m_DataSet As New DataSet
        Dim i_DataRowRichFile As DataRow
        Dim str As String

        ' Verbindung zur Datenquelle herstelllen und Datenadapter 
        ' mit der angeforderten Datasettabelle (RichFile) füllen 
        Try
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA.Fill(m_DataSet, "RichFile")

            ' Datensatz greifen
            If m_DataSet.Tables(0).Rows.Count = 0 Then
                Return "Datei kann nicht gelesen werden."
            Else
                i_DataRowRichFile = m_DataSet.Tables(0).Rows(0)
                With i_DataRowRichFile
                    'Datei lesen und zurückgeben
                    Return .Item(8)
                End With
            End If


        Catch ex As Exception
            Return ""
        End Try



    End Function
    ''' <summary>
    ''' Reads a whole text file with StreamReader's default encoding detection. On failure, the
    ''' exception message is passed back through the optional ByRef ErrInfo. The function then ends
    ''' without a Return, so its result is Nothing.
    ''' </summary>
    Function GetFileContents(ByVal FullPath As String, _
       Optional ByRef ErrInfo As String = "") As String

        Dim strContents As String
        Dim objReader As StreamReader

        Try

            objReader = New StreamReader(FullPath)

            strContents = objReader.ReadToEnd()


            objReader.Close()


            Return strContents

        Catch Ex As Exception

            ErrInfo = Ex.Message

        End Try

    End Function
    ''' <summary>
    ''' Returns the SQL_Statement column of one Report row. An unknown number or any error gives an
    ''' empty string, which callers need to check before running the text.
    ''' </summary>
    Function Get_SQL_Statement(Reportnr As Integer) As String
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand

            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = "Select * from Report where Reportnr=" & Reportnr.ToString
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Daten")

            Return myDataSet.Tables(0).Rows(0)("SQL_Statement")
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the SQLScript column of one SQLAbfragen row, with the same empty-string result when
    ''' the row is missing or an error occurs.
    ''' </summary>
    Function Get_SQLAbfrage_Statement(SQLNr As Integer) As String
        Try
            Dim dbConnection As New SqlConnection()
            Dim tmpTable As DataTable
            Dim objDA As SqlDataAdapter
            Dim myDataSet As New DataSet()
            Dim objCmd As SqlCommand

            myDataSet.Tables.Clear()

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA = New SqlDataAdapter("", dbConnection)
            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = "Select * from SQLAbfragen where sqlnr=" & SQLNr.ToString
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Daten")

            Return myDataSet.Tables(0).Rows(0)("SQLScript")
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Builds a report file path from the pfad folder and column 1 of the Report row. For example,
    ''' pfad "R" and a column value "Liste" give "R\Liste.frx". A missing row makes Rows(0) throw,
    ''' and every error returns an empty string.
    ''' </summary>
    Function Get_RptDatei(Auswertungnr As String, pfad As String, Optional ByVal fname As String = "") As String

        Dim dbConnection As New SqlConnection
        Dim objDA As New SqlDataAdapter("select * from Report where Reportnr = " & Microsoft.VisualBasic.Conversion.Str(Auswertungnr), dbConnection)
        Dim objCB As New SqlCommandBuilder(objDA)
        Dim m_DataSet As New DataSet
        Dim i_DataRowRptFile As DataRow
        Dim str, Path As String

        ' Verbindung zur Datenquelle herstelllen und Datenadapter 
        ' mit der angeforderten Datasettabelle (RptFile) füllen 
        Path = ""
        Try
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objDA.Fill(m_DataSet, "RptFile")

            ' Datensatz greifen und den Dateipfad zusammensetzen
            Dim i_RoleRow As DataRow
            i_DataRowRptFile = m_DataSet.Tables(0).Rows(0)

            ' The ".frx" extension is appended literally, so column 1 must hold the file name
            ' without its extension.
            Path = pfad & "\" & i_DataRowRptFile(1).ToString & ".frx"

            Return Path
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Inserts an empty teacher row, then hands its number back through the ByRef keyvalue.
    ''' Get_LastKey returns the highest Lehrernr plus one, so subtracting one gives the highest
    ''' existing number. For example, if 8 is the highest, Get_LastKey returns 9 and keyvalue
    ''' becomes 8.
    ''' </summary>
    Function Insert_Lehrer(ByRef keyvalue As Integer) As Boolean
        Try
            Dim dbConnection As New SqlConnection()
            Dim strSQL As String = ""

            Dim objCmd As SqlCommand

            ' Verbindung öffnen 
            dbConnection.ConnectionString = Connectionstring
            dbConnection.Open()

            objCmd = New SqlCommand
            objCmd.Connection = dbConnection
            objCmd.CommandType = CommandType.Text

            strSQL = "Insert into web_lehrer (aktiv, erstellt_am, mutiert_am, mutierer) values(1,getdate(),getdate(),1)"

            objCmd.CommandText = strSQL
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
            dbConnection.Close()
            ' Runs on a new connection after the insert has completed. The highest Lehrernr is
            ' taken to be the row just inserted.
            keyvalue = Get_LastKey("web_lehrer", "Lehrernr")
            keyvalue -= 1
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Calls the stored procedure dbo.SP_Web_Statistik with year, description and user. The result
    ''' is always an empty string, and errors reach the caller.
    ''' </summary>
    Function Statistikdaten_Speichern(Jahr As String, Bezeichnung As String, userid As Integer) As String
        Dim dbConnection As New SqlConnection()
        Dim tmpTable As DataTable
        Dim objDA As SqlDataAdapter
        Dim myDataSet As New DataSet()
        Dim objCmd As SqlCommand

        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()

        objDA = New SqlDataAdapter("", dbConnection)
        objCmd = New SqlCommand
        objCmd.Connection = dbConnection
        objCmd.CommandType = CommandType.StoredProcedure

        objCmd.CommandText = "dbo.SP_Web_Statistik"
        objCmd.Parameters.Add("@jahr", SqlDbType.Int)
        ' A VarChar parameter without an explicit size takes its size from the assigned value.
        objCmd.Parameters.Add("@Beschreibung", SqlDbType.VarChar)
        objCmd.Parameters.Add("@Mutierer", SqlDbType.Int)

        ' Jahr arrives as a String and is converted to Int when the command executes. A
        ' non-numeric year therefore fails inside ExecuteNonQuery.
        objCmd.Parameters(0).Value = Jahr
        objCmd.Parameters(1).Value = Bezeichnung
        objCmd.Parameters(2).Value = userid

        objCmd.ExecuteNonQuery()
        Return ""
    End Function
    ''' <summary>
    ''' Lists the number and description of every active statistics entry, newest first by
    ''' erstellt_am. A query error only shows a message box.
    ''' </summary>
    Function Get_Webstatistik_Data() As DataTable
        ' AdoDataAdapter, um die Daten abzurufen 
        Dim t As DataSet
        Dim myDataTbl As DataTable
        Dim objDA As SqlDataAdapter
        Dim objCmd As SqlCommand
        Dim myDataSet As DataSet
        myDataSet = New DataSet
        myDataTbl = New DataTable
        Dim filterTxt As String = "Select Webstatistiknr,beschreibung from webstatistik where aktiv=1 order by erstellt_am desc"


        ' Verbindung öffnen 
        Dim dbConnection As New SqlConnection()
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()
        objCmd = New SqlCommand
        objDA = New SqlDataAdapter("", dbConnection)

        objCmd.Connection = dbConnection


        Try
            myDataSet.Tables.Clear()
            objCmd.CommandType = CommandType.Text
            objCmd.CommandText = filterTxt
            objDA.SelectCommand = objCmd
            objDA.Fill(myDataSet, "Daten")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return myDataSet.Tables(0)
    End Function
    ''' <summary>
    ''' Marks one statistics entry inactive with aktiv=0 instead of deleting it. myDataTbl is never
    ''' assigned, so callers receive Nothing and can see the effect only in the database.
    ''' </summary>
    Function Delete_Webstatistik(WebStatNr As Integer) As DataTable
        ' AdoDataAdapter, um die Daten abzurufen 
        Dim t As DataSet
        Dim myDataTbl As DataTable
        Dim objDA As SqlDataAdapter
        Dim objCmd As SqlCommand
        Dim myDataSet As DataSet
        myDataSet = New DataSet
        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        Dim dbConnection As New SqlConnection()
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()
        objCmd = New SqlCommand
        objDA = New SqlDataAdapter("", dbConnection)

        objCmd.Connection = dbConnection

        objCmd.CommandType = CommandType.Text
        objCmd.CommandText = "update webstatistik set aktiv=0 where webstatistiknr=" & WebStatNr.ToString
        objCmd.ExecuteNonQuery()
        Return myDataTbl
    End Function
    ''' <summary>
    ''' Empties the firm data: the firma table, the web accounts with usertype 2, and the contacts
    ''' and offers. Delete_Ansprechpartner already truncates firmaberuf, so the second truncation
    ''' runs on an empty table. Every call goes through Exec_Query, so the first failure stops the
    ''' sequence with an exception.
    ''' </summary>
    Sub Delete_Firmen()
        ' TRUNCATE TABLE fails in SQL Server if the table is referenced by a foreign key. That
        ' would stop the sequence before any of the later steps run.
        Exec_Query("Truncate table dbo.firma")
        Exec_Query("Delete from web_user where usertype=2")
        Delete_Ansprechpartner()
        Delete_Angebot()
    End Sub
    ''' <summary>
    ''' Removing all contacts also truncates the offers table, whether or not Delete_Firmen is the
    ''' caller.
    ''' </summary>
    Sub Delete_Ansprechpartner()
        Exec_Query("Truncate table dbo.ansprechpartner")
        Delete_Angebot()
    End Sub
    Sub Delete_Angebot()
        Exec_Query("Truncate Table dbo.firmaberuf")
    End Sub
    ''' <summary>
    ''' Empties the teacher table and removes the web accounts with usertype 3.
    ''' </summary>
    Sub Delete_Lehrer()
        Exec_Query("Truncate Table dbo.web_lehrer")
        Exec_Query("Delete from web_user where usertype=3")
    End Sub
    Sub Delete_Klasse()
        Exec_Query("Truncate Table dbo.klasse")
    End Sub
    ''' <summary>
    ''' Pupils and their profession choices are truncated together, so no choice rows are left
    ''' without their pupil.
    ''' </summary>
    Sub Delete_Schueler()
        Exec_Query("Truncate Table dbo.Schueler")
        Exec_Query("Truncate Table dbo.schuelerberuf")
    End Sub

    Sub Delete_Zuteilung()

        Exec_Query("Truncate Table dbo.Zuteilung")
    End Sub
    ''' <summary>
    ''' Executes one statement with no Try, so failures reach the caller as exceptions.
    ''' Run_Statement, by contrast, reports failure as False.
    ''' </summary>
    Sub Exec_Query(sql As String)
        ' AdoDataAdapter, um die Daten abzurufen 
        Dim t As DataSet
        Dim objDA As SqlDataAdapter
        Dim objCmd As SqlCommand
        Dim myDataSet As DataSet
        myDataSet = New DataSet
        myDataSet.Tables.Clear()

        ' Verbindung öffnen 
        Dim dbConnection As New SqlConnection()
        dbConnection.ConnectionString = Connectionstring
        dbConnection.Open()
        objCmd = New SqlCommand
        objDA = New SqlDataAdapter("", dbConnection)

        objCmd.Connection = dbConnection

        objCmd.CommandType = CommandType.Text
        objCmd.CommandText = sql
        objCmd.ExecuteNonQuery()
        dbConnection.Close()
    End Sub
End Class
