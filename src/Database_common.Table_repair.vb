' Checks that a database table matches its in-memory field definition, and repairs it by adding
' columns or creating the table. The entry routine first probes the table with a one-row SELECT.
' It then runs a trial INSERT of test values into every defined column, inside a transaction that
' is always rolled back, so an unknown column surfaces as a provider error and no test row is left
' behind. The helper routines have no error handler of their own, so their exceptions land in the
' entry routine's On Error handler, which passes them to the global database error handler and
' resumes at a dispatch point that adds fields, creates the database or creates the table
' according to Locals.Action. State travels through the ByRef tDb record and the global uOp, uApp
' and uError structures, and uOp.Success carries each routine's result back to its caller.
Imports System.Data.SQLite
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports Devart


Partial Module Database_common


#Region "Diagnostic"

#Region "Diagnostic level"

    ''' <summary>
    ''' Diagnoses one table against tTable_def: probe, trial insert, then repair through the error
    ''' handler and Action_start, and the result is reported in uOp.Success when the routine ends.
    ''' </summary>
    Public Sub Database_diagnostic_level_05_part_01(ByRef tDb As udtDatabase_oledb, ByRef tTable_def As udtMemory_Fields)
        Dim Msg As String = ""
        Dim Locals As udtLocals = Nothing
        Dim Search As udtSearch = Nothing

        On Error GoTo Error_handler
        Locals.Subr = "Database diagnostic level 05, part 01"
        Locals.Action = "Initiation"
        Locals.Status = "Initiation"

        'Initiation
        Call Procedure_initiate(Locals)
        Locals.Continue_ = True
        Locals.Error_count = 0
        Locals.Success = udtBoolean_extended.False_
        Locals.Status = ""

        'Main start
        Locals.Action = "Main start"

        tDb.Upgrade_in_progress = True
        uApp.Progressbar_steps_total += 1

        tDb.Table_name = tTable_def.Table

        Locals.Action = "Check if the table exists"
        ' Part 02 has no handler, so if the table is missing its Fill throws and control jumps to
        ' Error_handler here; the lines below run only once the table was read.
        Call Database_diagnostic_level_05_part_02(tDb)
        If tDb.Success = True Or uOp.Success = True Then
            ' Clears the flags part 02 set, so later checks start from false.
            tDb.Success = False
            uOp.Success = False

            Locals.Action = "If the table exists, check each field"
            ' A column missing from the table makes the trial insert throw, which sends control to
            ' Error_handler with the provider message.
            Call Database_diagnostic_level_05_part_04(tDb, tTable_def, tTable_def.Test_field)

            ' Cleanup applies only while fewer than two single fields have been added and not
            ' every table is being upgraded; stripping the provider wording leaves just the field
            ' name, e.g. "...unknown field name: 'Notes'.  Make sure..." becomes "Notes".
            If tDb.Upgrade_counter < 2 And
            Msg <> "" And
            tDb.Upgrade_table <> "All" Then
                'Try again to add the fields that failed because of other added fields during the same operation
                Msg = Replace(Msg, "The INSERT INTO statement contains the following unknown field name: '", "")
                Msg = Replace(Msg, "'.  Make sure you have typed the name correctly, and try the operation again.", "")
            Else
                Msg = ""
            End If

        End If

' Reached both by falling through and by Resume from the handler; none of the action texts set on
' the main path equals these three values, so a branch runs only when Locals.Action holds one of
' them at this point.
Action_start:
        If Locals.Action = "Upgrade" Then
            'The action was called from the past section

            'Add desired fields to table
            frmMain.txtDiagnostic_result_append("Adding fields to " & tDb.Table_name & "... ")

            ' With no parsed message, the error text stored on tDb is used as the field to add.
            If Msg = "" And tDb.Error_ <> "" Then
                Msg = tDb.Error_
            End If

            ' An empty Msg means add every defined field; otherwise only the field named in Msg is
            ' added.
            If Msg = "" Then
                Call Database_upgrade_insert(tDb, tTable_def)

                If Len(Search.Keyword) >= 2 Then Search.Keyword = Left$(Search.Keyword, Len(Search.Keyword) - 2)

                'Show the updated table
                Locals.Action = "Fields added to " & tTable_def.Table & " table; " & Trim$(Search.Keyword)
            Else
                'There are some fields to be added that was skipped during "check if it exists" because they were not supposed to be used in that function (diagnostic)
                Msg = Replace(Msg, "The INSERT INTO statement contains the following unknown field name: '", "")
                Msg = Replace(Msg, "'.  Make sure you have typed the name correctly, and try the operation again.", "")
                ' Msg now holds only the field name, which Database_upgrade_insert looks up in the
                ' table definition to get its type.
                Call Database_upgrade_insert(tDb, tTable_def, Msg)
                If uOp.Success = True Then
                    Locals.Action = "Fields added to " & tTable_def.Table & " table; " & Msg
                    Msg = ""
                Else
                    Stop
                    Locals.Error_count += 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                    GoTo Exit_sub
                End If
            End If

            Locals.Action = "Test it again"
            'Test it again
            tDb.Table_name = tTable_def.Table
            ' Retesting means a further missing field throws again and comes back through the
            ' handler, so fields are added one at a time until the insert succeeds.
            Call Database_diagnostic_level_05_part_04(tDb, tTable_def, tTable_def.Test_field)

            frmMain.ToolStripProgressBar1_set(True)

        ElseIf Locals.Action = "Create db" Then
            ' Rebuilds the memory database; a failure is only flagged here and then reported at
            ' Exit_sub.
            Call Memory_create(False)
            If uOp.Success = False Then
                Stop
                Locals.Error_count += 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
            End If
        ElseIf Locals.Action = "Create" Then
            ' For a missing table the table is created, and the Preference table also gets its
            ' first row seeded so later lookups find a record.
            Call Database_table_create(tDb, tTable_def)
            If tDb.Success = True Then
                If tTable_def.Table = "Preference" Then
                    Call Preference_insert_first(tDb)
                End If
                Locals.Success = udtBoolean_extended.True_
                Locals.Action = "Table " & tTable_def.Table & " added to " & tDb.Database
                Call Log_write(Locals, 0, False)
            Else
                Stop
                Locals.Error_count += 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
            End If
        End If

' And binds tighter than Or, so this runs either when Continue_ is false together with a failure
' sign, or whenever uOp.Event_ is empty.
Exit_sub:
        'Catch all exit
        If Locals.Continue_ = False And (Locals.Error_count <> 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_) Or uOp.Event_ = "" Then
            Stop
            Locals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Locals)
        End If

        'Error handler
Error_handler:
        'Copy the error values, to avoid loses
        Locals.Error_number = Err.Number
        Locals.Error_description = Err.Description
        Locals.Error_source = Err.Source

        ' Exit_sub falls through into this block; on a normal path Err.Number is 0 and the block
        ' is skipped.
        If Err.Number <> 0 Then
            Locals.Error_count += 1
            Locals.Success = udtBoolean_extended.False_
            uError.Count += 1

            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Locals)

            If uApp.Terminating = 0 Then
                uOp.Called_from = Locals.Subr

                'Call global error handler fuction
                Call Database_error_handler(Locals, tDb)

                'Clear the error session
                Call Error_clear(Locals, False)

                ' With no action left to dispatch, control returns to the top of the handler
                ' instead of Action_start.
                If Locals.Action = "" Then Resume Error_handler
                ' The local count is net unchanged per retry, but uError.Count keeps rising with
                ' each handled error, so Infinite_loop stops repeated resumes once the limit is
                ' reached.
                If Locals.Error_count > 0 Then Locals.Error_count -= 1
                Locals.Success = udtBoolean_extended.Null
                Resume Action_start
            Else
                'Application is terminating
            End If
        End If

        'Acceptable error handler
        If uOp.Event_ <> "" And Locals.Error_count = 0 And uError.Number = 0 And uApp.Terminating = 0 Then
            ' Success needs an active event, no local or global error and no termination in
            ' progress.
            Locals.Success = udtBoolean_extended.True_
        End If

        Call Log_write(Locals, 0, False)

        'Upgrade records

        If tDb.Upgrade_table <> "All" Then tDb.Upgrade_table = ""
        ' Clears the table flag so the next diagnosed table starts from false.
        tDb.Success = False
        frmMain.Statuslabel1_set("Running system wide memory diagnostic tests.", Drawing.Color.Red, FontStyle.Bold)

        'Response
        uOp.Subr = ""
        ' Callers read the outcome only from uOp.Success.
        If Locals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub
    ''' <summary>
    ''' Proves the table exists by filling a dataset from it; an exception from Fill goes to the
    ''' caller's handler, so success is set only when the read worked.
    ''' </summary>
    Private Sub Database_diagnostic_level_05_part_02(ByRef tDb As udtDatabase_oledb)
        Dim Locals As udtLocals = Nothing

        Locals.Subr = "Database diagnostic level 05, part 02"

Initiation:
        'Initiation
        Locals.Action = "Check if the table exists"

Main_start:

        tDb.Rows_affected = 0

        Locals.Action = "Check table " & tDb.Table_name
        ' TOP 1 keeps the probe to a single row; existence is shown by the query running, not by
        ' the row count.
        tDb.Cmd_str = "SELECT TOP 1 * FROM " & tDb.Table_name
        'Create a special search for preferences, because there are more than one record
        If tDb.Table_name = "Preference" Then
            ' Preference holds several records, so the probe is filtered to the one for this
            ' application's preference name.
            tDb.Cmd_str &= " WHERE " & uDef_Preference.Test_field & "=?"
        End If

        Dim Adapter As New OleDb.OleDbDataAdapter(tDb.Cmd_str, tDb.Conn_str)
        If tDb.Table_name = "Preference" Then
            ' OleDb binds "?" placeholders by position, so the parameter name is not used; a
            ' Nothing name is sent as an empty string.
            Adapter.SelectCommand.Parameters.AddWithValue("@Name_for_preferences", If(uApp.Name_for_preferences, ""))
        End If
        tDb.Data_adapter = Adapter
        tDb.Dataset = New DataSet

        Locals.Action = "Dataset fill"
        tDb.Data_adapter.Fill(tDb.Dataset, tDb.Table_name)

        'Check if there are values in the db
        Locals.Action = "Dataset read"
        ' Rows_affected ends as 0 or 1, telling whether a matching row exists.
        tDb.Rows_affected = tDb.Dataset.Tables.Item(tDb.Table_name).Rows.Count

        'Shared
        tDb.Cmd_str = ""

Exit_sub:

        'Terminate connections
        tDb.Success = True
        ' Only reached when Fill did not throw, so the table is known to exist.
        frmMain.txtDiagnostic_result_append(" Table " & tDb.Table_name & " exists. ")

        Locals.Action = "Dataset clear"
        ' Releases the dataset and adapter so tDb holds no open objects for the next step.
        tDb.Dataset.Clear()
        tDb.Dataset.Dispose()
        tDb.Dataset = Nothing
        tDb.Data_adapter.Dispose()
        tDb.Data_adapter = Nothing

        'Response:
        uOp.Success = True

        Exit Sub

    End Sub
    ''' <summary>
    ''' Reads one column from the row whose App_name equals the application's internal name and
    ''' leaves 0 or 1 in Rows_affected to tell whether that row exists; it does not set a success
    ''' flag.
    ''' </summary>
    Private Sub Database_diagnostic_level_05_part_03(ByRef tDb As udtDatabase_oledb, ByVal tField As String)

        Dim Locals As udtLocals = Nothing
        Locals.Subr = "Database diagnostic level 05, part 03"

Initiation:
        'Initiation
        Locals.Action = "Check if a record exists"

Main_start:
        tDb.Rows_affected = 0

        Locals.Action = "Check " & tDb.Table_name
        tDb.Cmd_str = "SELECT TOP 1 " & tField & " FROM " & tDb.Table_name & " WHERE App_name=?"

        Dim Adapter As New OleDb.OleDbDataAdapter(tDb.Cmd_str, tDb.Conn_str)
        ' Nothing is sent as an empty string, which matches no real App_name.
        Adapter.SelectCommand.Parameters.AddWithValue("@App_name", If(uApp.Internal_name, ""))
        tDb.Data_adapter = Adapter
        tDb.Dataset = New DataSet

        Locals.Action = "Dataset fill"
        tDb.Data_adapter.Fill(tDb.Dataset, tDb.Table_name)

        'Check if there are values in the db
        Locals.Action = "Dataset read"
        tDb.Rows_affected = tDb.Dataset.Tables.Item(tDb.Table_name).Rows.Count

        Locals.Action = "Dataset clear"
        tDb.Dataset.Clear()
        tDb.Dataset.Dispose()
        tDb.Dataset = Nothing
        tDb.Data_adapter.Dispose()
        tDb.Data_adapter = Nothing

        'Shared
        tDb.Cmd_str = ""

Exit_sub:

        'Response:
        uOp.Subr = ""
        Exit Sub

    End Sub
    ''' <summary>
    ''' Builds an INSERT naming every non-autoincrement field with a sample value, runs it and a
    ''' matching DELETE in a rolled-back transaction, and sets tDb.Success only if the insert ran,
    ''' so any unknown column raises an error.
    ''' </summary>
    Private Sub Database_diagnostic_level_05_part_04(ByRef tDb As udtDatabase_oledb, ByRef tTable_var As udtMemory_Fields, ByVal tTest_field As String)

        Dim Substr1 As String
        Dim SqlStr As String
        Dim i As Integer
        Dim Field As String = ""
        Dim Locals As udtLocals = Nothing

        Locals.Subr = "Database diagnostic level 05, part 04"
        Locals.Status = ""

Initiation:
        'Initiation
        Locals.Action = "Test write, to check that all fields are there"

        frmMain.txtDiagnostic_result_append("Check all fields... ")

Main_start:
        Locals.Action = "Sql build insert"
        ' Example: fields Id (Autoincrement), Name (Text), Count (Integer) give a column list of
        ' [Name], [Count] followed by VALUES ('Test', 1).
        SqlStr = "INSERT INTO [" & tDb.Table_name & "] (" & vbCr
        For i = 1 To tTable_var.Length
            If uApp.Debug = True Then Locals.Msg = tTable_var.Name_(i)
            ' Autoincrement columns are left out because the database fills them.
            If tTable_var.Type_(i) = "Autoincrement" Then
            Else
                SqlStr &= tDb.Indent & "[" & tTable_var.Name_(i) & "]"
            End If
            If i <> tTable_var.Length And tTable_var.Type_(i) <> "Autoincrement" Then SqlStr &= ", " & vbCr
            ' The test field must be Text, since the DELETE matches it against the literal 'Test';
            ' any other type sets the termination flag and exits.
            If tTable_var.Name_(i) = tTest_field Then
                'Save the type to set the correct values during the insert test
                Field = tTable_var.Type_(i)
                If Field <> "Text" Then
                    Stop
                    'Not implemented yet, because not used yet
                    Locals.Continue_ = False
                    Locals.Error_count += 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                    uApp.Terminating += 1
                    GoTo Exit_sub
                End If
            End If
        Next
        SqlStr &= vbCr & ") VALUES (" & vbCr
        ' Walks the same field order as the column list, so each value lines up with its column.
        For i = 1 To tTable_var.Length
            If uApp.Debug = True Then Locals.Msg = tTable_var.Type_(i)
            Select Case tTable_var.Type_(i)
                Case "Autoincrement"
                Case "Bit"
                    SqlStr &= tDb.Indent & "True"
                Case "Decimal", "Integer", "Single", "Short"
                    SqlStr &= tDb.Indent & "1"
                Case "Text", "VARCHAR(MAX)"
                    SqlStr &= tDb.Indent & "'Test'"
                Case "Date"
                    ' The date is turned into text by string concatenation, so its format follows
                    ' the current culture.
                    SqlStr &= tDb.Indent & "'" & #1/1/1904# & "'"
                Case "Time"
                    ' TimeString gives the current time as text.
                    SqlStr &= tDb.Indent & "'" & TimeString & "'"
                Case Else
                    Locals.Msg = tTable_var.Type_(i)
                    Stop
            End Select
            ' The last field closes the list; any other non-autoincrement field is followed by a
            ' comma.
            If i = tTable_var.Length Then SqlStr &= ")" Else If tTable_var.Type_(i) <> "Autoincrement" Then SqlStr &= ", " & vbCr
        Next

        Locals.Action = "Sql build delete"
        ' Matches every row whose test field is 'Test'. Both statements run in a transaction that
        ' is rolled back, so no stored row is changed.
        Substr1 = "DELETE FROM " & tDb.Table_name & " WHERE " & tTest_field & "="
        If uApp.Debug = True Then Locals.Msg = tTest_field.GetTypeCode
        Select Case Field
            Case "Autoincrement"
                Stop
            Case "Text", "VARCHAR(MAX)"
                Substr1 &= "'Test'"
            Case Else
                Stop
        End Select

        Call Sql_write(SqlStr & vbCr & Substr1)

        tDb.Rows_affected = -1
        tDb.Success = False
        ' Opens the connection only if needed; the command runs on tDb.Conn inside the
        ' transaction.
        If tDb.Conn.State <> ConnectionState.Open Then tDb.Conn.Open()

        Dim Test_transaction As OleDbTransaction = tDb.Conn.BeginTransaction()
        tDb.Cmd.Transaction = Test_transaction
        Try
            Locals.Action = "Check " & tDb.Table_name
            tDb.Cmd_str = SqlStr
            tDb.Cmd.CommandText = tDb.Cmd_str
            ' If a column is missing the provider throws here, the Finally rolls back, and the
            ' exception reaches part 01's handler with tDb.Success still false.
            tDb.Cmd.ExecuteNonQuery()
            tDb.Success = True
            frmMain.txtDiagnostic_result_append("All fields exist." & vbNewLine)

            tDb.Cmd_str = Substr1
            tDb.Cmd.CommandText = tDb.Cmd_str
            tDb.Cmd.ExecuteNonQuery()
            tDb.Success = True
        Finally
            ' Rolling back in every case undoes both the test insert and the delete.
            Test_transaction.Rollback()
            tDb.Cmd.Transaction = Nothing
        End Try

        ' This close is reached only when both statements succeeded.
        tDb.Conn.Close()

        tDb.Cmd_str = ""
        tDb.Cmd.CommandText = tDb.Cmd_str

Exit_sub:

        ' A non-Text test field sets uApp.Terminating, so that path always ends here with the
        ' cancelled message.
        If Locals.Error_count <> 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            Locals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Locals)
            frmMain.txtDiagnostic_result_append(Locals.Subr & " check cancelled." & vbNewLine)
        End If

        'Response:
        uOp.Subr = ""
        Exit Sub

    End Sub

#End Region

#End Region

#Region "Upgrade"

    ''' <summary>
    ''' Adds columns to tDb's table: with no tField, it issues one ALTER TABLE ADD per defined field
    ''' and stops at the first failure; with tField, it adds only that field using the type from the
    ''' definition.
    ''' </summary>
    Private Sub Database_upgrade_insert(ByRef tDb As udtDatabase_oledb, ByVal tTable_var As udtMemory_Fields, Optional ByVal tField As String = "")

        'Attemp to insert a blank text field in the table

        Dim i As Integer
        Dim TableName As String
        Dim Locals As udtLocals = Nothing
        Dim Search As udtSearch = Nothing

        Locals.Subr = "Database upgrade insert"
        Locals.Status = ""

        TableName = tDb.Table_name

        Search.Keyword = ""

        If tField = "" Then
            'Insert all the fields that should be in the table and do not appear

            'Insert the updated fields
            For i = 1 To tTable_var.Length
                'Uses database.table
                tDb.Table_name = TableName 'Reset the table name
                Locals.Action = Replace(Replace("Insert field " & tTable_var.Name_(i), "[", ""), "]", "")

                'Normally fields are not added when executing the statement
                Locals.Action = "Sql build alter"
                ' Table_name is restored before each ALTER, so every statement targets the
                ' original table.
                tDb.Cmd_str = "ALTER TABLE " & tDb.Table_name & " ADD [" & tTable_var.Name_(i) & "] " & tTable_var.Type_(i)
                ' Id gets NOT NULL PRIMARY KEY because its values cannot be null.
                If tTable_var.Name_(i) = "Id" Or tTable_var.Name_(i) = "[Id]" Then
                    'Id values cannot be null
                    tDb.Cmd_str &= " NOT NULL PRIMARY KEY"
                End If
                Call Database_general(tDb)
                If tDb.Success = True Then
                    ' Collects added names as "A, B, " for the progress report.
                    Search.Keyword &= tTable_var.Name_(i) & ", "
                    'Add field counter
                    frmMain.txtDiagnostic_result_append("Added field '" & tTable_var.Name_(i) & "'. ")
                Else
                    Stop
                    Locals.Error_count += 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                    GoTo Exit_sub
                End If
            Next
        Else
            Dim TypeStr As String = ""
            ' Array.IndexOf needs an exact, case-sensitive match and returns -1 when the name is
            ' absent, which is treated as a failure.
            If Array.IndexOf(tTable_var.Name_, tField) < 0 Then
                Locals.Error_count += 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                GoTo Exit_sub
            End If
            ' Name_ and Type_ are parallel arrays, so the index of the name picks its type.
            TypeStr = tTable_var.Type_(Array.IndexOf(tTable_var.Name_, tField))
            Call Database_upgrade_insert_one(tDb, tField, TypeStr)
            ' A missing event, a failed add, a global error or termination all count as failure.
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                Stop
                Locals.Error_count += 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                GoTo Exit_sub
            End If
            uOp.Success = False
        End If

        uOp.Success = tDb.Success

Exit_sub:

        If Locals.Error_count <> 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            Locals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Locals)
        End If

        ' The final result is rebuilt from the counters and flags, and it overrides any earlier
        ' value of uOp.Success.
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Locals.Success = udtBoolean_extended.False_
        Else
            Locals.Success = udtBoolean_extended.True_
        End If

        'Response:
        uOp.Subr = ""
        If Locals.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

        Exit Sub

    End Sub

    ''' <summary>
    ''' Adds a single column through Sql_builder_alter_one and mirrors its result in uOp.Success.
    ''' </summary>
    Private Sub Database_upgrade_insert_one(ByRef tDb As udtDatabase_oledb, ByVal tField As String, ByVal tType As String)
        Dim Locals As udtLocals = Nothing

        Locals.Subr = "Database upgrade insert one"

        'Normally fields are not added when executing the statement

        'Add field
        Locals.Action = "Insert field " & tField & " into " & tDb.Table_name
        Call Sql_builder_alter_one(tDb, tField, tType)
        If uOp.Success = True Then
            'Add field counter
            tDb.Upgrade_counter += 1
            frmMain.txtDiagnostic_result_append("Added field '" & tField & "'. ")
            uOp.Success = True
        Else
            Stop
            Locals.Error_count += 1
            Locals.Status = "Failed"
            Locals.Success = udtBoolean_extended.False_
            uOp.Success = False
            GoTo Exit_sub
        End If

Exit_sub:
        'Response:
        uOp.Subr = ""

    End Sub
#End Region

End Module
