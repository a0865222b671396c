Option Compare Text
Imports MySql.Data.MySqlClient
Imports MySql.Data.Types
''' <summary>
''' Nearly every helper in this module catches all exceptions and falls back to a default return
''' value (False, 0, "" or an unset Date), so callers learn of a failure only from that value. The
''' connection and lookup helpers also report the exception through msgError.
''' </summary>
Module modDB
  Public Const TAB_NAME_INI As String = "ini"
  Public Const TAB_NAME_StdrdWerte As String = "StdrdWerte"
  Public Const TAB_NAME_TAPI_Anrufe As String = "TAPI_Anrufe"
  Public Const TAB_NAME_TAPI_AnrufeServer As String = "TAPI_AnrufeServer"
  Public Const TAB_NAME_TAPI_Events As String = "TAPI_Events"
  Public Const TAB_NAME_TAPI_TelIdx As String = "TAPI_TelIdx"
  Public Const TAB_NAME_Mitarb As String = "Mitarb"

  ''' <summary>
  ''' Adds a parameter named "@" &amp; sFldname. Dates before 1901-01-01 are sent as NULL, except
  ''' values after 1899-12-29 00:00 and before 1899-12-31 00:00, which are passed through unchanged.
  ''' For example, Date's default 0001-01-01 becomes NULL, while 1899-12-30 00:00 is sent as a real
  ''' date. Returns True only if adding the parameter did not throw.
  ''' </summary>
  Public Function cmdPars_AddDate(ByRef cmd As MySqlCommand, ByVal sFldname As String, ByVal dateValue As Date) As Boolean
    cmdPars_AddDate = False
    Try
      Dim bToNull As Boolean = False
      If dateValue < c_Date("1901-01-01") Then
        If dateValue > c_Date("1899-12-29") And dateValue < c_Date("1899-12-31") Then
          'Null
        Else
          bToNull = True
        End If
      End If
      If bToNull Then
        ' The type is set explicitly because DBNull.Value carries no date type for the provider to
        ' infer.
        cmd.Parameters.Add("@" & sFldname, MySqlDbType.Date).Value = DBNull.Value
      Else
        ' AddWithValue lets the MySQL provider infer the column type from the Date value.
        cmd.Parameters.AddWithValue("@" & sFldname, dateValue)
      End If
      cmdPars_AddDate = True
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Uses the same NULL rule as the MySQL overload, but both branches declare OleDbType.Date. OleDb
  ''' commands usually bind parameters by position, so calls must follow the placeholder order in
  ''' the SQL.
  ''' </summary>
  Public Function cmdPars_AddDate(ByRef cmd As OleDb.OleDbCommand, ByVal sFldname As String, ByVal dateValue As Date) As Boolean
    cmdPars_AddDate = False
    Try
      Dim bToNull As Boolean = False
      If dateValue < c_Date("1901-01-01") Then
        If dateValue > c_Date("1899-12-29") And dateValue < c_Date("1899-12-31") Then
          ' isNull
        Else
          bToNull = True
        End If
      End If
      If bToNull Then
        cmd.Parameters.Add("@" & sFldname, OleDb.OleDbType.Date).Value = DBNull.Value
      Else
        cmd.Parameters.Add("@" & sFldname, OleDb.OleDbType.Date).Value = dateValue
      End If
      cmdPars_AddDate = True
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Adds an Int32 parameter typed as OleDbType.Integer. Returns False only if Parameters.Add
  ''' throws.
  ''' </summary>
  Public Function cmdPars_AddInt(ByRef cmd As OleDb.OleDbCommand, ByVal sFldname As String, ByVal Value As Int32) As Boolean
    cmdPars_AddInt = False
    Try
      cmd.Parameters.Add("@" & sFldname, OleDb.OleDbType.Integer).Value = Value
      cmdPars_AddInt = True
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Sends only the time-of-day part of the value. For example, any date at 14:30:15 is sent as the
  ''' TimeSpan 14:30:15 and the day is dropped.
  ''' </summary>
  Public Function cmdPars_AddTime_versuch(ByRef cmd As MySqlCommand, ByVal sFldname As String, ByVal dateValue As Date) As Boolean
    cmdPars_AddTime_versuch = False
    Try
      If dateValue < c_Date("0001-01-01") Then
        cmd.Parameters.Add("@" & sFldname, MySqlDbType.Date).Value = DBNull.Value
      Else
        cmd.Parameters.Add("@" & sFldname, MySqlDbType.Time).Value = dateValue.TimeOfDay
      End If
      cmdPars_AddTime_versuch = True
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Creates the connection and the command but opens neither. The caller owns both objects and
  ''' must open and dispose them. The connection string is looked up per database name through
  ''' cIniFile.GetConnStrMySQL. On failure the error is reported and the ByRef arguments may keep
  ''' their previous values.
  ''' </summary>
  Public Function GetNewConnCMD(ByRef retConn As MySqlConnection, ByRef retCmd As MySqlCommand, ByVal sDatabase As String, ByVal sSQL As String) As Boolean
    GetNewConnCMD = False
    Try
      Dim sConnectionString = cIniFile.GetConnStrMySQL(sDatabase)
      retConn = New MySqlConnection(sConnectionString)
      retCmd = New MySqlCommand(sSQL, retConn)
      GetNewConnCMD = True
    Catch ex As Exception
      msgError(ex)
    End Try
  End Function

  ''' <summary>
  ''' Returns an unopened connection built from the configured connection string, or Nothing after
  ''' reporting the error. Callers must test for Nothing before using the result.
  ''' </summary>
  Public Function GetNewConnection(ByVal database As String) As MySqlConnection
    Dim sMeth As String = "Function modDB.GetNewConnection " & database
    GetNewConnection = Nothing
    Try
      Dim sConnectionString = cIniFile.GetConnStrMySQL(database)
      GetNewConnection = New MySqlConnection(sConnectionString)
    Catch ex As Exception
      msgError(ex)
    End Try
  End Function

  ''' <summary>
  ''' Builds the statement by plain concatenation, so Filter must be a complete WHERE condition with
  ''' any literals already quoted. Returns the first row's value of Field through c_str, or "" when
  ''' there is no row or an error occurs.
  ''' </summary>
  Public Function Table_GetValue2(ByVal Table As String, ByVal Field As String, ByVal Filter As String, ByVal database As String) As String
    Dim sMeth As String = "Function modDB.Table_GetValue " & Table & " " & Field & " " & Filter
    Table_GetValue2 = ""
    Try
      Dim conn As MySqlConnection = Nothing
      Dim cmd As MySqlCommand = Nothing
      Dim sSQL As String = "Select " & Field & " FROM " & Table & " WHERE " & Filter
      If GetNewConnCMD(conn, cmd, database, sSQL) Then
        ' The Using blocks dispose the connection and command created by GetNewConnCMD, even when
        ' the query throws.
        Using conn
          Using cmd
            Try
              conn.Open()
              Dim myReader As MySqlDataReader = cmd.ExecuteReader()
              While myReader.Read()
                ' The reader indexes columns by their bare name, so backticks in the selected
                ' field are removed before the lookup. For example, "`Wert`" becomes "Wert". This
                ' only works when Field is a single column name.
                Field = Field.Replace("`", "")
                Table_GetValue2 = c_str(myReader(Field).ToString)
                ' Only the first row is read. Any further rows are ignored.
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
  End Function


  ''' <summary>
  ''' Returns the same result as Table_GetValue2, but gets the connection from GetNewConnection and
  ''' builds the command itself.
  ''' </summary>
  Public Function Table_GetValue(ByVal Table As String, ByVal Field As String, ByVal Filter As String, ByVal database As String) As String
    Dim sMeth As String = "Function modDB.Table_GetValue " & Table & " " & Field & " " & Filter
    Table_GetValue = ""
    Try
      Dim conn As MySqlConnection = GetNewConnection(database)
      ' GetNewConnection has already reported its own failure, so a Nothing here just leaves the
      ' result as "".
      If Not IsNothing(conn) Then
        Using conn
          Dim sSQL As String = "Select " & Field & " FROM " & Table & " WHERE " & Filter
          Using cmd As New MySqlCommand(sSQL, conn)
            Try
              conn.Open()
              Dim myReader As MySqlDataReader = cmd.ExecuteReader()
              While myReader.Read()
                Field = Field.Replace("`", "")
                Table_GetValue = c_str(myReader(Field).ToString)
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
  End Function

  ''' <summary>
  ''' Fills a new DataSet and hands back the table called TableName through DT. The Using block
  ''' disposes the connection passed in by the caller, so that connection cannot be used after this
  ''' call. The adapter opens and closes the connection itself if it is closed. On an exception the
  ''' result is the default False.
  ''' </summary>
  Public Function DT_FromSQL_MySQL(ByRef conn As MySqlConnection, ByRef DT As DataTable, ByVal SQL As String, ByVal TableName As String, ByVal ConnTable As String) As Boolean
    Dim sMeth As String = "Function modDB.DS_AddTableFromSQL " & SQL
    Try
      Using conn
        Dim da As MySqlDataAdapter = New MySqlDataAdapter(SQL, conn)
        Dim ds As New DataSet("Dataset")
        da.Fill(ds, TableName)
        DT = ds.Tables(TableName)
        Return True
      End Using
    Catch ex As Exception
      msgError(ex)
    End Try
  End Function

  ''' <summary>
  ''' The OleDb counterpart of DT_FromSQL_MySQL. It also disposes the caller's connection and
  ''' returns False after an error.
  ''' </summary>
  Public Function DT_FromSQL_Access(ByRef conn As OleDb.OleDbConnection, ByRef DT As DataTable, ByVal SQL As String, ByVal TableName As String, ByVal ConnTable As String) As Boolean
    Dim sMeth As String = "Function modDB.DS_AddTableFromSQL " & SQL
    Try
      Using conn
        Dim da As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(SQL, conn)
        Dim ds As New DataSet("Dataset")
        da.Fill(ds, TableName)
        DT = ds.Tables(TableName)
        Return True
      End Using
    Catch ex As Exception
      msgError(ex)
    End Try
  End Function

  ''' <summary>
  ''' Fills the caller's DataSet instead of a new one. If a table named TableName already exists,
  ''' Fill adds the new rows to it rather than replacing it. The connection passed in is disposed
  ''' afterwards.
  ''' </summary>
  Public Function DS_AddTableFromSQL(ByRef conn As MySqlConnection, ByRef DS As DataSet, ByVal SQL As String, ByVal TableName As String, ByVal ConnTable As String) As Boolean
    Dim sMeth As String = "Function modDB.DS_AddTableFromSQL " & SQL
    Try
      Using conn
        Dim da As MySqlDataAdapter = New MySqlDataAdapter(SQL, conn)
        da.Fill(DS, TableName)
        Return True
      End Using
    Catch ex As Exception
      msgError(ex)
    End Try
  End Function

  ''' <summary>
  ''' Converts the cell with c_int. A missing column or a failed conversion yields 0 instead of an
  ''' exception, so callers cannot tell 0 from an error.
  ''' </summary>
  Public Function col_int(ByVal row As DataRow, ByVal sCol As String) As Integer
    col_int = 0
    Try
      col_int = c_int(row.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Keeps the result in iRet, so any exception from c_lng returns 0.
  ''' </summary>
  Public Function col_lng(ByVal row As DataRow, ByVal sCol As String) As Long
    Dim iRet As Long = 0
    Try
      iRet = c_lng(row.Item(sCol))
    Catch ex As Exception
    End Try
    Return iRet
  End Function

  ''' <summary>
  ''' Returns False when the column is missing or c_bool throws.
  ''' </summary>
  Public Function col_bool(ByVal row As DataRow, ByVal sCol As String) As Boolean
    col_bool = False
    Try
      col_bool = c_bool(row.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Returns "" when the column is missing or c_str throws.
  ''' </summary>
  Public Function col_Str(ByVal row As DataRow, ByVal sCol As String) As String
    col_Str = ""
    Try
      col_Str = c_str(row.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  Public Function col_dbl(ByVal row As DataRow, ByVal sCol As String) As Double
    col_dbl = 0
    Try
      col_dbl = c_dbl(row.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' No default is assigned first, so a failure returns Date's default 0001-01-01. cmdPars_AddDate
  ''' would later send that value as NULL.
  ''' </summary>
  Public Function col_date(ByVal row As DataRow, ByVal sCol As String) As Date
    Try
      col_date = c_Date(row.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' The reader overloads below follow the same rules as the DataRow versions: conversion through
  ''' the c_ helpers, with a default value on any exception.
  ''' </summary>
  Public Function col_int(ByVal dr As MySqlDataReader, ByVal sCol As String) As Integer
    col_int = 0
    Try
      col_int = c_int(dr.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  Public Function col_int(ByVal dr As OleDb.OleDbDataReader, ByVal sCol As String) As Integer
    col_int = 0
    Try
      col_int = c_int(dr.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  Public Function col_lng(ByVal dr As MySqlDataReader, ByVal sCol As String) As Long
    Dim iRet As Long = 0
    Try
      iRet = c_lng(dr.Item(sCol))
    Catch ex As Exception
    End Try
    Return iRet
  End Function

  Public Function col_lng(ByVal dr As OleDb.OleDbDataReader, ByVal sCol As String) As Long
    Dim iRet As Long = 0
    Try
      iRet = c_lng(dr.Item(sCol))
    Catch ex As Exception
    End Try
    Return iRet
  End Function

  Public Function col_bool(ByVal dr As MySqlDataReader, ByVal sCol As String) As Boolean
    col_bool = False
    Try
      col_bool = c_bool(dr.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  Public Function col_bool(ByVal dr As OleDb.OleDbDataReader, ByVal sCol As String) As Boolean
    col_bool = False
    Try
      col_bool = c_bool(dr.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' A positive iLen cuts the text to at most iLen characters. For example, "Hamburg" with iLen 3
  ''' gives "Ham". An iLen of zero or less keeps the full text.
  ''' </summary>
  Public Function col_Str(ByVal dr As MySqlDataReader, ByVal sCol As String, Optional ByVal iLen As Integer = 0) As String
    col_Str = ""
    Try
      col_Str = c_str(dr.Item(sCol))
      If iLen > 0 Then col_Str = Left(col_Str, iLen)
    Catch ex As Exception
    End Try
  End Function

  Public Function col_Str(ByVal dr As OleDb.OleDbDataReader, ByVal sCol As String, Optional ByVal iLen As Integer = 0) As String
    col_Str = ""
    Try
      col_Str = c_str(dr.Item(sCol))
      If iLen > 0 Then col_Str = Left(col_Str, iLen)
    Catch ex As Exception
    End Try
  End Function

  Public Function col_dbl(ByVal dr As MySqlDataReader, ByVal sCol As String) As Double
    col_dbl = 0
    Try
      col_dbl = c_dbl(dr.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  Public Function col_dbl(ByVal dr As OleDb.OleDbDataReader, ByVal sCol As String) As Double
    col_dbl = 0
    Try
      col_dbl = c_dbl(dr.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' As with the DataRow version, an exception leaves the result at 0001-01-01.
  ''' </summary>
  Public Function col_date(ByVal dr As MySqlDataReader, ByVal sCol As String) As Date
    Try
      col_date = c_Date(dr.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  Public Function col_date(ByVal dr As OleDb.OleDbDataReader, ByVal sCol As String) As Date
    Try
      col_date = c_Date(dr.Item(sCol))
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Returns False both for Nothing and for a table with zero rows.
  ''' </summary>
  Public Function DT_HasRows(ByRef dt As DataTable) As Boolean
    DT_HasRows = False
    Try
      If Not dt Is Nothing Then
        If dt.Rows.Count > 0 Then DT_HasRows = True
      End If
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Inserts or updates the INI table row for the group and variable. Wert is set before the
  ''' NoMatch check so that both branches write it. Returns True once Insert or Update returns
  ''' without throwing.
  ''' </summary>
  Private Function setTabINI(ByVal sGrp As String, ByVal sVar As String, ByVal sWert As String) As Boolean
    setTabINI = False
    Try
      Dim oIni As New Tab_INI(sGrp, sVar)
      oIni.Wert = sWert
      If oIni.NoMatch Then
        oIni.Grp = sGrp
        oIni.Wert = sWert
        oIni.Insert()
      Else
        oIni.Update()
      End If
      Return True
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Updates the in-memory setting first, then saves it under group "Optionen". The result of
  ''' saving is discarded.
  ''' </summary>
  Public Sub setOpt_Line(ByVal sLineName As String)
    Dim sMeth As String = ""
    Try
      cEinst.TAPI_Line = sLineName
      setTabINI("Optionen", "TAPI_LineName", sLineName)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' The Boolean is saved as CStr text, "True" or "False", after the in-memory setting has been
  ''' changed.
  ''' </summary>
  Public Function setOpt_TAPI_AnrufeAnzeigen(ByVal bWert As Boolean) As Boolean
    setOpt_TAPI_AnrufeAnzeigen = False
    Try
      cEinst.TAPI_AnrufeAnzeigen = bWert
      setOpt_TAPI_AnrufeAnzeigen = setTabINI("Optionen", "TAPI_AnrufeAnzeigen", CStr(bWert))
    Catch ex As Exception
    End Try
  End Function

  Public Function setOpt_TAPI_Anruf_Fuehrende0Abschneiden(ByVal bWert As Boolean) As Boolean
    setOpt_TAPI_Anruf_Fuehrende0Abschneiden = False
    Try
      cEinst.TAPI_Anruf_Fuehrende0Abschneiden = bWert
      setOpt_TAPI_Anruf_Fuehrende0Abschneiden = setTabINI("Optionen", "TAPI_Anruf_Fuehrende0Abschneiden", CStr(bWert))
    Catch ex As Exception
    End Try
  End Function

  Public Function setOpt_TAPI_Amt(ByVal sWert As String) As Boolean
    setOpt_TAPI_Amt = False
    Try
      cEinst.TAPI_Amt = sWert
      setOpt_TAPI_Amt = setTabINI("Optionen", "TAPI_Amt", sWert)
    Catch ex As Exception
    End Try
  End Function

  Public Function setOpt_TAPI_PosX(ByVal sWert As String) As Boolean
    setOpt_TAPI_PosX = False
    Try
      ' CInt throws on text such as "abc". In that case neither the setting nor the table changes
      ' and False is returned. "120" is stored as 120 in memory and as "120" in the table.
      cEinst.TAPI_PosX = CInt(sWert)
      setOpt_TAPI_PosX = setTabINI("Optionen", "TAPI_PosX", sWert)
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Only saves the value. No in-memory setting is changed.
  ''' </summary>
  Public Function setOpt_TAPI_Version(ByVal sWert As String) As Boolean
    setOpt_TAPI_Version = False
    Try
      setOpt_TAPI_Version = setTabINI("Optionen", "TAPI_Version", sWert)
    Catch ex As Exception
    End Try
  End Function

  Public Function setOpt_TAPI_PosY(ByVal sWert As String) As Boolean
    setOpt_TAPI_PosY = False
    Try
      ' Uses the same conversion rule as TAPI_PosX. A value that is not a number aborts the call
      ' before anything is saved.
      cEinst.TAPI_PosY = CInt(sWert)
      setOpt_TAPI_PosY = setTabINI("Optionen", "TAPI_PosY", sWert)
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Inserts or updates the standard-value row for sFld. Unlike setTabINI, it returns whatever
  ''' Insert or Update returns.
  ''' </summary>
  Public Function setStdWert(ByVal sFld As String, ByVal sWert As String) As Boolean
    setStdWert = False
    Try
      Dim oStdWert As New Tab_Stdrdwerte(sFld)
      oStdWert.Wert = sWert
      If oStdWert.NoMatch Then
        setStdWert = oStdWert.Insert()
      Else
        setStdWert = oStdWert.Update()
      End If
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' The media mode is saved as its decimal text, for example 4 becomes "4".
  ''' </summary>
  Public Function setOpt_TAPI_MediaMode(ByVal iWert As Integer) As Boolean
    setOpt_TAPI_MediaMode = False
    Try
      cEinst.TAPI_MediaMode = iWert
      setOpt_TAPI_MediaMode = setTabINI("Optionen", "TAPI_MediaMode", CStr(iWert))
    Catch ex As Exception
    End Try
  End Function

  ''' <summary>
  ''' Normalises the phone number according to the settings, looks it up through
  ''' Tab_Tapi_telidx_Ext, and returns a display line made of the number, the short address text and
  ''' the current time as HH:mm. The ByRef outputs are set only when a match is found.
  ''' </summary>
  Public Function Test_FindAdresse(ByVal sTelNr As String, ByRef sRetAdressart As String, _
                                   ByRef iRetAdressNr As Integer, ByRef sRetsObjekt As String) As String
    Test_FindAdresse = String.Empty
    Try
      If cEinst.TAPI_Anruf_Fuehrende0Abschneiden Then
        ' Removes one leading zero when the number has more than one character. For example,
        ' "07111234" becomes "7111234". This runs before the country-code check, so with both
        ' options enabled "00497111234" becomes "0497111234" and no longer matches "0049*".
        If c_left(sTelNr, 1) = "0" And Len(sTelNr) > 1 Then sTelNr = Mid(sTelNr, 2)
      End If
      If cEinst.TAPI_Anruf_0049_enfernen Then
        ' "00497111234" becomes "0" & Mid(sTelNr, 5), which is "07111234". "+497111234" becomes
        ' "0" & Mid(sTelNr, 4), also "07111234".
        If sTelNr Like "0049*" Then sTelNr = "0" & Mid(sTelNr, 5)
        If sTelNr Like "+49*" Then sTelNr = "0" & Mid(sTelNr, 4)
      End If
      Dim bIstSammelnummer As Boolean = False
      Dim TelIdxExt As New Tab_Tapi_telidx_Ext
      TelIdxExt.FindAdresse(sTelNr, bIstSammelnummer)
      If Not TelIdxExt.NoMatch Then
        ' A number flagged as a Sammelnummer gets " ? " between the number and the address text.
        If bIstSammelnummer Then
          Test_FindAdresse = sTelNr & " ? " & TelIdxExt.AdressKurztext & " " & Format(Now, "HH:mm")
        Else
          Test_FindAdresse = sTelNr & " " & TelIdxExt.AdressKurztext & " " & Format(Now, "HH:mm")
        End If
        sRetAdressart = TelIdxExt.Adressart
        iRetAdressNr = TelIdxExt.AdressNr
        sRetsObjekt = TelIdxExt.Objekt
      Else
        ' When no match is found, the ByRef outputs keep their incoming values.
        Test_FindAdresse = sTelNr & " unbekannt " & Format(Now, "HH:mm")
      End If
    Catch ex As Exception
      ' After an error the result stays String.Empty.
      msgError(ex)
    End Try
  End Function

End Module
