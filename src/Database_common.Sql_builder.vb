Imports VB = Microsoft.VisualBasic

Partial Module Database_common
#Region "Procedures List"
    '   Database_close
    '   Database_compact_fn
    '   Database_connect
    '   Database_copy_data
    '   Database_get_table_definition_fn
    '   Database_instantiate_table
    '   Database_instantiate
    '   Database_open_v02
    '   Database_query
    '   Database_scalar_boolean
    '   Database_scalar_date
    '   Database_scalar_double
    '   Database_scalar_string
    '   Database_table_delete
    '   Database_table_expand
    '   Database_table_exists_fn
    '   Database_update
    '   Database_upsert
    '   Sql_builder_alter_one
    '   Sql_builder_alter_many
    '   Sql_builder_delete_one
    '   Sql_builder_delete_many
    '   Sql_builder_insert
    '   Sql_builder_select_one
    '   Sql_builder_select_many
    '   Sql_builder_update
    '   Sql_builder_upsert_one
    '   Sql_builder_upsert_many
    '   Sql_builder_format_date_fn - no conversion needed. 11/12/2018
#End Region

#Region "Sql builder"

    Public Sub Sql_builder_alter_one(ByRef tDb As udtDatabase_oledb, tField As String, ByRef tData_type As String)
        'This module is used to build a field in a table
        '******************************************************************************************
        '* Help Notes
        'Optional
        ''tField is not specified then udtMemory_Fields record strcuture is filled with all fields
        'When using this module tFields_struct_udt.Name_ will be used and filled with table field names
        ''and tFields_struct_udt.Data_type will be filled with date Field type such as "TEXT(80)"

        'ALTER TABLE <Table> ADD Notes TEXT (80)
        'ALTER TABLE <Table> DROP Notes"
        'ALTER TABLE Mytable ADD number INTEGER"
        'ALTER TABLE Mytable ADD number INTEGER NOT NULL DEFAULT 1"
        '*******************************************************************************************
        Dim Local_ As udtLocals = Nothing
        Local_.Subr = "Sql build alter"
        Local_.Status = "Initiation"

        If tDb.Conn_str = vbNullString Then Database_instantiate(tDb)

        Local_.Action = "Main start"
        Local_.Status = vbNullString
        tDb.Cmd_str = "ALTER TABLE " & tDb.Table_name & vbCrLf
        tDb.Cmd_str = tDb.Cmd_str & "ADD " & tField & " " & tData_type

        '* Due to udtMemory_Field being filled within calls more than 7 deep then ByRef is used and transferred directly back to here.
        Call Database_general(tDb)

        If uOp.Event_ = vbNullString Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            Local_.Success = udtBoolean_extended.False_
        Else
            uOp.Success = False
        End If

        If Local_.Error_count <> 0 Or
           Local_.Status = "Cancelled" Or
           Local_.Status = "Failed" Or
           Local_.Success = udtBoolean_extended.False_ Or
           uOp.Event_ = vbNullString Then
            Stop
            Local_.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Local_.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Local_)
        End If

        If Local_.Error_count > 0 Or
           Local_.Status = "Cancelled" Or
           Local_.Status = "Failed" Or
           Local_.Success = udtBoolean_extended.False_ Or
           uOp.Event_ = vbNullString Or
           uError.Number <> 0 Or
           uApp.Terminating > 0 Then
            Local_.Success = udtBoolean_extended.False_
        Else
            Local_.Success = udtBoolean_extended.True_
        End If


        '... End of sub
        uOp.Subr = vbNullString
        If Local_.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
    End Sub

    Public Sub Sql_builder_alter_many(ByRef tDb As udtDatabase_oledb,
                                      tTable_definition As udtMemory_Fields)
        'This module is used to build a field in a table
        '******************************************************************************************
        'Help Notes
        'Optional
        ''tField is not specified then udtMemory_Fields record strcuture is filled with all fields
        'When using this module tFields_struct_udt.Name_ will be used and filled with table field names
        ''and tFields_struct_udt.Data_type will be filled with date Field type such as "TEXT(80)"

        'ALTER TABLE <Table> ADD Notes TEXT (80)
        'ALTER TABLE <Table> DROP Notes"
        'ALTER TABLE Mytable ADD number INTEGER"
        'ALTER TABLE Mytable ADD number INTEGER NOT NULL DEFAULT 1"
        '*******************************************************************************************
        Stop
    End Sub

    Public Sub Sql_builder_delete_one(tDb As udtDatabase_oledb,
                                  tField As String,
                                  ByRef tOperator As String,
                                  ByRef tCondition As String)
        'This module is used to build a field in a table
        '******************************************************************************************
        'Help Notes
        'Optional
        ''tField is not specified then udtMemory_Fields record strcuture is filled with all fields
        'When using this module tFields_struct_udt.Name_ will be used and filled with table field names
        ''and tFields_struct_udt.Data_type will be filled with date Field type such as "TEXT(80)"
        '*******************************************************************************************
        Dim Local_ As udtLocals = Nothing

        Stop
        '* Initiate module setup
        uOp.Subr = "Sql builder delete"
        Local_.Action = "Sql build delete"

        '* Check feeds/ transfer and check transfer items and defaults
        If tDb.Table_name = vbNullString Then Stop
        If tField = vbNullString Then Stop
        If tOperator = vbNullString Then Stop
        If tCondition = vbNullString Then Stop

        '************************************
        '* Main Sub functional text    
        tDb.Cmd_str = "DELETE FROM " & tDb.Table_name & vbCrLf

        If IsNumeric(tCondition) Or tCondition.GetType Is GetType(Boolean) Then
            tDb.Cmd_str = tDb.Cmd_str & " WHERE " & tField & tOperator & tCondition
        Else
            tDb.Cmd_str = tDb.Cmd_str & " WHERE " & tField & tOperator & "'" & Replace(tCondition, "'", "''") & "'" & vbCrLf
        End If

        '* Due to uMemory_Field being filled within calls more than 7 deep then ByRef is used and transferred directly back to here.
        Call Database_general(tDb)

        '************************************
        uOp.Subr = "Sql builder delete"
        '* Closing the module
        uOp.Subr = vbNullString
    End Sub

    Public Sub Sql_builder_delete_many(tDb As udtDatabase_oledb,
                                       tTable_definition As udtMemory_Fields)
        'This module is used to build a field in a table
        '******************************************************************************************
        'Help Notes
        'Optional
        ''tField is not specified then udtMemory_Fields record strcuture is filled with all fields
        'When using this module tFields_struct_udt.Name_ will be used and filled with table field names
        ''and tFields_struct_udt.Data_type will be filled with date Field type such as "TEXT(80)"
        '*******************************************************************************************
        Stop
    End Sub

    Public Sub Sql_builder_insert(ByRef tDb As udtDatabase_oledb,
                                  tTable_definition As udtMemory_Fields)
        '************************************
        '* Purpose: Builds SQL command string for insert
        '* Accepts: tTable_definition
        '******************************************************************************************
        'Help Notes
        'ALTER TABLE <Table> ADD Notes TEXT (80)
        'ALTER TABLE <Table> DROP Notes"
        'ALTER TABLE Mytable ADD number INTEGER"
        'ALTER TABLE Mytable ADD number INTEGER NOT NULL DEFAULT 1"
        '*******************************************************************************************
        Dim i As Integer
        Dim Local_ As udtLocals = Nothing

        '************************************
        '* Initiate module setup
        uOp.Subr = "Sql build insert"
        Local_.Action = uOp.Subr

        '************************************
        '* Check feeds/ transfer and check transfer items and defaults
        If tDb.Table_name = vbNullString Then
            Stop
        Else

            '************************************
            '* Main Sub functional text    
            tDb.Cmd_str = "INSERT INTO " & tDb.Table_name & " ("

            For i = 2 To tTable_definition.Length
                If tTable_definition.Value(i) <> Nothing Then
                    If Not tDb.Cmd_str.EndsWith(" (") Then tDb.Cmd_str = tDb.Cmd_str & ", "

                    tDb.Cmd_str = tDb.Cmd_str & tTable_definition.Name_(i)
                End If
            Next i

            tDb.Cmd_str = tDb.Cmd_str & ")" & vbCrLf
            tDb.Cmd_str = tDb.Cmd_str & "VALUES (" & vbCrLf

            '* Single entries or one array at a time.
            '*************************************************************************************************
            For i = 2 To tTable_definition.Length
                If tTable_definition.Value(i) <> Nothing Then
                    If Not tDb.Cmd_str.EndsWith("VALUES (" & vbCrLf) Then tDb.Cmd_str = tDb.Cmd_str & ", " & vbCrLf

                    If IsNumeric(tTable_definition.Value(i)) Or tTable_definition.Value(i).GetType Is GetType(Boolean) Then
                        tDb.Cmd_str = tDb.Cmd_str & tTable_definition.Value(i)
                    Else
                        tDb.Cmd_str = tDb.Cmd_str & "'" & Replace(tTable_definition.Value(i) & "", "'", "''") & "'"
                    End If
                End If
                '* Add to end of statement
            Next i

            tDb.Cmd_str = tDb.Cmd_str & ")" & vbCrLf

            '* Due to udtMemory_Field being filled within calls more than 7 deep then ByRef is used and transferred directly back to here.
            Call Database_general(tDb)
        End If

        '************************************
        '* Closing the module
        uOp.Subr = vbNullString
    End Sub

    Public Sub Sql_builder_select_one(ByRef tDb As udtDatabase_oledb,
                                      tCondition_field As String,
                                      ByRef tCondition_operator As String,
                                      ByRef tCondition_value As String)
        '***************************************************************
        '* Purpose: Sets SQL command string for select
        '* Accepts: tOperator  =, <, >, <=, >=, LIKE
        '*       : tField_name 
        '*       : tValue
        '************************************************************** 
        Dim Local_ As udtLocals = Nothing

        Stop
        '* Initiate module setup
        uOp.Subr = "Sql builder select"
        Local_.Action = "Sql build select"

        '* Check feeds/ transfer and check transfer items and defaults
        If tDb.Table_name = vbNullString Then
            Stop
        ElseIf tCondition_field = vbNullString Then
            Stop
        ElseIf tCondition_operator = vbNullString Then
            Stop
        ElseIf tCondition_value = vbNullString Then
            Stop
        Else

            '************************************ 
            '* Main Sub functional text
            '************************************ 
            tDb.Cmd_str = "SELECT " & tCondition_field & " FROM " & tDb.Table_name & vbCrLf

            If IsNumeric(tCondition_value) Or tCondition_value.GetType Is GetType(Boolean) Then
                tDb.Cmd_str = tDb.Cmd_str & " WHERE " & tCondition_field & tCondition_operator & tCondition_value
            Else
                tDb.Cmd_str = tDb.Cmd_str & " WHERE " & tCondition_field & tCondition_operator & "'" & Replace(tCondition_value, "'", "''") & "'" & vbCrLf
            End If

            '* Due to udtMemory_Field being filled within calls more than 7 deep then ByRef is used and transferred directly back to here.
            Call Database_general(tDb)

            uOp.Subr = "Sql builder select"
        End If

        '************************************ 
        '* Closing the module    
        uOp.Subr = vbNullString
    End Sub

    Public Sub Sql_builder_select_many(ByRef tDb As udtDatabase_oledb,
                                       ByRef tTable_definition As udtMemory_Fields)
        Dim Column_written As Boolean = False
        Dim i, ii As Short
        Dim Local_ As udtLocals = Nothing
        Local_.Subr = "Sql builder select"
        Local_.Action = "Sql build select"

        '* Check feeds/ transfer and check transfer items and defaults
        If tDb.Table_name = vbNullString Then
            Stop
        Else

            '************************************
            '* Main Sub functional text
            '************************************
            Local_.Action = "Sql build select"
            tDb.Cmd_str = "SELECT * FROM " & tDb.Table_name

            '* Single entries or one array at a time.
            For i = 2 To tTable_definition.Length
                If tTable_definition.Condition_value(i) <> Nothing Then
                    Stop
                    tDb.Cmd_str = tDb.Cmd_str & vbCrLf
                    tDb.Cmd_str = tDb.Cmd_str & "WHERE" & vbCrLf
                    For ii = 2 To tTable_definition.Length
                        If tTable_definition.Condition_operator(ii) = vbNullString Or
                           tTable_definition.Condition_value(ii) = vbNullString Then
                        Else
                            If Column_written = True Then tDb.Cmd_str = tDb.Cmd_str & "AND "
                            If IsNumeric(tTable_definition.Condition_value(ii)) Or tTable_definition.Condition_value(ii).GetType Is GetType(Boolean) Then
                                tDb.Cmd_str = tDb.Cmd_str & tTable_definition.Name_(ii) & tTable_definition.Condition_operator(ii) & tTable_definition.Condition_value(ii) & vbCrLf
                            Else
                                tDb.Cmd_str = tDb.Cmd_str & tTable_definition.Name_(ii) & tTable_definition.Condition_operator(ii) & "'" & Replace(tTable_definition.Condition_value(ii) & "", "'", "''") & "'" & vbCrLf
                            End If
                            Column_written = True
                        End If
                    Next ii
                    Exit For
                End If
            Next i

            If Column_written = False Then
                '* Failed
                Local_.Status = "Failed"
            Else
                '* Add to end of statement
                Call Database_general(tDb)

                If uOp.Event_ = vbNullString Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    Local_.Status = "Failed"
                    uOp.Success = False
                End If

                If Local_.Status <> "Failed" Then Local_.Success = udtBoolean_extended.True_
            End If
        End If
        '************************************

        '* Closing the module
        uOp.Subr = vbNullString
        If Local_.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
    End Sub

    Public Sub Sql_builder_update(ByRef tDb As udtDatabase_oledb,
                                  tTable_definition As udtMemory_Fields,
                                  Optional tCondition_field As String = vbNullString,
                                  Optional tCondition_operator As String = vbNullString,
                                  Optional tCondition_value As Object = vbNullString)
        '************************************
        '* Purpose: Build SQL command string for update
        '*       : Update all fields after conditions
        '* Accepts: tTable_definition
        '************************************

        Dim Column_written As Boolean = False
        Dim i, ii, iii As Integer
        Dim Where_written As Boolean = False
        Dim Local_ As udtLocals = Nothing

        '************************************
        '* Initiate module setup
        Local_.Subr = "Sql builder update"
        Local_.Status = "Initiation"

        '* Check feeds/ transfer and check transfer items and defaults
        If tDb.Table_name = vbNullString Or tTable_definition.Length = 0 Then
            Stop
            Local_.Error_count += 1 '+1 Error
            Local_.Status = "Failed"
            Local_.Success = udtBoolean_extended.False_
        Else

            '************************************
            '* Main Sub functional text
            '************************************
            Local_.Action = "Sql build update"
            tDb.Cmd_str = "UPDATE " & tDb.Table_name & vbCrLf
            '* Start update element
            tDb.Cmd_str = tDb.Cmd_str & "SET "

            '* Single entries or one array at a time.
            For i = 2 To tTable_definition.Length
                If tTable_definition.Value(i) <> Nothing Then
                    If Column_written = True Then tDb.Cmd_str = tDb.Cmd_str & ", " & vbCrLf

                    tDb.Cmd_str = tDb.Cmd_str & tTable_definition.Name_(i) & "="

                    '* Convert.
                    If IsNumeric(tTable_definition.Value(i)) Or tTable_definition.Value(i).GetType Is GetType(Boolean) Then
                        tDb.Cmd_str = tDb.Cmd_str & tTable_definition.Value(i)
                        Column_written = True
                    Else
                        tDb.Cmd_str = tDb.Cmd_str & "'" & Replace(tTable_definition.Value(i) & "", "'", "''") & "'"
                        Column_written = True
                    End If
                End If '* All items
            Next i

            If Column_written = True Then
                '* Condition
                If tCondition_field = vbNullString Or tCondition_operator = vbNullString Or tCondition_value = vbNullString Then

                Else
                    '* Final where condition
                    tDb.Cmd_str = tDb.Cmd_str & vbCrLf
                    tDb.Cmd_str = tDb.Cmd_str & "WHERE " & tCondition_field & tCondition_operator
                    Where_written = True

                    '* Finally add parameters
                    If IsNumeric(tCondition_value) Then
                        tDb.Cmd_str = tDb.Cmd_str & tCondition_value
                    Else
                        tDb.Cmd_str = tDb.Cmd_str & "'" & Replace(tCondition_value & "", "'", "''") & "'"
                    End If
                End If

                '* Multiple queries. Manually add sequential 'add where' "AND Parent=Name"
                For ii = 2 To tTable_definition.Length
                    '* Check for value
                    If tTable_definition.Condition_operator(ii) <> vbNullString Then
                        '* Start update element
                        tDb.Cmd_str = tDb.Cmd_str & vbCrLf
                        If Where_written = False Then tDb.Cmd_str = tDb.Cmd_str & "WHERE "

                        '* Multiple queries. Manually add sequential 'add where' "AND Parent=Name"
                        For iii = 2 To tTable_definition.Length
                            '* Check if an operator exists
                            If tTable_definition.Condition_operator(iii) <> vbNullString Then
                                If Where_written = True Then tDb.Cmd_str = tDb.Cmd_str & "AND " Else Where_written = True

                                '* Single 'add where' 'WHERE Name=Value'
                                If tTable_definition.Condition_value(iii) = vbNullString Then
                                    tDb.Cmd_str = tDb.Cmd_str & tTable_definition.Name_(iii) & tTable_definition.Condition_operator(iii) & "'" & Replace(tTable_definition.Value(iii) & "", "'", "''") & "'" & vbCrLf
                                Else
                                    '* More than 1 'add where' conditions added together
                                    tDb.Cmd_str = tDb.Cmd_str & tTable_definition.Name_(iii) & tTable_definition.Condition_operator(iii) & "'" & Replace(tTable_definition.Condition_value(iii) & "", "'", "''") & "'" & vbCrLf
                                End If
                            End If
                        Next iii
                        Exit For
                    End If  '* Condtion exists
                Next ii

                '* Due to udtMemory_Field being filled within calls more than 7 deep then ByRef is used and transferred directly back to here.
                Call Database_general(tDb)

                uOp.Subr = Local_.Subr
                '* Success
                If uOp.Event_ = vbNullString Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    Local_.Error_count += 1 '+1 Error
                    Local_.Status = "Failed"
                    Local_.Success = udtBoolean_extended.False_
                Else
                    Local_.Success = udtBoolean_extended.True_
                End If
            Else  '* No data to update
                Stop
                Local_.Error_count += 1 '+1 Error
                Local_.Status = "Failed"
            End If
        End If

        If Local_.Continue_ = False And (Local_.Error_count <> 0 Or
                                         Local_.Status = "Cancelled" Or
                                         Local_.Status = "Failed" Or
                                         Local_.Success = udtBoolean_extended.False_) Or
           uOp.Event_ = vbNullString Then
            Stop
            Local_.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Local_.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Local_)
        End If

        If Local_.Error_count > 0 Or
           Local_.Status = "Cancelled" Or
           Local_.Status = "Failed" Or
           Local_.Success = udtBoolean_extended.False_ Or
           uOp.Event_ = vbNullString Or
           uError.Number <> 0 Or
           uApp.Terminating > 0 Then
            Local_.Success = udtBoolean_extended.False_
        Else
            Local_.Success = udtBoolean_extended.True_
        End If

        '************************************
        '* Closing the module
        uOp.Subr = vbNullString
        If Local_.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
    End Sub

    Public Sub Sql_builder_upsert_one(ByRef tDb As udtDatabase_oledb,
                              tTable_definition As udtMemory_Fields)
        '***************************************************************
        '* Purpose: Update SQL
        '************************************************************** 
        Dim Local_ As udtLocals = Nothing

        '* Initiate module setup
        Local_.Subr = "Sql builder upsert"
        Local_.Action = "Sql build upsert"

        '* Check feeds/ transfer and check transfer items and defaults

        Call Sql_builder_update(tDb, tTable_definition)

        uOp.Subr = Local_.Subr
        If uOp.Event_ = vbNullString Or uOp.Success = False Or uApp.Terminating > 0 Then
            Stop
            Local_.Error_count += 1 '+1 Error
            Local_.Status = "Failed"
            Local_.Success = udtBoolean_extended.False_
            If Local_.Continue_ = False Then GoTo UpdateDone
        End If
        '* Every sql command will have a result
        uOp.Success = False
        uOp.Result = uOp.Result & " Updated."

        '************************************
        If tDb.Rows_affected = 0 Then
            Call Sql_builder_insert(tDb, tTable_definition)

            uOp.Subr = Local_.Subr
            If uOp.Event_ = vbNullString Or uOp.Success = False Or uApp.Terminating > 0 Then
                Stop
                Local_.Error_count += 1 '+1 Error
                Local_.Status = "Failed"
                Local_.Success = udtBoolean_extended.False_
                If Local_.Continue_ = False Then GoTo UpdateDone
            End If
            '* Every sql command will have a result
            uOp.Success = False
            uOp.Result = uOp.Result & " Inserted."
        End If

UpdateDone:

        If Local_.Continue_ = False And (Local_.Error_count <> 0 Or
                                         Local_.Status = "Cancelled" Or
                                         Local_.Status = "Failed" Or
                                         Local_.Success = udtBoolean_extended.False_) Or
           uOp.Event_ = vbNullString Then
            Stop
            Local_.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Local_.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Local_)
        End If

        If Local_.Error_count > 0 Or
           Local_.Status = "Cancelled" Or
           Local_.Status = "Failed" Or
           Local_.Success = udtBoolean_extended.False_ Or
           uOp.Event_ = vbNullString Or
           uError.Number <> 0 Or
           uApp.Terminating > 0 Then
            Local_.Success = udtBoolean_extended.False_
        Else
            Local_.Success = udtBoolean_extended.True_
        End If

        '* Closing the module
        uOp.Subr = vbNullString
        If Local_.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
    End Sub

    Public Sub Sql_builder_upsert_many(ByRef tDb As udtDatabase_oledb,
                                tTable_definition As udtMemory_Fields)
        '***************************************************************
        '* Purpose: Update SQL
        '************************************************************** 
        Dim Local_ As udtLocals = Nothing

        '* Initiate module setup
        Local_.Subr = "Sql builder upsert"
        Local_.Action = "Sql build upsert"

        Call Sql_builder_select_many(tDb, tTable_definition)

        If uOp.Success = False Then
            Stop
            Local_.Error_count += 1 '+1 Error
            Local_.Status = "Failed"
            Local_.Success = udtBoolean_extended.False_
        Else
            uOp.Success = False
            '************************************
            '* If ID=0 or rows=0 then 
            '* Insert, Else Update
            If tDb.Rows_affected = 0 Then
                Call Sql_builder_insert(tDb, tTable_definition)
            Else
                Call Sql_builder_update(tDb, tTable_definition)
            End If

            If uOp.Success = False Then
                Stop
                Local_.Error_count += 1 '+1 Error
                Local_.Status = "Failed"
                uOp.Success = False
            Else
                Local_.Success = udtBoolean_extended.True_
            End If
        End If

        '************************************
        '* Closing the module
        uOp.Subr = vbNullString
        If Local_.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False
    End Sub

#End Region


#Region "Sql builder functions"

    Public Function Sql_builder_format_date_fn(tDate As Date) As String
        Dim Answer As String = vbNullString
        Dim tDate_str As String = ""
        Dim Local_ As udtLocals = Nothing

        '************************************
        '* Initiate module setup
        Local_.Subr = "Sql builder format date"

        Answer = vbNullString

        If uApp.Debug Then Local_.Msg = System.Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern
        If uApp.Debug Then Local_.Msg = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

        tDate_str = tDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)

        Answer = "Format(#" & tDate_str & "#, ""mm/dd/yyyy"")"

        '************************************
        '* Closing the module
        uOp.Subr = vbNullString

        Return Answer
    End Function

#End Region

End Module
