' Runs queries that return a single value, finds whether the app was last used more than a week
' ago, and resets database records between uses. Database_query_one_fn and the first
' Memory_query_one_fn read ExecuteScalar, the former through a local OLE DB record for a named
' database and the latter through the shared uMemory connection. The second Memory_query_one_fn
' builds its own SELECT and fills uMemory's DataSet instead. Most routines report through
' uOp.Success and clear uOp.Subr on leaving.
Partial Module Database_common
    Function Database_query_one_fn(ByVal tCmd_str As String, ByRef tDatabase As String) As String

        '****************************
        'Stops at 0 index dataset
        '****************************

        Dim bDb_oledb As udtDatabase_oledb = Nothing
        Dim uL As udtLocals = Nothing

        uL.Subr = "Database query one"
        uL.Success = udtBoolean_extended.Null

        On Error GoTo Error_

        Database_query_one_fn = ""

        Sql_write(tCmd_str)

        bDb_oledb.Error_ = ""
        bDb_oledb.Cmd_str = tCmd_str
        bDb_oledb.Database = tDatabase

        Database_instantiate(bDb_oledb)
        ' Gives up before touching the connection if instantiation left uOp.Event_ empty or
        ' uOp.Success False, if a global error is pending, or if the app is terminating.
        If uOp.Event_ = "" Or
           uOp.Success = False Or
           uError.Number <> 0 Or
           uApp.Terminating > 0 Then
            Stop
            uL.Success = udtBoolean_extended.False_
            GoTo Exit_
        End If

        uOp.Success = False

        ' Opens only a closed connection; the Close below runs on success, while an error jumps
        ' past it.
        If bDb_oledb.Conn.State <> ConnectionState.Open Then bDb_oledb.Conn.Open()

        bDb_oledb.Cmd.CommandText = tCmd_str

        ' The Object from ExecuteScalar is converted to String here; if that raises error 13, the
        ' handler resumes at the next line and the result stays "".
        Database_query_one_fn = bDb_oledb.Cmd.ExecuteScalar

        bDb_oledb.Conn.Close()

        bDb_oledb.Cmd.CommandText = ""
        bDb_oledb.Error_ = ""

        uL.Success = udtBoolean_extended.True_

' Success also falls through into this block with Err.Number 0, so the counting and handling below
' are skipped.
Error_:
        uL.Error_number = Err.Number
        uL.Error_description = Err.Description
        uL.Error_source = Err.Source

        If Err.Number <> 0 Then

            uL.Error_count += 1
            uL.Success = udtBoolean_extended.False_
            uError.Count += 1

            ' The call is made once either this call's count or the global count reaches the
            ' limit; the local count can pass 1 because error 13 resumes and a later line may fail
            ' again.
            If uL.Error_count >= udtError.Infinite_loop_limit Or
               uError.Count >= udtError.Infinite_loop_limit Then

                Infinite_loop(uL)
            End If

            ' While the app is terminating, the error is counted but neither resumed nor passed
            ' on.
            If uApp.Terminating = 0 Then

                Select Case uL.Error_number

                    Case 13
                        Resume Next

                End Select

                Database_error_handler(uL, bDb_oledb)

            End If

        End If

Exit_:
        uOp.Subr = ""

        ' Only True_ counts as success; after an error 13 the run resumes and reaches the True_
        ' assignment, so that case reports success with a "" result.
        If uL.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Function
    ''' <summary>
    ''' Uses the shared uMemory connection and command, which must already exist, and shows errors
    ''' through Error_display instead of the database handler.
    ''' </summary>
    Function Memory_query_one_fn(ByVal tCmd_str As String) As String

        Dim uL As udtLocals

        uL.Subr = "Memory query one"

        On Error GoTo Error_

        uL.Msg = ""
        uL.Success = udtBoolean_extended.Null

        Memory_query_one_fn = ""
        Sql_write(tCmd_str)
        uMemory.Error_ = ""

        If uMemory.Conn.State <> ConnectionState.Open Then uMemory.Conn.Open()

        uMemory.Cmd.CommandText = tCmd_str
        Memory_query_one_fn = uMemory.Cmd.ExecuteScalar

        uMemory.Conn.Close()

        uMemory.Cmd.CommandText = ""
        uMemory.Error_ = ""
        uL.Success = udtBoolean_extended.True_

Error_:
        uL.Error_number = Err.Number
        uL.Error_description = Err.Description
        uL.Error_source = Err.Source

        If Err.Number <> 0 Then

            uL.Error_count += 1
            uL.Success = udtBoolean_extended.False_
            uError.Count += 1

            If uL.Error_count >= udtError.Infinite_loop_limit Or
                uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uL)

            If uApp.Terminating = 0 Then
                Select Case uL.Error_number
                    Case 13
                        Resume Next
                End Select
                Stop
                Error_display(uL)
            End If

        End If

Exit_:
        uOp.Subr = ""

        If uL.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
            frmMain.Statuslabel1_failed(uL.Subr)
        End If
    End Function
    ''' <summary>
    ''' Builds the SELECT from table, column and match value, then reads the first row through a
    ''' DataSet instead of ExecuteScalar.
    ''' </summary>
    Function Memory_query_one_fn(tTable_name As String, tSelect_field As String, tWhere_field As String, tWhere_value As String) As String

        '*************************************************
        'Returns an empty string if dataset is empty
        'Returns an empty string if DBNull value is read
        '*************************************************

        Dim uL As udtLocals

        Stop
        uOp.Subr = "Memory query one"
        uOp.Success = False

        Memory_query_one_fn = ""
        uMemory.Error_ = ""

        '_________________________
        'Build sql command string
        'Dates must be in Sql server standard date format
        'otherwise errors occur
        '_________________________

        uL.Action = "Sql build select"

        ' For the field named Date, dots become hyphens and the value goes into a # literal passed
        ' to Format with a yyyy.mm.dd pattern; table and field names are joined in as given.
        If tWhere_field = "Date" Then
            tWhere_value = Replace(tWhere_value, ".", "-")
            uMemory.Cmd_str = "SELECT " & tSelect_field & " FROM " & tTable_name & " WHERE " & "[" & tWhere_field & "]=Format (#" & tWhere_value & "#, ""yyyy.mm.dd"")"
        Else
            ' A number goes in unquoted, so "42" and "0" are bare, while "abc" and "12abc" are
            ' quoted.
            If Not IsNumeric(tWhere_value) Then
                uMemory.Cmd_str = "SELECT " & tSelect_field & " FROM " & tTable_name & " WHERE " & "[" & tWhere_field & "]=" & "'" & tWhere_value & "'"
            Else
                uMemory.Cmd_str = "SELECT " & tSelect_field & " FROM " & tTable_name & " WHERE " & "[" & tWhere_field & "]=" & tWhere_value
            End If
        End If

        Sql_write(uMemory.Cmd_str)
        ' The adapter gets the connection string rather than uMemory.Conn, so Fill opens and
        ' closes its own connection.
        uMemory.Data_adapter = New OleDb.OleDbDataAdapter(uMemory.Cmd_str, uMemory.Conn_str)

        If uMemory.Dataset Is Nothing Then uMemory.Dataset = New DataSet
        ' Fill appends to an existing table of the same name, so old rows are cleared first and
        ' Rows(0) belongs to this query.
        If uMemory.Dataset.Tables.Contains(tTable_name) Then uMemory.Dataset.Tables(tTable_name).Clear()

        uL.Action = "Dataset fill"

        uMemory.Rows_affected = uMemory.Data_adapter.Fill(uMemory.Dataset, tTable_name)
        uMemory.Error_ = ""

        uL.Action = "Dataset read"

        ' With 0 rows the result stays "", with 1 row it is the column's text or "" for DBNull,
        ' and more rows break into the debugger yet still return "".
        Select Case uMemory.Rows_affected
            Case 0
            Case 1
                If Not IsDBNull(uMemory.Dataset.Tables(tTable_name).Rows(0).Item(tSelect_field)) Then
                    Memory_query_one_fn = uMemory.Dataset.Tables(tTable_name).Rows(0).Item(tSelect_field).ToString
                End If
            Case Else
                Stop
        End Select

        uOp.Success = True
        uOp.Subr = ""

        Return Memory_query_one_fn
    End Function
    ''' <summary>
    ''' Returns True only when no 'End game' row dated today is found and the newest log row dated
    ''' otherwise is over 7 days old; otherwise it returns False.
    ''' </summary>
    Function Last_use_fn() As Boolean

        Dim uL As udtLocals = Nothing
        Dim dLast_use As Date
        Dim uSearch As udtSearch
        Dim strToday As String

        uL.Subr = "Last use"
        uOp.Subr = uL.Subr

        ' Today is written year first with slashes so the # date literal reads as the right
        ' date.
        strToday = Today.ToString("yyyy\/MM\/dd")
        uL.Action = "Sql build select"

        uMemory.Table_name = uTables.Log

        ' TOP 1 with ORDER BY Id DESC picks the newest matching row; the vbCr breaks separate the
        ' clauses.
        uMemory.Cmd_str = "SELECT TOP 1 Date_ FROM " & uMemory.Table_name & " WHERE " & vbCr
        uMemory.Cmd_str = uMemory.Cmd_str & "Date_=Format(#" & strToday & "#, ""yyyy/mm/dd"") AND" & vbCr
        uMemory.Cmd_str = uMemory.Cmd_str & "Subr='End game'" & vbCr
        uMemory.Cmd_str = uMemory.Cmd_str & "ORDER BY Id DESC"

        Database_general(uMemory)

        uOp.Subr = uL.Subr

        If uMemory.Rows_affected <> 1 Then

            uMemory.Table_name = uTables.Log

            uMemory.Cmd_str = "SELECT TOP 1 Date_ FROM " & uMemory.Table_name & " WHERE" & vbCr
            uMemory.Cmd_str = uMemory.Cmd_str & "Date_<>Format(#" & strToday & "#, ""yyyy/mm/dd"")" & vbCr
            ' Only an app named Seer limits the fallback to its own rows.
            If uApp.App_name = "Seer" Then
                uMemory.Cmd_str = uMemory.Cmd_str & "AND Application='" & uApp.App_name & "'" & vbCr
            End If
            uMemory.Cmd_str = uMemory.Cmd_str & "ORDER BY Id DESC"

            Database_general(uMemory)

            uOp.Subr = uL.Subr

            uSearch.Keyword = "Date_"
            If uMemory.Rows_affected > 0 Then

                uL.Action = "Dataset read"

                If Not IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword)) Then

                    dLast_use = CDate(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(uSearch.Keyword))

                    ' Example: a last use 8 days ago plus 7 days is yesterday, earlier than today,
                    ' so True; 7 days ago gives today, which is not earlier, so False.
                    If DateAdd(DateInterval.Day, 7, dLast_use) < Today Then Last_use_fn = True
                End If
            End If
        End If

        uOp.Subr = ""

    End Function
    ''' <summary>
    ''' With tBefore True the command text, error, success flag and DataSet rows are cleared for a
    ''' new query; with False they are kept for inspection. In both cases the connection is closed
    ''' and the adapter, Rows_affected and Speech_marks_required are reset.
    ''' </summary>
    Sub Database_clear_partial(ByRef tDb As udtDatabase_oledb, ByVal tBefore As Boolean)

        Dim uL As udtLocals = Nothing

        uL.Subr = "Database clear partial"

        If Not tDb.Conn Is Nothing Then
            If tDb.Conn.State = ConnectionState.Open Then tDb.Conn.Close()
        End If

        If tBefore Then tDb.Cmd_str = Nothing
        If tBefore Then
            If Not tDb.Cmd Is Nothing Then tDb.Cmd.CommandText = Nothing
        End If

        tDb.Data_adapter = Nothing

        If Not tDb.Dataset Is Nothing Then
            If tBefore Then
                uL.Action = "Dataset clear"
                tDb.Dataset.Clear()
                uL.Action = ""
            End If
        End If

        If tBefore Then tDb.Error_ = Nothing
        tDb.Speech_marks_required = False
        tDb.Rows_affected = 0
        If tBefore Then tDb.Success = False

        uOp.Subr = ""

    End Sub
End Module
