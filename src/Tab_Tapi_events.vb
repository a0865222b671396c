' Maps one row of the Tapi_events table onto a set of public properties and moves it between those
' properties and the database. Read and ReadByFilter copy the first matching row into the
' properties. Insert and Update write the properties back. Each public operation checks
' dbHWINI.IsMySQL and then hands off to an OleDb (Access) or MySQL variant that builds the SQL,
' binds parameters and opens and closes its own connection. NoMatch is the state the read paths
' share: it tells callers whether the last read found a row. Errors go to msgError and become a
' False result; they are not rethrown.
Option Compare Text
Imports System.Data.OleDb
Imports MySql.Data.MySqlClient
''' <summary>
''' All columns are plain auto-properties. To add a row, set them and call Insert. To change a row,
''' call Read, edit the properties and call Update.
''' </summary>
Public Class Tab_Tapi_events

    Public Property DBGrp As String
    ''' <summary>
    ''' TableName is pasted into every SQL statement. Changing it after construction points Read,
    ''' Insert and Update at another table, which must have the same column names.
    ''' </summary>
    Public Property TableName As String
    ''' <summary>
    ''' Each ReadByFilter variant sets this True first and sets it False only after it has copied a
    ''' row. Read and ReadByFilter return its negation. Insert and Update never touch it.
    ''' </summary>
    Public Property NoMatch As Boolean

    ''' <summary>
    ''' Update uses this key in its WHERE clause. Insert does not send it, so the database has to
    ''' supply it for new rows.
    ''' </summary>
    Public Property ID As Integer
    ''' <summary>
    ''' Neither constructor assigns Zeit, so it keeps Date's default value until a row is read or
    ''' the caller sets it.
    ''' </summary>
    Public Property Zeit As Date
    Public Property DeviceID As Integer
    Public Property lblMessage As String
    Public Property Message As Integer
    Public Property lblValue1 As String
    Public Property Value1 As Integer
    Public Property lblValue2 As String
    Public Property Value2 As Integer
    Public Property lblValue3 As String
    Public Property Value3 As Integer
    Public Property lblValue4 As String
    Public Property Value4 As Integer
    Public Property lblValue5 As String
    Public Property Value5 As Integer
    Public Property lblValue6 As String
    Public Property Value6 As Integer
    Public Property lblString1 As String
    Public Property String1 As String
    Public Property lblString2 As String
    Public Property String2 As String
    Public Property lblString3 As String
    Public Property String3 As String
    ''' <summary>
    ''' Read through col_bool. Written as OleDbType.Boolean for Access, or with a Boolean-typed
    ''' AddWithValue for MySQL.
    ''' </summary>
    Public Property verarbeitet As Boolean

    ''' <summary>
    ''' Only fills in defaults and never touches the database. Use it to build a new event before
    ''' calling Insert.
    ''' </summary>
    Public Sub New()
        ' Initialisierung der Felder
        DBGrp = "HWINI"
        TableName = "Tapi_events"
        NoMatch = False
        ID = 0
        DeviceID = 0
        lblMessage = ""
        Message = 0
        lblValue1 = ""
        Value1 = 0
        lblValue2 = ""
        Value2 = 0
        lblValue3 = ""
        Value3 = 0
        lblValue4 = ""
        Value4 = 0
        lblValue5 = ""
        Value5 = 0
        lblValue6 = ""
        Value6 = 0
        lblString1 = ""
        String1 = ""
        lblString2 = ""
        String2 = ""
        lblString3 = ""
        String3 = ""
        verarbeitet = False
    End Sub
    ''' <summary>
    ''' Sets the same defaults as the parameterless constructor, then loads the row with key _ID. If
    ''' no row matches or the read fails, ID still holds _ID and the other properties keep their
    ''' defaults. The caller can only tell these cases apart by checking NoMatch afterwards.
    ''' </summary>
    Public Sub New(ByVal _ID As Integer)
        ' Initialisierung der Felder
        DBGrp = "HWINI"
        TableName = "Tapi_events"
        NoMatch = False
        ID = 0
        DeviceID = 0
        lblMessage = ""
        Message = 0
        lblValue1 = ""
        Value1 = 0
        lblValue2 = ""
        Value2 = 0
        lblValue3 = ""
        Value3 = 0
        lblValue4 = ""
        Value4 = 0
        lblValue5 = ""
        Value5 = 0
        lblValue6 = ""
        Value6 = 0
        lblString1 = ""
        String1 = ""
        lblString2 = ""
        String2 = ""
        lblString3 = ""
        String3 = ""
        verarbeitet = False

        Dim myFn As String = "Sub Tab_Tapi_events.new " & _ID

        Try
            ID = _ID
            ' Daten aus der Datenbank lesen
            Read(ID)

        Catch ex As Exception
            ' Read already reports its own errors. This handler only catches what escapes it, so
            ' construction always completes and never throws.
            msgError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Builds an equality filter on the key and delegates to ReadByFilter. For example, Read(42)
    ''' runs "SELECT * FROM Tapi_events WHERE ID = 42" and returns True only if that row exists.
    ''' </summary>
    Public Function Read(ByVal _ID As Integer) As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.Read " & _ID

        Try
            ' ID setzen
            ID = _ID

            ' Filterbedingung definieren
            Dim sFilter As String = "ID = " & ID & ""

            ' Datensatz basierend auf der ID einlesen
            ReadByFilter(sFilter)

        Catch ex As Exception
            ' ID has already been set to _ID at this point, so even after a failure the object
            ' carries the requested key.
            msgError(ex)
        End Try

        ' The result comes from NoMatch, not from ReadByFilter's return value. If an exception
        ' happens before a read variant resets NoMatch, the result reflects the previous read.
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' sFilter is raw SQL that goes after WHERE, so it must use column names and literal syntax the
    ''' active database accepts. An empty filter reads the first row of the whole table.
    ''' </summary>
    Public Function ReadByFilter(ByVal sFilter As String) As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.ReadByFilter " & sFilter

        Try

            ' The same IsMySQL switch picks the backend in Insert and Update. All three therefore
            ' always talk to the same kind of database.
            If dbHWINI.IsMySQL Then
                ReadByFilterMySQL(sFilter)
            Else
                ReadByFilterAccess(sFilter)
            End If

        Catch ex As Exception
            msgError(ex)
        End Try

        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Access path. On no match or failure, the properties are not cleared and still hold whatever
    ''' an earlier read or the caller put there. Check the return value before trusting them.
    ''' </summary>
    Private Function ReadByFilterAccess(ByVal sFilter As String) As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.ReadByFilterAccess " & sFilter
        Try
            ' Setting NoMatch first means every early return, exception or empty result below
            ' yields False.
            NoMatch = True
            Dim objConnection As OleDbConnection
            objConnection = dbHWINI.getConnOleDB()
            ' Without a connection, the method returns False before any property is changed.
            If (IsNothing(objConnection)) Then
                Return Not NoMatch
            End If
            ' The Using block disposes the connection whether the code leaves normally, by
            ' exception, or through the inner handler.
            Using (objConnection)

                Dim mySQL As String = "SELECT * FROM " & TableName
                ' Len returns 0 for a Nothing string as well as an empty one, so a Nothing filter
                ' also reads without a WHERE clause.
                If Len(sFilter) <> 0 Then
                    ' im Filterstring das Platzhalterzeichen "*" durch "%" ersetzen
                    ' --> ACHTUNG: Null und leerer String sind 2 verschiedene Dinge!!!
                    sFilter = Replace(sFilter, "*", "%")
                    ' Example: the filter "String1 LIKE 'Tel*'" becomes "SELECT * FROM Tapi_events
                    ' WHERE String1 LIKE 'Tel%'". Every "*" is replaced, including any inside
                    ' quoted values.
                    mySQL = mySQL & " WHERE " & sFilter
                End If
                Using objCommand As OleDbCommand = New OleDbCommand(mySQL, objConnection)
                    Try
                        ' The connection is opened inside the inner Try, so failures to open or
                        ' execute are reported here and leave NoMatch True.
                        objConnection.Open()
                        Dim objReader As OleDbDataReader
                        objReader = objCommand.ExecuteReader()
                        ' The loop body runs at most once because of Exit While, so only the first
                        ' row is used. With no ORDER BY, the database decides which row that is
                        ' when several match.
                        While objReader.Read()
                            ID = col_int(objReader, "ID")
                            Zeit = col_date(objReader, "Zeit")
                            DeviceID = col_int(objReader, "DeviceID")
                            lblMessage = col_Str(objReader, "lblMessage", 0)
                            Message = col_int(objReader, "Message")
                            lblValue1 = col_Str(objReader, "lblValue1", 0)
                            Value1 = col_int(objReader, "Value1")
                            lblValue2 = col_Str(objReader, "lblValue2", 0)
                            Value2 = col_int(objReader, "Value2")
                            lblValue3 = col_Str(objReader, "lblValue3", 0)
                            Value3 = col_int(objReader, "Value3")
                            lblValue4 = col_Str(objReader, "lblValue4", 0)
                            Value4 = col_int(objReader, "Value4")
                            lblValue5 = col_Str(objReader, "lblValue5", 0)
                            Value5 = col_int(objReader, "Value5")
                            lblValue6 = col_Str(objReader, "lblValue6", 0)
                            Value6 = col_int(objReader, "Value6")
                            lblString1 = col_Str(objReader, "lblString1", 0)
                            String1 = col_Str(objReader, "String1", 0)
                            lblString2 = col_Str(objReader, "lblString2", 0)
                            String2 = col_Str(objReader, "String2", 0)
                            lblString3 = col_Str(objReader, "lblString3", 0)
                            String3 = col_Str(objReader, "String3", 0)
                            verarbeitet = col_bool(objReader, "verarbeitet")
                            ' NoMatch becomes False only after every column has been copied. If
                            ' one of the col_ helpers throws partway through, some properties are
                            ' already overwritten while the read still counts as failed.
                            NoMatch = False
                            Exit While
                        End While
                        ' This line is skipped when an exception occurs; the surrounding Using
                        ' still disposes the connection.
                        objConnection.Close()


                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' MySQL twin of ReadByFilterAccess, with the same NoMatch handling, filter rewriting and
    ''' first-row-only rule. Keep the two column lists identical when either one changes.
    ''' </summary>
    Private Function ReadByFilterMySQL(ByVal sFilter As String) As Boolean
        ' _ID here is the compiler-generated backing field of the ID property, so the text holds
        ' the current ID rather than the filter.
        Dim myFn As String = "Function Tab_Tapi_events.Read " & _ID
        Try
            NoMatch = True
            Dim objConnection As MySqlConnection
            objConnection = dbHWINI.getConnMySQL()
            If (IsNothing(objConnection)) Then
                Return Not NoMatch
            End If
            Using (objConnection)

                Dim mySQL As String = "SELECT * FROM " & TableName
                If Len(sFilter) <> 0 Then
                    ' im Filterstring das Platzhalterzeichen "*" durch "%" ersetzen
                    ' --> ACHTUNG: Null und leerer String sind 2 verschiedene Dinge!!!
                    sFilter = Replace(sFilter, "*", "%")
                    mySQL = mySQL & " WHERE " & sFilter
                End If
                Using objCommand As MySqlCommand = New MySqlCommand(mySQL, objConnection)
                    Try
                        objConnection.Open()
                        Dim objReader As MySqlDataReader
                        objReader = objCommand.ExecuteReader()
                        ' As in the Access variant, only the first row is copied, and its choice
                        ' among several matches is left to the database.
                        While objReader.Read()
                            ID = col_int(objReader, "ID")
                            Zeit = col_date(objReader, "Zeit")
                            DeviceID = col_int(objReader, "DeviceID")
                            lblMessage = col_Str(objReader, "lblMessage", 0)
                            Message = col_int(objReader, "Message")
                            lblValue1 = col_Str(objReader, "lblValue1", 0)
                            Value1 = col_int(objReader, "Value1")
                            lblValue2 = col_Str(objReader, "lblValue2", 0)
                            Value2 = col_int(objReader, "Value2")
                            lblValue3 = col_Str(objReader, "lblValue3", 0)
                            Value3 = col_int(objReader, "Value3")
                            lblValue4 = col_Str(objReader, "lblValue4", 0)
                            Value4 = col_int(objReader, "Value4")
                            lblValue5 = col_Str(objReader, "lblValue5", 0)
                            Value5 = col_int(objReader, "Value5")
                            lblValue6 = col_Str(objReader, "lblValue6", 0)
                            Value6 = col_int(objReader, "Value6")
                            lblString1 = col_Str(objReader, "lblString1", 0)
                            String1 = col_Str(objReader, "String1", 0)
                            lblString2 = col_Str(objReader, "lblString2", 0)
                            String2 = col_Str(objReader, "String2", 0)
                            lblString3 = col_Str(objReader, "lblString3", 0)
                            String3 = col_Str(objReader, "String3", 0)
                            verarbeitet = col_bool(objReader, "verarbeitet")
                            ' A match is recorded only after all 23 data columns have been
                            ' assigned.
                            NoMatch = False
                            Exit While
                        End While
                        objConnection.Close()


                    Catch ex As Exception
                        msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try
        Return Not NoMatch
    End Function
    ''' <summary>
    ''' Returns True only when the chosen variant ran its INSERT without an exception. False means
    ''' the failure has already been reported through msgError.
    ''' </summary>
    Public Function Insert() As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.insert "
        Dim myRc As Boolean = False
        Try
            If dbHWINI.IsMySQL Then
                myRc = InsertMySQL()
            Else
                myRc = InsertAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return myRc
    End Function
    ''' <summary>
    ''' Access path for Insert. It adds a new row from the current property values, and ID is not
    ''' part of it.
    ''' </summary>
    Private Function InsertAccess() As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.insertAccess "
        Dim myRc As Boolean = False
        Try
            Dim objConnection As OleDbConnection
            objConnection = dbHWINI.getConnOleDB()
            If (IsNothing(objConnection)) Then
                Return myRc
            End If
            Using (objConnection)

                ' OleDb binds "?" placeholders by position, not by name. The 23 parameters below
                ' must be added in exactly this column order, and the "@" names are ignored.
                Dim mySQLinsert As String = "INSERT INTO " & TableName & " ([Zeit], [DeviceID], [lblMessage], [Message], [lblValue1], [Value1], [lblValue2], [Value2], [lblValue3], [Value3], [lblValue4], [Value4], [lblValue5], [Value5], [lblValue6], [Value6], [lblString1], [String1], [lblString2], [String2], [lblString3], [String3], [verarbeitet]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)"

                Using objCommand As OleDbCommand = New OleDbCommand(mySQLinsert, objConnection)
                    ' cmdPars_AddDate has to add exactly one parameter here, as the first one,
                    ' because Zeit is the first placeholder.
                    cmdPars_AddDate(objCommand, "Zeit", Zeit)
                    objCommand.Parameters.Add("@DeviceID", OleDbType.Integer).Value = DeviceID
                    ' Labels are passed through c_left with length 50, and String1 to String3 with
                    ' 255. These sizes must be kept in step with the table's text column sizes.
                    objCommand.Parameters.Add("@lblMessage", OleDbType.VarChar).Value = c_left(lblMessage, 50)
                    objCommand.Parameters.Add("@Message", OleDbType.Integer).Value = Message
                    objCommand.Parameters.Add("@lblValue1", OleDbType.VarChar).Value = c_left(lblValue1, 50)
                    objCommand.Parameters.Add("@Value1", OleDbType.Integer).Value = Value1
                    objCommand.Parameters.Add("@lblValue2", OleDbType.VarChar).Value = c_left(lblValue2, 50)
                    objCommand.Parameters.Add("@Value2", OleDbType.Integer).Value = Value2
                    objCommand.Parameters.Add("@lblValue3", OleDbType.VarChar).Value = c_left(lblValue3, 50)
                    objCommand.Parameters.Add("@Value3", OleDbType.Integer).Value = Value3
                    objCommand.Parameters.Add("@lblValue4", OleDbType.VarChar).Value = c_left(lblValue4, 50)
                    objCommand.Parameters.Add("@Value4", OleDbType.Integer).Value = Value4
                    objCommand.Parameters.Add("@lblValue5", OleDbType.VarChar).Value = c_left(lblValue5, 50)
                    objCommand.Parameters.Add("@Value5", OleDbType.Integer).Value = Value5
                    objCommand.Parameters.Add("@lblValue6", OleDbType.VarChar).Value = c_left(lblValue6, 50)
                    objCommand.Parameters.Add("@Value6", OleDbType.Integer).Value = Value6
                    objCommand.Parameters.Add("@lblString1", OleDbType.VarChar).Value = c_left(lblString1, 50)
                    objCommand.Parameters.Add("@String1", OleDbType.VarChar).Value = c_left(String1, 255)
                    objCommand.Parameters.Add("@lblString2", OleDbType.VarChar).Value = c_left(lblString2, 50)
                    objCommand.Parameters.Add("@String2", OleDbType.VarChar).Value = c_left(String2, 255)
                    objCommand.Parameters.Add("@lblString3", OleDbType.VarChar).Value = c_left(lblString3, 50)
                    objCommand.Parameters.Add("@String3", OleDbType.VarChar).Value = c_left(String3, 255)
                    ' The last parameter added corresponds to the last placeholder. Inserting a
                    ' column anywhere means adding its parameter at the matching position.
                    objCommand.Parameters.Add("@verarbeitet", OleDbType.Boolean).Value = verarbeitet

                    Try
                        objConnection.Open()
                        ' ExecuteScalar's return value is discarded, so success means only that no
                        ' exception was thrown.
                        objCommand.ExecuteScalar()
                        objConnection.Close()
                        ' The result is set to True only after the statement ran and the
                        ' connection closed.
                        myRc = True
                    Catch ex As Exception
                        ' On failure, an open connection is closed before the error is reported.
                        ' The Using block then disposes it.
                        If (Not objConnection.State = ConnectionState.Closed) Then
                            objConnection.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try
        ' The key the database gave the new row is not read back, so ID keeps its previous value
        ' after a successful Insert.
        Return myRc
    End Function
    ''' <summary>
    ''' MySQL path for Insert. Parameters are bound by their @ names, so the order of the calls does
    ''' not matter, but each name must match a placeholder in the statement.
    ''' </summary>
    Private Function InsertMySQL() As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.insertMySQL "
        Dim myRc As Boolean = False
        Try
            Dim objConnection As MySqlConnection
            objConnection = dbHWINI.getConnMySQL()
            If (IsNothing(objConnection)) Then
                Return myRc
            End If
            Using (objConnection)
                ' Backticks quote the column names for MySQL, just as square brackets do in the
                ' Access statement.
                Dim mySQLinsert As String = "INSERT INTO " & TableName & " (`Zeit`, `DeviceID`, `lblMessage`, `Message`, `lblValue1`, `Value1`, `lblValue2`, `Value2`, `lblValue3`, `Value3`, `lblValue4`, `Value4`, `lblValue5`, `Value5`, `lblValue6`, `Value6`, `lblString1`, `String1`, `lblString2`, `String2`, `lblString3`, `String3`, `verarbeitet`) VALUES (@Zeit, @DeviceID, @lblMessage, @Message, @lblValue1, @Value1, @lblValue2, @Value2, @lblValue3, @Value3, @lblValue4, @Value4, @lblValue5, @Value5, @lblValue6, @Value6, @lblString1, @String1, @lblString2, @String2, @lblString3, @String3, @verarbeitet)"
                Using objCommand As MySqlCommand = New MySqlCommand(mySQLinsert, objConnection)
                    ' cmdPars_AddDate is given the name "Zeit" and is relied on to supply the
                    ' value for the @Zeit placeholder.
                    cmdPars_AddDate(objCommand, "Zeit", Zeit)
                    ' AddWithValue infers each parameter's type from the .NET value: Integer for
                    ' numbers, String for text and Boolean for verarbeitet.
                    objCommand.Parameters.AddWithValue("@DeviceID", DeviceID)
                    objCommand.Parameters.AddWithValue("@lblMessage", c_left(lblMessage, 50))
                    objCommand.Parameters.AddWithValue("@Message", Message)
                    objCommand.Parameters.AddWithValue("@lblValue1", c_left(lblValue1, 50))
                    objCommand.Parameters.AddWithValue("@Value1", Value1)
                    objCommand.Parameters.AddWithValue("@lblValue2", c_left(lblValue2, 50))
                    objCommand.Parameters.AddWithValue("@Value2", Value2)
                    objCommand.Parameters.AddWithValue("@lblValue3", c_left(lblValue3, 50))
                    objCommand.Parameters.AddWithValue("@Value3", Value3)
                    objCommand.Parameters.AddWithValue("@lblValue4", c_left(lblValue4, 50))
                    objCommand.Parameters.AddWithValue("@Value4", Value4)
                    objCommand.Parameters.AddWithValue("@lblValue5", c_left(lblValue5, 50))
                    objCommand.Parameters.AddWithValue("@Value5", Value5)
                    objCommand.Parameters.AddWithValue("@lblValue6", c_left(lblValue6, 50))
                    objCommand.Parameters.AddWithValue("@Value6", Value6)
                    objCommand.Parameters.AddWithValue("@lblString1", c_left(lblString1, 50))
                    objCommand.Parameters.AddWithValue("@String1", c_left(String1, 255))
                    objCommand.Parameters.AddWithValue("@lblString2", c_left(lblString2, 50))
                    objCommand.Parameters.AddWithValue("@String2", c_left(String2, 255))
                    objCommand.Parameters.AddWithValue("@lblString3", c_left(lblString3, 50))
                    objCommand.Parameters.AddWithValue("@String3", c_left(String3, 255))
                    objCommand.Parameters.AddWithValue("@verarbeitet", verarbeitet)
                    Try
                        objConnection.Open()
                        ' As on the Access side, success is the absence of an exception, and the
                        ' scalar result is ignored.
                        objCommand.ExecuteScalar()
                        objConnection.Close()
                        myRc = True
                    Catch ex As Exception
                        If (Not objConnection.State = ConnectionState.Closed) Then
                            objConnection.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try
        Return myRc
    End Function
    ''' <summary>
    ''' Returns True when the UPDATE executed without an exception. This includes the case where no
    ''' row has the current ID, because the affected-row count is not checked.
    ''' </summary>
    Public Function Update() As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.update "
        Dim myRc As Boolean = False
        Try
            If dbHWINI.IsMySQL Then
                myRc = UpdateMySQL()
            Else
                myRc = UpdateAccess()
            End If
        Catch ex As Exception
            msgError(ex)
        End Try
        Return myRc
    End Function

    ''' <summary>
    ''' Access path for Update. It overwrites every column except ID on the row whose key equals the
    ''' ID property, so all properties must hold the values wanted in the table.
    ''' </summary>
    Public Function UpdateAccess() As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.update "
        Dim myRc As Boolean = False
        Try
            Dim objConnection As OleDbConnection
            objConnection = dbHWINI.getConnOleDB()
            If (IsNothing(objConnection)) Then
                Return myRc
            End If
            Using (objConnection)

                ' The ID placeholder comes last in the SQL text, so its parameter must also be
                ' added last.
                Dim mySQLupdate As String = "UPDATE " & TableName & " SET " &
                    " [Zeit] = ?, [DeviceID] = ?, [lblMessage] = ?, [Message] = ?, [lblValue1] = ?, [Value1] = ?, [lblValue2] = ?, [Value2] = ?, [lblValue3] = ?, [Value3] = ?, [lblValue4] = ?, [Value4] = ?, [lblValue5] = ?, [Value5] = ?, [lblValue6] = ?, [Value6] = ?, [lblString1] = ?, [String1] = ?, [lblString2] = ?, [String2] = ?, [lblString3] = ?, [String3] = ?, [verarbeitet] = ? " &
                    " WHERE [ID] = ?"

                Using objCommand As OleDbCommand = New OleDbCommand(mySQLupdate, objConnection)
                    ' As in InsertAccess, Zeit must be the first parameter because OleDb matches
                    ' placeholders by position.
                    cmdPars_AddDate(objCommand, "Zeit", Zeit)
                    objCommand.Parameters.Add("@DeviceID", OleDbType.Integer).Value = DeviceID
                    objCommand.Parameters.Add("@lblMessage", OleDbType.VarChar).Value = c_left(lblMessage, 50)
                    objCommand.Parameters.Add("@Message", OleDbType.Integer).Value = Message
                    objCommand.Parameters.Add("@lblValue1", OleDbType.VarChar).Value = c_left(lblValue1, 50)
                    objCommand.Parameters.Add("@Value1", OleDbType.Integer).Value = Value1
                    objCommand.Parameters.Add("@lblValue2", OleDbType.VarChar).Value = c_left(lblValue2, 50)
                    objCommand.Parameters.Add("@Value2", OleDbType.Integer).Value = Value2
                    objCommand.Parameters.Add("@lblValue3", OleDbType.VarChar).Value = c_left(lblValue3, 50)
                    objCommand.Parameters.Add("@Value3", OleDbType.Integer).Value = Value3
                    objCommand.Parameters.Add("@lblValue4", OleDbType.VarChar).Value = c_left(lblValue4, 50)
                    objCommand.Parameters.Add("@Value4", OleDbType.Integer).Value = Value4
                    objCommand.Parameters.Add("@lblValue5", OleDbType.VarChar).Value = c_left(lblValue5, 50)
                    objCommand.Parameters.Add("@Value5", OleDbType.Integer).Value = Value5
                    objCommand.Parameters.Add("@lblValue6", OleDbType.VarChar).Value = c_left(lblValue6, 50)
                    objCommand.Parameters.Add("@Value6", OleDbType.Integer).Value = Value6
                    objCommand.Parameters.Add("@lblString1", OleDbType.VarChar).Value = c_left(lblString1, 50)
                    objCommand.Parameters.Add("@String1", OleDbType.VarChar).Value = c_left(String1, 255)
                    objCommand.Parameters.Add("@lblString2", OleDbType.VarChar).Value = c_left(lblString2, 50)
                    objCommand.Parameters.Add("@String2", OleDbType.VarChar).Value = c_left(String2, 255)
                    objCommand.Parameters.Add("@lblString3", OleDbType.VarChar).Value = c_left(lblString3, 50)
                    objCommand.Parameters.Add("@String3", OleDbType.VarChar).Value = c_left(String3, 255)
                    objCommand.Parameters.Add("@verarbeitet", OleDbType.Boolean).Value = verarbeitet
                    ' This binds the WHERE [ID] = ? placeholder. ID = 0, the constructor default,
                    ' addresses a row only if the table has that key.
                    objCommand.Parameters.Add("@ID", OleDbType.Integer).Value = ID

                    Try
                        objConnection.Open()
                        ' The number of updated rows is not examined; completing without an
                        ' exception is treated as success.
                        objCommand.ExecuteScalar()
                        objConnection.Close()
                        myRc = True
                    Catch ex As Exception
                        ' Closing before reporting leaves no open connection behind while the
                        ' error is handled.
                        If (Not objConnection.State = ConnectionState.Closed) Then
                            objConnection.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try
        Return myRc
    End Function
    ''' <summary>
    ''' MySQL path for Update. It overwrites the same 23 columns, selected by ID, using named
    ''' parameters.
    ''' </summary>
    Private Function UpdateMySQL() As Boolean
        Dim myFn As String = "Function Tab_Tapi_events.update "
        Dim myRc As Boolean = False
        Try
            Dim objConnection As MySqlConnection
            objConnection = dbHWINI.getConnMySQL()
            If (IsNothing(objConnection)) Then
                Return myRc
            End If
            Using (objConnection)
                ' Every data column appears in SET, so a property left at its default writes that
                ' default over the stored value.
                Dim mySQLupdate As String = "UPDATE " & TableName & " SET  `Zeit`=@Zeit, `DeviceID`=@DeviceID, `lblMessage`=@lblMessage, `Message`=@Message, `lblValue1`=@lblValue1, `Value1`=@Value1, `lblValue2`=@lblValue2, `Value2`=@Value2, `lblValue3`=@lblValue3, `Value3`=@Value3, `lblValue4`=@lblValue4, `Value4`=@Value4, `lblValue5`=@lblValue5, `Value5`=@Value5, `lblValue6`=@lblValue6, `Value6`=@Value6, `lblString1`=@lblString1, `String1`=@String1, `lblString2`=@lblString2, `String2`=@String2, `lblString3`=@lblString3, `String3`=@String3, `verarbeitet`=@verarbeitet  WHERE ID = @ID"
                Using objCommand As MySqlCommand = New MySqlCommand(mySQLupdate, objConnection)
                    cmdPars_AddDate(objCommand, "Zeit", Zeit)
                    objCommand.Parameters.AddWithValue("@DeviceID", DeviceID)
                    objCommand.Parameters.AddWithValue("@lblMessage", c_left(lblMessage, 50))
                    objCommand.Parameters.AddWithValue("@Message", Message)
                    objCommand.Parameters.AddWithValue("@lblValue1", c_left(lblValue1, 50))
                    objCommand.Parameters.AddWithValue("@Value1", Value1)
                    objCommand.Parameters.AddWithValue("@lblValue2", c_left(lblValue2, 50))
                    objCommand.Parameters.AddWithValue("@Value2", Value2)
                    objCommand.Parameters.AddWithValue("@lblValue3", c_left(lblValue3, 50))
                    objCommand.Parameters.AddWithValue("@Value3", Value3)
                    objCommand.Parameters.AddWithValue("@lblValue4", c_left(lblValue4, 50))
                    objCommand.Parameters.AddWithValue("@Value4", Value4)
                    objCommand.Parameters.AddWithValue("@lblValue5", c_left(lblValue5, 50))
                    objCommand.Parameters.AddWithValue("@Value5", Value5)
                    objCommand.Parameters.AddWithValue("@lblValue6", c_left(lblValue6, 50))
                    objCommand.Parameters.AddWithValue("@Value6", Value6)
                    objCommand.Parameters.AddWithValue("@lblString1", c_left(lblString1, 50))
                    objCommand.Parameters.AddWithValue("@String1", c_left(String1, 255))
                    objCommand.Parameters.AddWithValue("@lblString2", c_left(lblString2, 50))
                    objCommand.Parameters.AddWithValue("@String2", c_left(String2, 255))
                    objCommand.Parameters.AddWithValue("@lblString3", c_left(lblString3, 50))
                    objCommand.Parameters.AddWithValue("@String3", c_left(String3, 255))
                    objCommand.Parameters.AddWithValue("@verarbeitet", verarbeitet)
                    ' The @ID parameter selects the row. Here its position in the parameter list
                    ' does not matter, only its name.
                    objCommand.Parameters.AddWithValue("@ID", ID)
                    Try
                        objConnection.Open()
                        objCommand.ExecuteScalar()
                        objConnection.Close()
                        ' myRc becomes True only when execution and closing both succeed.
                        myRc = True
                    Catch ex As Exception
                        If (Not objConnection.State = ConnectionState.Closed) Then
                            objConnection.Close()
                        End If
                        msgError(ex)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            msgError(ex)
        End Try
        ' Errors caught by either handler leave myRc False.
        Return myRc
    End Function

End Class
