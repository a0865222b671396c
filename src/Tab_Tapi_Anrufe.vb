' Loads, inserts and updates one row of the call table named by TableName, holding the row's
' columns in the public properties. Each public operation checks dbHWINI.IsMySQL at the moment it
' is called and hands the work to a MySQL variant or an OleDb variant, which build the same SQL
' with different quoting and parameter styles. Reads fill the properties from the first matching
' row and record the outcome in the shared NoMatch flag. Inserts and updates write the current
' property values back. Errors are handed to msgError and become a False result instead of
' propagating, so callers must check the returned Boolean or NoMatch.
Imports MySql.Data.MySqlClient
Imports System.Data.OleDb


Public Class Tab_Tapi_Anrufe
    Public Property DBGrp As String = "HWINI"
    ''' <summary>
    ''' Concatenated unquoted into every SELECT, INSERT and UPDATE statement below, so changing it
    ''' redirects all of them.
    ''' </summary>
    Public Property TableName As String = "Tapi_Anrufe"
    ''' <summary>
    ''' Shared result flag for the read methods. Each read sets it to True before querying and back
    ''' to False only after a row has been copied into the properties. Read and ReadByFilter return
    ''' its negation. It is False on a fresh object that has never been read.
    ''' </summary>
    Public Property NoMatch As Boolean = False

    ''' <summary>
    ''' Key used by Read's filter and by the WHERE clause of both Update variants. Neither insert
    ''' writes or reads it back, so it keeps its previous value, 0 on a new object, after Insert.
    ''' </summary>
    Public Property AnrufID As Integer = 0
    Public Property CallHandle As Integer = 0
    Public Property CallID As Integer = 0
    Public Property CallActive As Boolean = False
    Public Property AnrufTel As String = ""
    ''' <summary>
    ''' Has no initializer, so it stays at the DateTime default until a read or the caller sets it,
    ''' and that value is what the insert and update methods pass on through cmdPars_AddDate.
    ''' </summary>
    Public Property AnrufDatumZeit As DateTime
    Public Property KzAngenommen As Boolean = False
    Public Property KzUngenau As Boolean = False
    Public Property Bemerkungen As String = ""
    Public Property KzUebernommen As Boolean = False
    Public Property AnrufNr As String = ""
    Public Property ServerID As Integer = 0
    Public Property Tel As String = ""
    Public Property Adressart As String = ""
    Public Property AdressNr As Integer = 0
    Public Property AdressMatchcode As String = ""
    Public Property AdressKurztext As String = ""
    Public Property AdressMemo As String = ""
    Public Property Objekt As String = ""
    Public Property ObjektMemo As String = ""
    Public Property Sachbearbeiter As String = ""
    
    ''' <summary>
    ''' Leaves every property at its default, for building a record that is filled in and then
    ''' passed to Insert.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Loads the row with the given key immediately. A constructor cannot return Read's result, so
    ''' the caller must test NoMatch. If no row is found, AnrufID still holds the requested key
    ''' while the other properties keep their defaults.
    ''' </summary>
    Public Sub New(_AnrufID As Integer)
        Dim Prozedur = "Sub Tab_Tapi_Anrufe.new " & _AnrufID
        Try
            AnrufID = _AnrufID

            Read(AnrufID)

        Catch ex As Exception
            msgError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets AnrufID, reads through ReadByFilter and returns True when a row was loaded. For
    ''' example, key 42 produces the filter "AnrufID = 42".
    ''' </summary>
    Function Read(_AnrufID As Integer) As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.Read " & _AnrufID
        Try
            AnrufID = _AnrufID

            Dim sFilter = "AnrufID = " & AnrufID & ""

            ' The Boolean result is discarded. The return value below comes from NoMatch, which
            ' the backend read has already set.
            Call ReadByFilter(sFilter)
        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not (NoMatch)

    End Function

    ''' <summary>
    ''' sFilter is raw SQL text inserted after WHERE, so it must be valid in whichever dialect
    ''' IsMySQL selects. An empty filter reads the first row of the whole table.
    ''' </summary>
    Function ReadByFilter(sFilter As String) As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.ReadByFilter " & sFilter
        Try
            ' The backend is chosen again on every call, so one object can read from one database
            ' and write to the other if the IsMySQL setting changes between calls.
            If dbHWINI.IsMySQL Then
                Call ReadByFilterMySQL(sFilter)
            Else
                Call ReadByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not (NoMatch)

    End Function

    ''' <summary>
    ''' Runs SELECT * with the optional filter and copies only the first row returned into the
    ''' properties. There is no ORDER BY, so with several matches the database decides which row is
    ''' loaded.
    ''' </summary>
    Private Function ReadByFilterAccess(sFilter As String) As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.ReadByFilterAccess " & sFilter

        Try
            ' Reset first, so a missing connection, an empty result or an exception leaves the
            ' method reporting no match.
            NoMatch = True

            ' If getConnOleDB yields Nothing, no query runs and NoMatch stays True.
            Dim conn = dbHWINI.getConnOleDB

            If Not IsNothing(conn) Then
                Using conn
                    Dim Sql = "SELECT * FROM " & TableName
                    ' Len of an empty or Nothing string is 0, and either case drops the WHERE
                    ' clause entirely.
                    If Len(sFilter) <> 0 Then
                        ' Every asterisk anywhere in the filter becomes %, so wildcard patterns
                        ' can be written with *. For example, "Tel LIKE '0711*'" is sent as "Tel
                        ' LIKE '0711%'".
                        sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        Sql = Sql & " WHERE " & sFilter
                    End If

                    Using cmd As OleDbCommand = New OleDbCommand(Sql, conn)
                        Try
                            conn.Open()
                            Dim reader As OleDbDataReader = cmd.ExecuteReader()
                            While reader.Read()

                                ' Columns are read by name through the col_* helpers, so each name
                                ' here must match a column in the table.
                                AnrufID = col_int(reader, "AnrufID")
                                CallHandle = col_int(reader, "CallHandle")
                                CallID = col_int(reader, "CallID")
                                CallActive = col_bool(reader, "CallActive")
                                AnrufTel = col_Str(reader, "AnrufTel")
                                AnrufDatumZeit = col_date(reader, "AnrufDatumZeit")
                                KzAngenommen = col_bool(reader, "KzAngenommen")
                                KzUngenau = col_bool(reader, "KzUngenau")
                                Bemerkungen = col_Str(reader, "Bemerkungen")
                                KzUebernommen = col_bool(reader, "KzUebernommen")
                                AnrufNr = col_Str(reader, "AnrufNr")
                                ServerID = col_int(reader, "ServerID")
                                Tel = col_Str(reader, "Tel")
                                Adressart = col_Str(reader, "Adressart")
                                AdressNr = col_int(reader, "AdressNr")
                                AdressMatchcode = col_Str(reader, "AdressMatchcode")
                                AdressKurztext = col_Str(reader, "AdressKurztext")
                                AdressMemo = col_Str(reader, "AdressMemo")
                                Objekt = col_Str(reader, "Objekt")
                                ObjektMemo = col_Str(reader, "ObjektMemo")
                                Sachbearbeiter = col_Str(reader, "Sachbearbeiter")
                                ' Cleared only after all the assignments above succeed. If one of
                                ' them throws, the properties already assigned keep their new
                                ' values while NoMatch stays True.
                                NoMatch = False
                                ' Leaves after the first row, so any further matching rows are
                                ' ignored.
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            ' Failures in opening, executing or reading end up here. The enclosing
                            ' Using still disposes the connection.
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not (NoMatch)
    End Function

    ''' <summary>
    ''' MySQL counterpart of ReadByFilterAccess with the same wildcard replacement, first-row-only
    ''' copy and NoMatch handling, using a MySqlCommand.
    ''' </summary>
    Private Function ReadByFilterMySQL(sFilter As String) As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.Read " & _AnrufID

        Try
            NoMatch = True

            ' With no connection from getConnMySQL, nothing is queried and the method returns
            ' False.
            Dim conn = dbHWINI.getConnMySQL

            If Not IsNothing(conn) Then
                Using conn
                    Dim Sql = "SELECT * FROM " & TableName
                    If Len(sFilter) <> 0 Then
                        ' Same asterisk-to-% replacement as in the OleDb read, applied to every
                        ' asterisk in the filter.
                        sFilter = Replace(sFilter, "*", "%", 1, -1, CompareMethod.Text)
                        Sql = Sql & " WHERE " & sFilter
                    End If

                    Using cmd As MySqlCommand = New MySqlCommand(Sql, conn)
                        Try
                            conn.Open()
                            Dim reader As MySqlDataReader = cmd.ExecuteReader()
                            While reader.Read()

                                AnrufID = col_int(reader, "AnrufID")
                                CallHandle = col_int(reader, "CallHandle")
                                CallID = col_int(reader, "CallID")
                                CallActive = col_bool(reader, "CallActive")
                                AnrufTel = col_Str(reader, "AnrufTel")
                                AnrufDatumZeit = col_date(reader, "AnrufDatumZeit")
                                KzAngenommen = col_bool(reader, "KzAngenommen")
                                KzUngenau = col_bool(reader, "KzUngenau")
                                Bemerkungen = col_Str(reader, "Bemerkungen")
                                KzUebernommen = col_bool(reader, "KzUebernommen")
                                AnrufNr = col_Str(reader, "AnrufNr")
                                ServerID = col_int(reader, "ServerID")
                                Tel = col_Str(reader, "Tel")
                                Adressart = col_Str(reader, "Adressart")
                                AdressNr = col_int(reader, "AdressNr")
                                AdressMatchcode = col_Str(reader, "AdressMatchcode")
                                AdressKurztext = col_Str(reader, "AdressKurztext")
                                AdressMemo = col_Str(reader, "AdressMemo")
                                Objekt = col_Str(reader, "Objekt")
                                ObjektMemo = col_Str(reader, "ObjektMemo")
                                Sachbearbeiter = col_Str(reader, "Sachbearbeiter")
                                NoMatch = False
                                ' As in the OleDb read, only the first returned row is copied.
                                Exit While
                            End While
                            conn.Close()
                        Catch ex As Exception
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not (NoMatch)
    End Function


    ''' <summary>
    ''' Returns True only when the chosen backend executed the INSERT without an exception. AnrufID
    ''' is not in either column list, so the object's AnrufID is not updated, and a later Update on
    ''' the same object targets the old key.
    ''' </summary>
    Function Insert() As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.insert "
        Dim ret As Boolean = False
        Try
            If dbHWINI.IsMySQL Then
                ret = InsertMySQL()
            Else
                ret = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Builds a positional INSERT. OleDb binds ? placeholders by the order in which parameters are
    ''' added, not by their names, so the Add calls must follow the column list exactly.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.insertAccess "
        Dim ret As Boolean = False

        Try

            Dim conn = dbHWINI.getConnOleDB

            If Not IsNothing(conn) Then
                Using conn
                    Dim Sql As String
                    Sql = "INSERT INTO " & TableName & " ([CallHandle], [CallID], [CallActive], [AnrufTel], [AnrufDatumZeit], [KzAngenommen], [KzUngenau], [Bemerkungen], [KzUebernommen], [AnrufNr], [ServerID], [Tel], [Adressart], [AdressNr], [AdressMatchcode], [AdressKurztext], [AdressMemo], [Objekt], [ObjektMemo], [Sachbearbeiter]) " _
                        & "VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                    Using cmd As OleDbCommand = New OleDbCommand(Sql, conn)
                        cmd.Parameters.Add("@CallHandle", OleDbType.Integer).Value = CallHandle
                        cmd.Parameters.Add("@CallID", OleDbType.Integer).Value = CallID
                        cmd.Parameters.Add("@CallActive", OleDbType.Boolean).Value = CallActive
                        ' Text columns pass through c_left with the width given per column: 50 for
                        ' AnrufTel, AnrufNr, Tel, Objekt and Sachbearbeiter, 10 for Adressart, 30
                        ' for AdressMatchcode and 250 for AdressKurztext. The LongVarChar memo
                        ' fields are passed unchanged.
                        cmd.Parameters.Add("@AnrufTel", OleDbType.VarChar).Value = c_left(AnrufTel, 50)
                        ' Called between AnrufTel and KzAngenommen because whatever it adds takes
                        ' the fifth positional slot, which matches AnrufDatumZeit in the column
                        ' list.
                        cmdPars_AddDate(cmd, "AnrufDatumZeit", AnrufDatumZeit)
                        cmd.Parameters.Add("@KzAngenommen", OleDbType.Boolean).Value = KzAngenommen
                        cmd.Parameters.Add("@KzUngenau", OleDbType.Boolean).Value = KzUngenau
                        cmd.Parameters.Add("@Bemerkungen", OleDbType.LongVarChar).Value = Bemerkungen
                        cmd.Parameters.Add("@KzUebernommen", OleDbType.Boolean).Value = KzUebernommen
                        cmd.Parameters.Add("@AnrufNr", OleDbType.VarChar).Value = c_left(AnrufNr, 50)
                        cmd.Parameters.Add("@ServerID", OleDbType.Integer).Value = ServerID
                        cmd.Parameters.Add("@Tel", OleDbType.VarChar).Value = c_left(Tel, 50)
                        cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = c_left(Adressart, 10)
                        cmd.Parameters.Add("@AdressNr", OleDbType.Integer).Value = AdressNr
                        cmd.Parameters.Add("@AdressMatchcode", OleDbType.VarChar).Value = c_left(AdressMatchcode, 30)
                        cmd.Parameters.Add("@AdressKurztext", OleDbType.VarChar).Value = c_left(AdressKurztext, 250)
                        cmd.Parameters.Add("@AdressMemo", OleDbType.LongVarChar).Value = AdressMemo
                        cmd.Parameters.Add("@Objekt", OleDbType.VarChar).Value = c_left(Objekt, 50)
                        cmd.Parameters.Add("@ObjektMemo", OleDbType.LongVarChar).Value = ObjektMemo
                        cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 50)
                        Try
                            conn.Open()
                            ' ExecuteScalar is used only to run the statement, and its result is
                            ' ignored, so the number of inserted rows is never checked.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ' Set only after the execute and close succeed. Any exception leaves
                            ' ret False.
                            ret = True
                        Catch ex As Exception
                            ' The connection is closed before the error is reported, and only if
                            ' it is open.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Builds the INSERT with named @ placeholders. MySqlCommand matches parameters by name, so the
    ''' order of the additions does not matter, but each name must match its placeholder.
    ''' AddWithValue takes the parameter type from the .NET type of each value.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.insertMySQL "
        Dim ret As Boolean = False

        Try

            Dim conn = dbHWINI.getConnMySQL

            If Not IsNothing(conn) Then
                Using conn
                    Dim Sql As String
                    Sql = "INSERT INTO " & TableName & " (`CallHandle`, `CallID`, `CallActive`, `AnrufTel`, `AnrufDatumZeit`, `KzAngenommen`, `KzUngenau`, `Bemerkungen`, `KzUebernommen`, `AnrufNr`, `ServerID`, `Tel`, `Adressart`, `AdressNr`, `AdressMatchcode`, `AdressKurztext`, `AdressMemo`, `Objekt`, `ObjektMemo`, `Sachbearbeiter`) " _
                        & "VALUES (@CallHandle, @CallID, @CallActive, @AnrufTel, @AnrufDatumZeit, @KzAngenommen, @KzUngenau, @Bemerkungen, @KzUebernommen, @AnrufNr, @ServerID, @Tel, @Adressart, @AdressNr, @AdressMatchcode, @AdressKurztext, @AdressMemo, @Objekt, @ObjektMemo, @Sachbearbeiter)"
                    Using cmd As MySqlCommand = New MySqlCommand(Sql, conn)
                        cmd.Parameters.AddWithValue("@CallHandle", CallHandle)
                        cmd.Parameters.AddWithValue("@CallID", CallID)
                        cmd.Parameters.AddWithValue("@CallActive", CallActive)
                        cmd.Parameters.AddWithValue("@AnrufTel", c_left(AnrufTel, 50))
                        ' Receives the name without the @ prefix, in the same form as in the OleDb
                        ' variant.
                        cmdPars_AddDate(cmd, "AnrufDatumZeit", AnrufDatumZeit)
                        cmd.Parameters.AddWithValue("@KzAngenommen", KzAngenommen)
                        cmd.Parameters.AddWithValue("@KzUngenau", KzUngenau)
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        cmd.Parameters.AddWithValue("@KzUebernommen", KzUebernommen)
                        cmd.Parameters.AddWithValue("@AnrufNr", c_left(AnrufNr, 50))
                        cmd.Parameters.AddWithValue("@ServerID", ServerID)
                        cmd.Parameters.AddWithValue("@Tel", c_left(Tel, 50))
                        cmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 10))
                        cmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                        cmd.Parameters.AddWithValue("@AdressMatchcode", c_left(AdressMatchcode, 30))
                        cmd.Parameters.AddWithValue("@AdressKurztext", c_left(AdressKurztext, 250))
                        cmd.Parameters.AddWithValue("@AdressMemo", AdressMemo)
                        cmd.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                        cmd.Parameters.AddWithValue("@ObjektMemo", ObjektMemo)
                        ' The same widths as in the OleDb insert are passed to c_left here, so
                        ' both backends receive identically prepared text.
                        cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 50))
                        Try
                            conn.Open()
                            ' As in the OleDb insert, ExecuteScalar's result is discarded.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            ' The connection is closed before the error is reported, and only if
                            ' it is still open.
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function


    ''' <summary>
    ''' Writes every column except the key to the row whose AnrufID equals the property. True means
    ''' the statement ran without an exception, not that a row matched: an AnrufID of 0 or an
    ''' unknown key changes nothing and still returns True.
    ''' </summary>
    Function Update() As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.update "
        Dim ret As Boolean = False
        Try
            If dbHWINI.IsMySQL Then
                ret = UpdateMySQL()
            Else
                ret = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Declared Public, unlike the other backend variants, so a direct call skips the IsMySQL check
    ''' in Update.
    ''' </summary>
    Function UpdateAccess() As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.update "
        Dim ret As Boolean = False

        Try

            Dim conn = dbHWINI.getConnOleDB

            If Not IsNothing(conn) Then
                Using conn
                    Dim Sql As String
                    ' The SET list has twenty placeholders in column order, followed by the key
                    ' placeholder in the WHERE clause, for twenty-one positional parameters in
                    ' all.
                    Sql = "UPDATE " & TableName & " SET " _
                        & " [CallHandle] = ?, [CallID] = ?, [CallActive] = ?" _
                        & ", [AnrufTel] = ?, [AnrufDatumZeit] = ?, [KzAngenommen] = ?, [KzUngenau] = ?, [Bemerkungen] = ?" _
                        & ", [KzUebernommen] = ?, [AnrufNr] = ?, [ServerID] = ?, [Tel] = ?, [Adressart] = ?" _
                        & ", [AdressNr] = ?, [AdressMatchcode] = ?, [AdressKurztext] = ?, [AdressMemo] = ?" _
                        & ", [Objekt] = ?, [ObjektMemo] = ?, [Sachbearbeiter] = ? " _
                        & " WHERE [AnrufID] = ?"
                    Using cmd As OleDbCommand = New OleDbCommand(Sql, conn)
                        cmd.Parameters.Add("@CallHandle", OleDbType.Integer).Value = CallHandle
                        cmd.Parameters.Add("@CallID", OleDbType.Integer).Value = CallID
                        cmd.Parameters.Add("@CallActive", OleDbType.Boolean).Value = CallActive
                        cmd.Parameters.Add("@AnrufTel", OleDbType.VarChar).Value = c_left(AnrufTel, 50)
                        ' Must stay fifth among the additions to line up with [AnrufDatumZeit] =
                        ' ?.
                        cmdPars_AddDate(cmd, "AnrufDatumZeit", AnrufDatumZeit)
                        cmd.Parameters.Add("@KzAngenommen", OleDbType.Boolean).Value = KzAngenommen
                        cmd.Parameters.Add("@KzUngenau", OleDbType.Boolean).Value = KzUngenau
                        cmd.Parameters.Add("@Bemerkungen", OleDbType.LongVarChar).Value = Bemerkungen
                        cmd.Parameters.Add("@KzUebernommen", OleDbType.Boolean).Value = KzUebernommen
                        cmd.Parameters.Add("@AnrufNr", OleDbType.VarChar).Value = c_left(AnrufNr, 50)
                        cmd.Parameters.Add("@ServerID", OleDbType.Integer).Value = ServerID
                        cmd.Parameters.Add("@Tel", OleDbType.VarChar).Value = c_left(Tel, 50)
                        cmd.Parameters.Add("@Adressart", OleDbType.VarChar).Value = c_left(Adressart, 10)
                        cmd.Parameters.Add("@AdressNr", OleDbType.Integer).Value = AdressNr
                        cmd.Parameters.Add("@AdressMatchcode", OleDbType.VarChar).Value = c_left(AdressMatchcode, 30)
                        cmd.Parameters.Add("@AdressKurztext", OleDbType.VarChar).Value = c_left(AdressKurztext, 250)
                        cmd.Parameters.Add("@AdressMemo", OleDbType.LongVarChar).Value = AdressMemo
                        cmd.Parameters.Add("@Objekt", OleDbType.VarChar).Value = c_left(Objekt, 50)
                        cmd.Parameters.Add("@ObjektMemo", OleDbType.LongVarChar).Value = ObjektMemo
                        cmd.Parameters.Add("@Sachbearbeiter", OleDbType.VarChar).Value = c_left(Sachbearbeiter, 50)
                        ' Added last because the WHERE placeholder is the final ? in the
                        ' statement. Moving it would bind the key to a SET column.
                        cmd.Parameters.Add("@AnrufID", OleDbType.Integer).Value = AnrufID
                        Try
                            conn.Open()
                            ' No affected-row count is read, which is why a missing row is not
                            ' detected.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

    Private Function UpdateMySQL() As Boolean
        Dim Prozedur = "Function Tab_Tapi_Anrufe.update "
        Dim ret As Boolean = False

        Try

            Dim conn = dbHWINI.getConnMySQL

            If Not IsNothing(conn) Then
                Using conn
                    Dim Sql As String
                    Sql = "UPDATE " & TableName & " SET " _
                        & " `CallHandle`=@CallHandle, `CallID`=@CallID, `CallActive`=@CallActive" _
                        & ", `AnrufTel`=@AnrufTel, `AnrufDatumZeit`=@AnrufDatumZeit, `KzAngenommen`=@KzAngenommen, `KzUngenau`=@KzUngenau, `Bemerkungen`=@Bemerkungen" _
                        & ", `KzUebernommen`=@KzUebernommen, `AnrufNr`=@AnrufNr, `ServerID`=@ServerID, `Tel`=@Tel, `Adressart`=@Adressart" _
                        & ", `AdressNr`=@AdressNr, `AdressMatchcode`=@AdressMatchcode, `AdressKurztext`=@AdressKurztext, `AdressMemo`=@AdressMemo" _
                        & ", `Objekt`=@Objekt, `ObjektMemo`=@ObjektMemo, `Sachbearbeiter`=@Sachbearbeiter " _
                        & " WHERE AnrufID = @AnrufID"
                    Using cmd As MySqlCommand = New MySqlCommand(Sql, conn)
                        cmd.Parameters.AddWithValue("@CallHandle", CallHandle)
                        cmd.Parameters.AddWithValue("@CallID", CallID)
                        cmd.Parameters.AddWithValue("@CallActive", CallActive)
                        cmd.Parameters.AddWithValue("@AnrufTel", c_left(AnrufTel, 50))
                        ' Adds the date parameter in the same way as the other insert and update
                        ' methods, and the value goes to the @AnrufDatumZeit placeholder.
                        cmdPars_AddDate(cmd, "AnrufDatumZeit", AnrufDatumZeit)
                        cmd.Parameters.AddWithValue("@KzAngenommen", KzAngenommen)
                        cmd.Parameters.AddWithValue("@KzUngenau", KzUngenau)
                        cmd.Parameters.AddWithValue("@Bemerkungen", Bemerkungen)
                        cmd.Parameters.AddWithValue("@KzUebernommen", KzUebernommen)
                        cmd.Parameters.AddWithValue("@AnrufNr", c_left(AnrufNr, 50))
                        cmd.Parameters.AddWithValue("@ServerID", ServerID)
                        cmd.Parameters.AddWithValue("@Tel", c_left(Tel, 50))
                        cmd.Parameters.AddWithValue("@Adressart", c_left(Adressart, 10))
                        cmd.Parameters.AddWithValue("@AdressNr", AdressNr)
                        cmd.Parameters.AddWithValue("@AdressMatchcode", c_left(AdressMatchcode, 30))
                        cmd.Parameters.AddWithValue("@AdressKurztext", c_left(AdressKurztext, 250))
                        cmd.Parameters.AddWithValue("@AdressMemo", AdressMemo)
                        cmd.Parameters.AddWithValue("@Objekt", c_left(Objekt, 50))
                        cmd.Parameters.AddWithValue("@ObjektMemo", ObjektMemo)
                        cmd.Parameters.AddWithValue("@Sachbearbeiter", c_left(Sachbearbeiter, 50))
                        ' The key is taken from the AnrufID property, so the object must have been
                        ' read, or had AnrufID set, before calling Update.
                        cmd.Parameters.AddWithValue("@AnrufID", AnrufID)
                        Try
                            conn.Open()
                            ' As in the other variants, the execution result is ignored, and ret
                            ' becomes True once the statement and close complete.
                            cmd.ExecuteScalar()
                            conn.Close()
                            ret = True
                        Catch ex As Exception
                            If conn.State <> ConnectionState.Closed Then conn.Close()
                            msgError(ex)
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return ret
    End Function

End Class
