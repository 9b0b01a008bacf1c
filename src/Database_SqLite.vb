' Runs SQL against a SQLite file described by a udtDatabase_SqLite record, and repairs the file's
' tables when a command fails. Database_general_SqLite is the one executor: it builds the
' connection and command when they are missing, rewrites TOP n and True/False literals for SQLite,
' reads the table name from the statement and runs it. When its error handler sees a missing table
' or column, it resumes into Database_diagnostic_00_SqLite, which runs the level 05 diagnostic and
' then re-runs the saved command. That diagnostic probes the table with a select, creates the
' table if it is absent, test-inserts and deletes dummy values, and adds missing columns with
' ALTER TABLE. State passes through the ByRef record (Table_name, Cmd_str, Success, Upgrade_table,
' Upgrade_counter) and the global uOp and uError records, and many steps act on flags that an
' earlier step left behind.
Imports System.IO
Imports Devart.Data.SQLite

Module Database_SqLite

    Public Const cDatabase_common_SqLite_version As Date = #5/2/2021# ' SQLite Data version.

    ' Field names added by the last all-fields upgrade, each followed by ", ".
    Private Upgrade_fields_added As String = ""


#Region "Memory"

    ''' <summary>
    ''' Has no statements, so every call returns at once and tChanged keeps whatever value the
    ''' caller passed.
    ''' </summary>
    Public Sub Memory_create_SqLite(ByRef tChanged As Boolean)


    End Sub


#End Region

#Region "Database"

    ''' <summary>
    ''' Creates the database file when tDb.Database names a path that does not exist yet; an
    ''' existing file only clears the first-run flag, and an empty path does nothing. If the file
    ''' still cannot be found after CreateFile, every connection field of tDb is blanked, so
    ''' Database_general_SqLite later ends at its empty-database check.
    ''' </summary>
    Public Sub Database_create_SqLite(ByRef tDb As udtDatabase_SqLite)
        Dim uL As udtLocals

        Stop
        uL = New udtLocals
        uL.Subr = "Database create"

        uOp.Subr = uL.Subr

        If tDb.Database <> "" Then
            If File.Exists(tDb.Database) Then
                uApp.First_run_in_progress = False
            Else
                uL.Action = "Create a memory database"
                ' CreateFile makes an empty SQLite file; tables are added later by
                ' Database_table_create_SqLite.
                SQLiteConnection.CreateFile(tDb.Database)
                ' A new file opened through the same connection string as uMemory marks the run as
                ' a first run, unless it is already marked so.
                If uOp.Called_from <> "First run" Then
                    If tDb.Conn_str = uMemory.Conn_str Then uOp.Called_from = "First run"
                End If
                ' Re-checked so that a file that did not appear leaves no half-set record behind.
                If File.Exists(tDb.Database) Then
                    uOp.Success = True : Log_write(uL)
                    uOp.Subr = uL.Subr
                    uOp.Success = True
                Else
                    tDb.Cmd = Nothing
                    tDb.Cmd_str = ""
                    tDb.Conn = Nothing
                    tDb.Conn_str = ""
                    tDb.Database = ""

                End If
            End If
        End If

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Builds a CREATE TABLE statement from the 1-based Name_ and Type_ arrays of tTable_def and
    ''' runs it through Database_general_SqLite. Upgrade_counter rises whether or not the create
    ''' worked, and the log entry takes its result from tDb.Success.
    ''' </summary>
    Public Sub Database_table_create_SqLite(ByRef tDb As udtDatabase_SqLite, tTable_def As udtMemory_Fields)
        Dim lTable_var As Integer
        Dim ubLocal As udtLocals

        Stop
        ubLocal = New udtLocals

        ubLocal.Subr = "Create table " & tDb.Table_name

        ' The table name comes from the definition, so the caller only has to supply a definition.
        tDb.Table_name = tTable_def.Table

        uOp.Subr = ubLocal.Subr

        ubLocal.Action = "Main start"

        ' Keeps the first-run marker; otherwise records this routine as the caller.
        If uOp.Called_from <> "First run" Then uOp.Called_from = uOp.Subr

        tDb.Cmd_str = "CREATE TABLE " & tDb.Table_name & " (" & vbCr
        ' Example: fields Name Text and Flag Bit give CREATE TABLE Log ( [Name] Text, [Flag] Bit)
        ' with a line break after each comma; the last field closes the parenthesis instead of
        ' adding a comma.
        For lTable_var = 1 To tTable_def.Length ' Add a line for each field.
            tDb.Cmd_str &= "[" & tTable_def.Name_(lTable_var) & "] " & tTable_def.Type_(lTable_var)
            ' An Id field is written as INTEGER NOT NULL PRIMARY KEY, which in SQLite makes it the
            ' rowid alias, and the statement text is rebuilt from the header at that point.
            If tTable_def.Name_(lTable_var) = "Id" Then
                tDb.Cmd_str = "CREATE TABLE " & tDb.Table_name & " (" & vbCr
                tDb.Cmd_str &= "[" & tTable_def.Name_(lTable_var) & "] "
                tDb.Cmd_str &= "INTEGER NOT NULL PRIMARY KEY"
            End If
            If lTable_var = tTable_def.Length Then
                tDb.Cmd_str &= ")"
            Else
                tDb.Cmd_str &= ", " & vbCr
            End If ' lTable_var.
        Next ' lTable_var.

        ' Database_general_SqLite also rewrites upper-case SINGLE to INTEGER in CREATE TABLE text
        ' before running it.
        Database_general_SqLite(tDb)

        uOp.Subr = ubLocal.Subr

        If Not tDb.Success Then
            If InStr(ubLocal.Msg, "already exists.") = 0 Then Stop
        End If

        ' Part 01 reads this counter: once it reaches 2, it stops pulling field names out of error
        ' text.
        tDb.Upgrade_counter += 1

        uOp.Success = tDb.Success : Log_write(ubLocal)

        uOp.Subr = ubLocal.Subr
        uOp.Called_from = ""


        uOp.Subr = ""

    End Sub

#Region "Instantiation"


    ''' <summary>
    ''' Builds the connection string and a text command bound to a new connection that is not yet
    ''' opened; Database_general_SqLite opens it per statement. A missing file is created first.
    ''' tDb.Success reports only whether a path was set, not whether a connection was opened.
    ''' </summary>
    Private Sub Database_instantiate_SqLite(ByRef tDb As udtDatabase_SqLite)
        Dim uL As udtLocals
        ' Instantiate the database object.

        uL = New udtLocals
        '	Begin the subroutine's execution.

        Stop
        uL.Subr = "Database instantiate SqLite"

        tDb.Conn_str = "DataSource=" & tDb.Database & "; Version=3; New=False; Compress=True;"

        ' Dir returns an empty string when no file matches the path, so a missing file is created
        ' before the connection is built.
        If Dir(tDb.Database) = "" Then
            Stop
            Database_create_SqLite(tDb) : uOp.Subr = uL.Subr
        End If

        tDb.Conn = New SQLiteConnection(tDb.Conn_str)
        tDb.Cmd = New SQLiteCommand
        '	Assign this connection to the command object.
        tDb.Cmd.Connection = tDb.Conn
        tDb.Cmd.CommandType = CommandType.Text
        tDb.Success = (tDb.Database <> "")


    End Sub

    ''' <summary>
    ''' An adapter built from a connection string opens its own connection on Fill, separate from
    ''' tDb.Conn, so it works whether tDb.Conn is open or not.
    ''' </summary>
    Public Sub DataAdapter_instantiate(ByRef tDb As udtDatabase_SqLite)
        tDb.Data_adapter = New SQLiteDataAdapter(tDb.Cmd_str, tDb.Conn_str)

    End Sub
#End Region

#Region "Diagnostics"

    ''' <summary>
    ''' Starts the repair path, reached from Database_general_SqLite when a failed command calls for
    ''' an upgrade. It saves the failing table and command and marks that table for the level 05
    ''' diagnostic. If both saved values are set, it re-runs the original command once the repair is
    ''' done.
    ''' </summary>
    Public Sub Database_diagnostic_00_SqLite(ByRef tDb As udtDatabase_SqLite)
        Dim uL As udtLocals
        Dim table As String
        Dim Cmd_str As String

        Stop
        uL = New udtLocals
        table = ""
        Cmd_str = ""


        uL.Subr = "Database diagnostic 00 SqLite"

        uOp.Subr = "Database diagnostic 00"

        uL.Action = "Main start"

        ' Logs the failing command before the diagnostic overwrites tDb.Cmd_str.
        Error_write_mega(uL, "Command string:" & vbCr & tDb.Cmd_str)

        ' Clears the global error so the diagnostic's later checks of uError.Number start from
        ' zero.
        uError.Number = 0
        uError.Description = ""
        uError.Source = ""

        ' Copies are needed because every diagnostic step reassigns Table_name and Cmd_str, and
        ' Database_general_SqLite blanks both after each statement.
        table = tDb.Table_name
        Cmd_str = tDb.Cmd_str
        tDb.Upgrade_table = tDb.Table_name

        Database_diagnostic_level_05_SqLite(tDb)

        ' Re-runs the command that started the repair; with no saved table or command there is
        ' nothing to retry.
        If table <> "" And Cmd_str <> "" Then
            tDb.Table_name = table
            tDb.Cmd_str = Cmd_str
            Database_general_SqLite(tDb)
            tDb.Upgrade_table = ""
        End If

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Acts only when Upgrade_table names a table, and only for database paths that match the
    ''' memory database names. For the Log and Preference tables, or both when Upgrade_table is All,
    ''' it makes sure the field definition is loaded and hands the table to part 01. The handler
    ''' below is also reached by falling through with Err.Number 0, where it only logs and updates
    ''' the status label.
    ''' </summary>
    Public Sub Database_diagnostic_level_05_SqLite(ByRef tDb As udtDatabase_SqLite)
        Dim uL As udtLocals

        ' Database_diagnostic_00_SqLite sets Upgrade_table before calling, so an empty value means
        ' no repair was asked for.
        If tDb.Upgrade_table = "" Then Exit Sub

        Stop
        uL = New udtLocals
        '	Begin the subroutine's execution.

        uL.Subr = "Database diagnostic level 05"

        uOp.Subr = uL.Subr

        On Error GoTo Error_handler

        uL.Msg = "Performing database level five diagnostic..."
        frmMain.Statuslabel1_set(uL.Msg) : uOp.Subr = uL.Subr

        uL.Action = "Main start"

        If Not File.Exists(tDb.Database) Then
            Memory_create_SqLite(uL.Changed) : uOp.Subr = uL.Subr
        End If

        ' Only the memory database is repaired; any other file falls through and just clears the
        ' upgrade flags.
        If InStr(tDb.Database, "LIS_memory.mdb") > 0 Or InStr(tDb.Database, uApp.Internal_name & " " & "Memory") > 0 Then

            If tDb.Upgrade_table = uTables.Log Or tDb.Upgrade_table = "All" Then
                tDb.Table_name = uTables.Log
                ' A Length of 0 triggers Memory_define_Log first, so part 01 always gets a field
                ' list.
                If uDef_Log.Length = 0 Then Memory_define_Log()
                Database_diagnostic_level_05_part_01_SqLite(tDb, uDef_Log)
                uOp.Subr = uL.Subr : uOp.Success = False
            End If
            If tDb.Upgrade_table = "Preference" Or tDb.Upgrade_table = "All" Then
                tDb.Table_name = "Preference"
                If uDef_Preference.Length = 0 Then Memory_define_Preference()
                Database_diagnostic_level_05_part_01_SqLite(tDb, uDef_Preference)
                uOp.Subr = uL.Subr : uOp.Success = False
            End If

        End If


        ' Part 01 clears Upgrade_table unless it is All, so a value left here means an All pass or
        ' a table name that neither block handled.
        If tDb.Upgrade_table <> "" Then
            Stop
            uOp.Subr = uL.Subr : uOp.Success = False
        End If

        ' Both flags are reset, so later failures in Database_general_SqLite count toward
        ' uError.Count again and can start a new repair.
        tDb.Upgrade_in_progress = False
        tDb.Upgrade_table = ""

        If uOp.Event_ <> "" And uL.Error_count = 0 And uError.Number = 0 And uApp.Terminating = 0 Then
            ' We have completed the diagnostic, therefore we are no longer in upgrade mode.
            uOp.Success = True
        End If

' Reached by falling through as well as by errors; with Err.Number 0, only the status and logging
' below run.
Error_handler:
        uL.Error_number = Err.Number : uL.Error_description = Err.Description : uL.Error_source = Err.Source
        If Err.Number <> 0 Then

            Stop
            uL.Error_count += 1
            uL.Status = "Failed"
            uL.Success = udtBoolean_extended.False_

            uError.Count += 1
            If uL.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uL)

            If uApp.Terminating = 0 Then

                ' Error 5 is sorted by the text held in uError.Description. Matching cases clear
                ' the error state, put a repair verb in uL.Action and resume at the statement
                ' after the failure.
                Select Case uL.Error_number
                    Case 5 ' Invalid procedure call or argument. There was a problem in a system call.
                        If InStr(uError.Description, "is already opened exclusively by another user") > 0 Then
                            Stop
                            Msgbox_LIS_top("Please close the memory database. Clicking Cancel will close " & uApp.App_name & ".", udtAlert_types.Critical, udtDialogue_types.Okay_cancel, uL.Subr)
                        ElseIf InStr(uError.Description, "The Microsoft Jet database engine cannot find the input table or query") > 0 Then
                            uL.Error_count = 0
                            uError.Number = 0
                            uError.Description = ""
                            uError.Source = ""
                            uL.Action = "Create" : Resume Next
                        ElseIf InStr(uError.Description, "The INSERT INTO statement contains the following unknown field name") > 0 Then
                            uL.Error_count = 0
                            uError.Number = 0
                            uError.Description = ""
                            uError.Source = ""
                            uL.Action = "Upgrade" : tDb.Conn.Close() : Resume Next
                        ElseIf InStr(uError.Description, "No value given for one or more required parameters.") > 0 Then
                            uL.Error_count = 0
                            uError.Number = 0
                            uError.Description = ""
                            uError.Source = ""
                            uL.Action = "Alter" : Resume Next
                        Else
                            Stop
                            Error_display(uL)
                        End If
                    Case Else
                        ' Other error numbers go to the shared classifier, which may mark the
                        ' table for upgrade.
                        Database_error_handler_SqLite(uL.Action, tDb)
                End Select

            End If

        End If

        ' Cancelled and Failed both end as Failed; any other status counts as completion.
        If uL.Status = "Cancelled" Or uL.Status = "Failed" Then
            uL.Status = "Failed"
            uL.Success = udtBoolean_extended.False_
        Else
            uL.Status = "Completion"
        End If
        Log_write(uL)
        uOp.Subr = uL.Subr
        frmMain.Statuslabel1_set(uOp.Subr & " completion.")

        uOp.Result = Nothing

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Repairs one table against its definition. Part 02 probes the table, and if the probe
    ''' succeeds, part 04 tests that every defined field accepts an insert. The handler below
    ''' catches failures, stores a verb in uL.Action (Create, Upgrade or Alter) and resumes at the
    ''' next statement. The later If blocks act on that verb: Create builds the table and Upgrade
    ''' adds columns.
    ''' </summary>
    Private Sub Database_diagnostic_level_05_part_01_SqLite(ByRef tDb As udtDatabase_SqLite, ByRef tTable_def As udtMemory_Fields)
        Dim running_var As String
        Dim uL As udtLocals
        Dim us As udtSearch

        Stop
        uL = New udtLocals

        us = New udtSearch


        running_var = ""

        uL.Subr = "Database diagnostic level 05, part 01"

        On Error GoTo Error_handler

        uOp.Subr = uL.Subr


        ' Set before any statement, so errors raised during the repair are not counted toward the
        ' global limit in Database_general_SqLite and do not start a nested repair there.
        tDb.Upgrade_in_progress = True

        tDb.Table_name = tTable_def.Table

        Database_diagnostic_level_05_part_02_SqLite(tDb)
        uOp.Subr = uL.Subr

        ' Either flag means part 02 filled its dataset; both are reset so part 04's result is not
        ' confused with the probe's.
        If tDb.Success Or uOp.Success Then
            tDb.Success = False
            uOp.Success = False


            Database_diagnostic_level_05_part_04_SqLite(tDb, tTable_def, tTable_def.Test_field) : uOp.Subr = uL.Subr

            ' While Upgrade_counter is below 2, the unknown-field message is cut down to the field
            ' name: a description ending in name: 'Date'.  Make sure ... leaves Date. From 2 on,
            ' the text is dropped and the Upgrade block tries every field.
            If tDb.Upgrade_counter < 2 Then
                running_var = Replace(running_var, "The INSERT INTO statement contains the following unknown field name: '", "")
                running_var = Replace(running_var, "'.  Make sure you have typed the name correctly, and try the operation again.", "")
            Else
                running_var = ""
            End If


        Else

            ' Reached after part 02 failed and the handler mapped a missing-table message to
            ' Create.
            If uL.Action = "Create" Then ' Fix the missing table.
                '	The table is missing; add it to the database.
                Database_table_create_SqLite(tDb, tTable_def) : uOp.Subr = uL.Subr
                If tDb.Success Then
                    If tTable_def.Table = "Preference" Then '	Creating a new table - ensure Preference is built before any other table.
                        uL.Success = uOp.Success
                        ' Preference gets its first row, keyed by the application's internal name,
                        ' right after creation; part 02 looks for that row when it probes
                        ' Preference.
                        Preference_insert_first_SqLite(tDb) : uOp.Subr = uL.Subr
                    End If
                    uOp.Success = True : uL.Action = "Table " & tTable_def.Table & " added to " & tDb.Database : Log_write(uL) : uOp.Subr = uL.Subr
                End If
            End If

        End If

        If uL.Action = "Create db" Then

            Database_create_SqLite(tDb) : uOp.Subr = uL.Subr

        End If

        ' Upgrade follows an unknown-field or invalid-column error from part 04, and the handler
        ' has already closed the connection.
        If uL.Action = "Upgrade" Then


            If running_var = "" Then
                ' Adds every field, then builds the log text from Upgrade_fields_added without its
                ' trailing comma and space: "Date, Time, " becomes "Date, Time".
                Database_upgrade_insert_SqLite(tDb, tTable_def) : us.Keyword = Upgrade_fields_added : If Len(us.Keyword) >= 2 Then us.Keyword = Left(us.Keyword, Len(us.Keyword) - 2)
                uL.Action = "Fields added to " & tTable_def.Table & " table; " & Trim(us.Keyword)
            Else
                ' Adds only the field named in the error, looking up its type in the definition.
                Database_upgrade_insert_SqLite(tDb, tTable_def, running_var)
                If uOp.Success Then
                    uL.Action = "Fields added to " & tTable_def.Table & " table; " & running_var
                Else
                    Stop
                    uL.Error_count += 1
                    uL.Status = "Failed"
                    uL.Success = udtBoolean_extended.False_
                End If

            End If
            uOp.Subr = uL.Subr : uOp.Success = True
            uL.Success = uOp.Success : Log_write(uL) : uOp.Subr = uL.Subr

        End If


        ' The caller reads the outcome from uOp.Success, mirrored here from uL.Success.
        If uL.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

        ' All is kept so the Preference block in the level 05 routine still runs in the same pass
        ' after Log.
        If tDb.Upgrade_table <> "All" Then tDb.Upgrade_table = ""
        tDb.Success = False

' Also reached by falling through; with Err.Number 0 the error block is skipped and only uOp is
' reset.
Error_handler:
        uL.Error_number = Err.Number : uL.Error_description = Err.Description : uL.Error_source = Err.Source
        If Err.Number <> 0 Then

            Stop
            uL.Error_count += 1
            uL.Status = "Failed"
            uL.Success = udtBoolean_extended.False_

            uError.Count += 1
            If uL.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uL)

            If uApp.Terminating = 0 Then

                Select Case uL.Error_number
                    Case 5 ' Invalid procedure call or argument. There was a problem in a system call.
                        If InStr(uError.Description, "is already opened exclusively by another user") > 0 Then
                            Stop
                            Msgbox_LIS_top("Please close the memory database. Clicking Cancel will close " & uApp.App_name & ".", udtAlert_types.Critical, udtDialogue_types.Okay_cancel, uOp.Subr)
                            ' A uOp.Result of 2 is taken as Cancel, which closes the main form and
                            ' ends the program.
                            If uOp.Result = 2 Then Stop : frmMain.Close() : End_game()
                        ElseIf InStr(uError.Description, "The Microsoft Jet database engine cannot find the input table or query") > 0 Or
                        InStr(uError.Description, "Unable to open database file") > 0 Or
                        (InStr(uError.Description, "SQLite error") > 0 And InStr(uError.Description, ": syntax error") > 0 Or InStr(uError.Description, "no such table") > 0) Then
                            ' Covers a missing input table, a file that cannot be opened, an
                            ' SQLite syntax error, or no such table. And binds tighter than Or, so
                            ' no such table alone is enough. The table is treated as absent, and
                            ' part 01 creates it.
                            uL.Error_count = 0
                            uError.Number = 0
                            uError.Description = ""
                            uError.Source = ""
                            uL.Action = "Create" : Resume Next
                        ElseIf InStr(uError.Description, "The INSERT INTO statement contains the following unknown field name") > 0 Or
                        InStr(uError.Description, "Invalid column name") > 0 Then
                            ' The full description is kept so part 01 can cut it down to the
                            ' missing field name.
                            running_var = uError.Description
                            uL.Error_count = 0
                            uError.Number = 0
                            uError.Description = ""
                            uError.Source = ""
                            ' Part 04 left the connection open when its insert failed, so it is
                            ' closed before the column is added.
                            uL.Action = "Upgrade" : tDb.Conn.Close() : Resume Next
                        ElseIf InStr(uError.Description, "No value given for one or more required parameters.") > 0 Then
                            uL.Error_count = 0
                            uError.Number = 0
                            uError.Description = ""
                            uError.Source = ""
                            uL.Action = "Alter" : Resume Next
                        Else
                            Stop
                            Error_display(uL)
                        End If
                    Case Else
                        Database_error_handler_SqLite(uL.Action, tDb)
                End Select

            End If

        End If

        uOp.Result = Nothing

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Probes a table with a one-row select through its own adapter. This routine has no handler,
    ''' so a missing table raises an error that reaches the caller's handler. On success it stores
    ''' the row count in Rows_affected and sets tDb.Success and uOp.Success.
    ''' </summary>
    Private Sub Database_diagnostic_level_05_part_02_SqLite(ByRef tDb As udtDatabase_SqLite)
        Dim uL As udtLocals

        Stop

        uL = New udtLocals

        uOp.Subr = "Database diagnostic level 05, part 02"

        tDb.Rows_affected = 0

        uL.Action = "Check table " & tDb.Table_name

        ' For Preference the probe also requires this application's row; single quotes in the
        ' internal name are doubled, so A'B becomes 'A''B' in the SQL.
        tDb.Cmd_str = "SELECT * FROM " & tDb.Table_name : If tDb.Table_name = "Preference" Then tDb.Cmd_str &= " WHERE " & uDef_Preference.Test_field & "='" & Replace(uApp.Internal_name, "'", "''") & "'"
        tDb.Cmd_str &= " LIMIT 1"

        tDb.Data_adapter = New SQLiteDataAdapter(tDb.Cmd_str, tDb.Conn_str)
        tDb.Dataset = New DataSet
        uL.Action = "Dataset fill"
        tDb.Data_adapter.Fill(tDb.Dataset, tDb.Table_name)

        uL.Action = "Dataset read"
        tDb.Rows_affected = tDb.Dataset.Tables(tDb.Table_name).Rows.Count
        tDb.Cmd_str = ""
        tDb.Success = True

        uL.Action = "Dataset clear"
        ' The dataset and adapter are disposed and set to Nothing, so no later step reads this
        ' probe's data.
        tDb.Dataset.Clear() : tDb.Dataset.Dispose() : tDb.Dataset = Nothing
        tDb.Data_adapter.Dispose() : tDb.Data_adapter = Nothing

        uOp.Success = True


        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Counts the rows of one field for this application's App_name, using the same fill, count and
    ''' dispose steps as part 02.
    ''' </summary>
    Private Sub Database_diagnostic_level_05_part_03_SqLite(ByRef tDb As udtDatabase_SqLite, tField As String)
        Dim uL As udtLocals

        Stop

        uL = New udtLocals

        uOp.Subr = "Database diagnostic level 05, part 03"

        tDb.Rows_affected = 0
        uL.Action = "Check " & tDb.Table_name
        tDb.Cmd_str = "SELECT TOP 1 " & tField & " FROM " & tDb.Table_name & " WHERE App_name='" & Replace(uApp.Internal_name, "'", "''") & "'"

        tDb.Data_adapter = New SQLiteDataAdapter(tDb.Cmd_str, tDb.Conn_str)
        tDb.Dataset = New DataSet
        uL.Action = "Dataset fill"
        tDb.Data_adapter.Fill(tDb.Dataset, tDb.Table_name)

        uL.Action = "Dataset read"
        tDb.Rows_affected = tDb.Dataset.Tables(tDb.Table_name).Rows.Count

        uL.Action = "Dataset clear"
        tDb.Dataset.Clear() : tDb.Dataset.Dispose() : tDb.Dataset = Nothing
        tDb.Data_adapter.Dispose() : tDb.Data_adapter = Nothing

        tDb.Cmd_str = ""

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Checks that every defined column exists by inserting a row of dummy values and then deleting
    ''' it. A column missing from the table makes ExecuteNonQuery raise, and part 01's handler turns
    ''' that into an Upgrade. Only Text and VARCHAR(MAX) test fields get a delete value; other types
    ''' break into the debugger.
    ''' </summary>
    Private Sub Database_diagnostic_level_05_part_04_SqLite(ByRef tDb As udtDatabase_SqLite, ByRef tTable_var As udtMemory_Fields, tTest_field As String)
        Dim lTable_var As Integer
        Dim Field_type As String
        Dim Sql_delete As String
        Dim Sql_insert As String
        Dim uL As udtLocals

        Stop
        Field_type = ""

        uL = New udtLocals
        '	Begin the subroutine's execution.
        uL.Subr = "Database diagnostic level 05, part 04"

        uOp.Subr = uL.Subr
        uL.Action = "Sql build insert"

        Sql_insert = "INSERT INTO [" & tDb.Table_name & "] (" & vbCr

        ' Autoincrement fields are left out of both the column list and the values list, since the
        ' engine fills them.
        For lTable_var = 1 To tTable_var.Length
            '	Loop through each field in the table.
            uL.Msg = tTable_var.Name_(lTable_var)
            If tTable_var.Type_(lTable_var) = "Autoincrement" Then
                '	Autoincrement fields are automatically populated by the database engine; attempts to insert values will generate errors.
            Else
                Sql_insert &= tDb.Indent & "[" & tTable_var.Name_(lTable_var) & "]"
            End If
            If lTable_var <> tTable_var.Length And tTable_var.Type_(lTable_var) <> "Autoincrement" Then Sql_insert &= ", " & vbCr
            ' Remembers the type of the test field, which decides the literal used in the DELETE.
            If tTable_var.Name_(lTable_var) = tTest_field Then Field_type = tTable_var.Type_(lTable_var)
        Next ' lTable_var.

        Sql_insert &= vbCr & ") VALUES (" & vbCr

        For lTable_var = 1 To tTable_var.Length
            '	Loop through each field in the table.
            uL.Msg = tTable_var.Type_(lTable_var)
            ' Example: fields Flag Bit then Name Text give VALUES (True, 'Test') with indents and
            ' line breaks; conditioning later turns True, into 1,.
            Select Case tTable_var.Type_(lTable_var)
                Case "Autoincrement" ' Do nothing.
                Case "Bit" ' Boolean.
                    Sql_insert &= tDb.Indent & "True"
                Case "Decimal", "Integer", "Single", "Short" ' Numeric.
                    Sql_insert &= tDb.Indent & "1"
                Case "Text", "VARCHAR(MAX)"
                    Sql_insert &= tDb.Indent & "'Test'"
                Case "Date"
                    ' Date and Time go in as quoted text in the formats that Date.Today and
                    ' TimeString produce.
                    Sql_insert &= tDb.Indent & "'" & Date.Today & "'"
                Case "Time"
                    Sql_insert &= tDb.Indent & "'" & TimeString & "'"
                Case Else
                    uL.Msg = tTable_var.Type_(lTable_var) : Stop
            End Select
            If lTable_var = tTable_var.Length Then
                Sql_insert &= ")"
            Else
                If tTable_var.Type_(lTable_var) <> "Autoincrement" Then Sql_insert &= ", " & vbCr
            End If ' lTable_var.

        Next ' lTable_var.

        uL.Action = "Sql build delete"

        ' Deletes the test row by matching the test field against the same 'Test' literal the
        ' insert used.
        Sql_delete = "DELETE FROM " & tDb.Table_name & " WHERE " & tTest_field & "="
        If uApp.Debug Then uL.Msg = tTest_field.GetTypeCode

        '	Add the value for the test field's first record.
        Select Case Field_type
            Case "Text", "VARCHAR(MAX)"
                Sql_delete &= "'Test'"
            Case Else
                Stop
        End Select ' tTest_field.

        tDb.Rows_affected = 0
        tDb.Success = False


        If uApp.Debug Then uL.Msg = tDb.Conn.State
        ' Opened here because the statements run through tDb.Cmd directly, not through
        ' Database_general_SqLite.
        If tDb.Conn.State <> ConnectionState.Open Then tDb.Conn.Open()


        uL.Action = "Check " & tDb.Table_name

        tDb.Cmd_str = Sql_insert

        ' Conditioning rewrites the True and False literals in tDb.Cmd_str; Sql_insert keeps the
        ' original text, and that is what gets logged.
        Sql_conditioning_SqLite(tDb)
        Error_write_micron(Sql_insert & vbCr & Sql_delete) : Stop : uOp.Subr = uL.Subr
        tDb.Cmd.CommandText = tDb.Cmd_str
        tDb.Cmd.ExecuteNonQuery()


        tDb.Success = True

        tDb.Cmd_str = Sql_delete

        tDb.Cmd.CommandText = tDb.Cmd_str
        tDb.Cmd.ExecuteNonQuery()

        tDb.Success = True
        ' Closed on success only; on failure, part 01's handler closes it.
        tDb.Conn.Close()
        tDb.Cmd_str = ""

        tDb.Cmd.CommandText = tDb.Cmd_str

        uL.Action = ""
        uOp.Subr = uL.Subr
        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Adds columns to an existing table with ALTER TABLE. With no tField, every defined field is
    ''' tried in turn; columns that are already present fail and are left out of the list stored in
    ''' Upgrade_fields_added. With tField, only that field is added, using the type at the same
    ''' index in Type_.
    ''' </summary>
    Private Sub Database_upgrade_insert_SqLite(ByRef tDb As udtDatabase_SqLite, tTable_var As udtMemory_Fields, Optional tField As String = "")
        Dim lTable_var As Integer
        Dim uL As udtLocals
        Dim us As udtSearch

        Stop
        uL = New udtLocals
        us = New udtSearch

        uL.Subr = "Database upgrade insert"
        uOp.Subr = uL.Subr

        us.Keyword = ""
        Dim Table As String
        Dim Field_type As String
        Table = tDb.Table_name
        If tField = "" Then
            '	Loop through each field in the table.
            For lTable_var = 1 To tTable_var.Length
                uL.Msg = ""
                ' Restored on each pass because Database_general_SqLite blanks Table_name after it
                ' runs a non-query.
                tDb.Table_name = Table
                uL.Action = Replace(Replace("Insert field " & tTable_var.Name_(lTable_var), "[", ""), "]", "")
                uL.Action = "Sql build alter"
                tDb.Cmd_str = "ALTER TABLE " & tDb.Table_name & " ADD [" & tTable_var.Name_(lTable_var) & "] " & tTable_var.Type_(lTable_var)
                ' Id may appear bare or in brackets; either form gets NOT NULL PRIMARY KEY.
                If tTable_var.Name_(lTable_var) = "Id" Or tTable_var.Name_(lTable_var) = "[Id]" Then
                    tDb.Cmd_str &= " NOT NULL PRIMARY KEY"
                End If
                Database_general_SqLite(tDb) : uOp.Subr = uL.Subr
                ' Only successful additions are recorded, each followed by ", ".
                If tDb.Success Then us.Keyword &= tTable_var.Name_(lTable_var) & ", "
            Next ' lTable_var.
            Upgrade_fields_added = us.Keyword
        Else
            Field_type = ""
            ' tField must match an entry of Name_ exactly. Otherwise IndexOf returns -1 and the
            ' upgrade fails without a lookup.
            If Array.IndexOf(tTable_var.Name_, tField) < 0 Then uOp.Subr = "" : uOp.Success = False : Exit Sub
            ' Array.IndexOf searches the whole Name_ array, so its index applies directly to Type_
            ' even though the loops above start at 1.
            Field_type = tTable_var.Type_(Array.IndexOf(tTable_var.Name_, tField))
            Database_upgrade_insert_one_SqLite(tDb, tField, Field_type) : uOp.Subr = uL.Subr
        End If ' tField = "".

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Adds one column and raises Upgrade_counter when uOp.Success, set by Database_general_SqLite,
    ''' is true; a higher counter makes part 01 stop reading field names from error text.
    ''' </summary>
    Private Sub Database_upgrade_insert_one_SqLite(ByRef tDb As udtDatabase_SqLite, tField As String, tType As String)
        Dim uL As udtLocals

        Stop

        uL = New udtLocals


        uOp.Subr = "Database upgrade insert one"

        uL.Action = "Insert field " & tField & " into " & tDb.Upgrade_table
        tDb.Cmd_str = "ALTER TABLE " & tDb.Table_name & " ADD [" & tField & "] " & tType
        Database_general_SqLite(tDb)


        If uOp.Success Then
            tDb.Upgrade_counter += 1
        Else
            Stop
            uL.Error_count += 1
            uL.Status = "Failed"
            uL.Success = udtBoolean_extended.False_
        End If

        uOp.Subr = ""

    End Sub


#End Region

    ''' <summary>
    ''' Writes the single Preference row holding the application's internal name and marks the run
    ''' as a first run; part 02 checks for this row when it probes Preference.
    ''' </summary>
    Public Sub Preference_insert_first_SqLite(ByRef tDb As udtDatabase_SqLite)
        ' Insert the preferences record.
        Dim uL As udtLocals
        Dim Sql As String

        Stop
        uL = New udtLocals

        Stop : uL.Subr = "Preference insert first"

        uL.Action = "Insert first Preference"
        uApp.First_run_in_progress = True

        Stop

        tDb.Table_name = "Preference"

        ' Only App_name is given; the other columns take their defaults or null.
        Sql &= "INSERT INTO " & tDb.Table_name & " (" & vbCr
        Sql &= tDb.Indent & "App_name " & vbCr ' 1
        Sql &= ") VALUES (" & vbCr
        Sql &= tDb.Indent & "'" & Replace(uApp.Internal_name, "'", "''") & "' " & vbCr
        Sql &= ")"

        tDb.Cmd_str = Sql
        Database_general_SqLite(tDb) : uL.Success = tDb.Success : Log_write(uL)

        uOp.Subr = ""

    End Sub


#Region "General"

    ''' <summary>
    ''' Runs the one SQL statement held in tDb.Cmd_str against tDb's database. It creates missing
    ''' connection objects, conditions the SQL, works out the table name from the statement, and
    ''' runs it as a non-query or, for SELECT, fills tDb.Dataset. The normal path falls through
    ''' Resume_action, Exit_handler_benign and Error_handler, which close the connection for
    ''' non-selects and blank the command. Errors that point to a missing table or column resume at
    ''' Resume_action, which starts the repair and re-runs the command.
    ''' </summary>
    Public Sub Database_general_SqLite(ByRef tDb As udtDatabase_SqLite)
        Dim Ordinal_parenthesis As Int16
        Dim ubLocal As udtLocals
        Dim Action_ As String
        Dim Subr_saved As String
        Dim Table_name As String
        Dim Ordinal As Int16
        Dim First_word As String

        ubLocal = New udtLocals
        Stop
        Table_name = ""

        First_word = ""
        ubLocal.Action = ""

        On Error GoTo Error_handler

        ubLocal.Subr = "Database general"
        ' Many callees clear uOp.Subr; this copy restores it after each such call.
        Subr_saved = uOp.Subr
        uError.Message = ""

        ubLocal.Action = "Check database and sql basics" ' Begin the subroutine's execution.


        ' A table name is required up front, even though it is worked out again from the SQL
        ' below.
        If tDb.Table_name = "" Then
            Sound_alert()
            uError.Message = "Table not specified in  tDb.Table_name ." : GoTo Exit_handler_benign
        End If


        If tDb.Cmd_str = "" Then uError.Message = "No s.q.l. command." : GoTo Exit_handler_benign


        tDb.Cmd_str = Trim(tDb.Cmd_str)
        Action_ = tDb.Cmd_str

        ' With no database path and no connection, the call ends quietly; with a connection,
        ' Environment_determine runs and the command text is restored around it.
        If tDb.Database = "" Then
            With uOp
                If tDb.Conn Is Nothing Then
                    tDb.Table_name = ""
                    GoTo Exit_handler_benign
                Else
                    Sound_alert()
                    ubLocal.Subr = .Subr : uOp.Called_from = .Subr ' Get the subroutine and function names.

                    Action_ = tDb.Cmd_str

                    Environment_determine() : If uOp.Subr = "" Then uOp.Subr = Subr_saved

                    tDb.Cmd_str = Action_

                End If
            End With
        End If

        ' Any missing piece makes the connection string, connection and command be rebuilt
        ' together.
        If tDb.Conn_str = "" Or tDb.Conn Is Nothing Or tDb.Cmd Is Nothing Then

            ubLocal.Subr = uOp.Subr

            '	Keep the table and the command string.
            Table_name = tDb.Table_name : Action_ = tDb.Cmd_str

            Database_instantiate_SqLite(tDb) : If uOp.Subr = "" Then uOp.Subr = Subr_saved


            ' Database_instantiate_SqLite sets Success only from a non-empty path.
            If tDb.Success = False Then uError.Message = "Database not instantiated." : GoTo Exit_handler_benign

            tDb.Table_name = Table_name

            tDb.Cmd_str = Action_

        End If


        ' A colon means a drive-qualified path; if that file is missing, the memory-create step
        ' runs with the command saved and restored around it.
        If InStr(1, tDb.Database, ":") > 0 Then
            If Not File.Exists(tDb.Database) Then
                Sound_alert()
                ubLocal.Subr = uOp.Subr
                Action_ = tDb.Cmd_str : Memory_create_SqLite(False) : If uOp.Subr = "" Then uOp.Subr = Subr_saved
                tDb.Cmd_str = Action_
            End If
        End If

        '	Check the sql command syntax.
        ubLocal.Msg = "" : uOp.Success = False : uError.Message = ""
        ubLocal.Action = "Check sql syntax"

        ' Example: INSERT INTO [Log] ( ... yields INSERT at the first space. INSERT and ALTER take
        ' a second word, so First_word becomes INSERT INTO; CREATE, SELECT, UPDATE and DELETE keep
        ' one word. A command with no space makes Left get -1, which raises an error that reaches
        ' Error_handler.
        Ordinal = InStr(tDb.Cmd_str, " ")
        First_word = UCase(Left(tDb.Cmd_str, Ordinal - 1))
        If (First_word = "INSERT" Or First_word = "ALTER") And InStr(Ordinal + 1, tDb.Cmd_str, " ") > 0 Then First_word = UCase(Left(tDb.Cmd_str, InStr(Ordinal + 1, tDb.Cmd_str, " ") - 1))

        Sql_conditioning_SqLite(tDb) : If uOp.Subr = "" Then uOp.Subr = Subr_saved

        If uError.Message <> "" Then GoTo Exit_handler_benign

        ubLocal.Msg = ""

        Error_write_micron(tDb.Cmd_str) : If uOp.Subr = "" Then uOp.Subr = Subr_saved


        ubLocal.Msg = "" : ubLocal.Action = "Determine table name"

        Ordinal = 0

        ' Example: INSERT INTO [Log] (Date) ... is cut to INTO [Log] (Date) ... and loses INTO and
        ' its space. It is then cut at the next space or line break and stripped of brackets,
        ' giving Log.
        If UCase(First_word) = "INSERT INTO" Then
            Ordinal = InStr(tDb.Cmd_str, "INTO", CompareMethod.Text)
            Table_name = Mid(tDb.Cmd_str, Ordinal)
            Table_name = Replace(Table_name, "into ", "")
            Table_name = Replace(Table_name, "INTO ", "")
        ElseIf UCase(First_word) = "SELECT" Then
            Ordinal = InStr(tDb.Cmd_str, "FROM", CompareMethod.Text)
            Table_name = Mid(tDb.Cmd_str, Ordinal)
            Table_name = Replace(Table_name, "from ", "")
            Table_name = Replace(Table_name, "FROM ", "")
        ElseIf UCase(First_word) = "CREATE" Then
            Ordinal = InStr(tDb.Cmd_str, "CREATE TABLE", CompareMethod.Text)
            Table_name = Mid(tDb.Cmd_str, Ordinal)
            Table_name = Replace(Table_name, "create table ", "")
            Table_name = Replace(Table_name, "CREATE TABLE ", "")
        ElseIf UCase(First_word) = "UPDATE" Then
            Ordinal = InStr(tDb.Cmd_str, "UPDATE", CompareMethod.Text)
            Table_name = Mid(tDb.Cmd_str, Ordinal)
            Table_name = Replace(Table_name, "update ", "")
            Table_name = Replace(Table_name, "UPDATE ", "")
        ElseIf UCase(First_word) = "DELETE" Then
            Ordinal = InStr(tDb.Cmd_str, "DELETE", CompareMethod.Text)
            Table_name = Mid(tDb.Cmd_str, Ordinal)
            Table_name = Replace(Table_name, "delete from ", "")
            Table_name = Replace(Table_name, "DELETE FROM ", "")
        ElseIf UCase(First_word) = "ALTER TABLE" Then
            Ordinal = InStr(tDb.Cmd_str, "ALTER TABLE", CompareMethod.Text)
            Table_name = Mid(tDb.Cmd_str, Ordinal)
            Table_name = Replace(Table_name, "alter table ", "")
            Table_name = Replace(Table_name, "ALTER TABLE ", "")
        ElseIf UCase(First_word) = "PROCEDURE" Then
            Stop
        End If

        If Table_name = "" Then Stop

        Ordinal = InStr(1, Table_name, " ", CompareMethod.Text)

        If UCase(First_word) = "INSERT INTO" And Ordinal < Ordinal_parenthesis Then
            Ordinal_parenthesis = InStr(Table_name, "(")
            If Ordinal < Ordinal_parenthesis Then
                Stop
                uError.Message = "Alert! The table is not specified in the command string." : GoTo Exit_handler_benign
            End If
        End If

        If Ordinal > 0 Then
            '	Extract the table name without the trailing space.
            Table_name = Mid(Table_name, 1, Ordinal - 1)
        End If ' Ordinal.

        ' Statements built with a line break straight after the table name are cut at the break as
        ' well.
        Ordinal = InStr(Table_name, vbCr, CompareMethod.Text)
        If Ordinal > 0 Then Table_name = Mid(Table_name, 1, Ordinal - 1)


        Table_name = Replace(Table_name, "[", "")
        Table_name = Replace(Table_name, "]", "")

        ' -1 stays for non-queries; a SELECT overwrites it with the row count that Fill returns.
        tDb.Rows_affected = -1
        tDb.Success = False

        ' The name taken from the SQL wins unless it differs only in case.
        If UCase(tDb.Table_name) <> UCase(Table_name) Then tDb.Table_name = Table_name
        Select Case First_word
            Case "CREATE", "INSERT INTO", "UPDATE", "DELETE", "ALTER TABLE"
                ubLocal.Action = First_word & " " & tDb.Table_name
                ' Non-queries open tDb.Conn, run, close it and blank Table_name, so callers
                ' running a series of statements must set Table_name again each time.
                If tDb.Conn.State <> ConnectionState.Open Then tDb.Conn.Open()
                tDb.Cmd.CommandText = tDb.Cmd_str
                tDb.Cmd.ExecuteNonQuery() : tDb.Conn.Close() : tDb.Table_name = ""
            Case "SELECT"
                tDb.Dataset = New DataSet
                ' SELECT uses an adapter on the connection string, leaving tDb.Conn closed, and
                ' keeps the filled dataset in tDb.Dataset for the caller.
                tDb.Data_adapter = New SQLiteDataAdapter(tDb.Cmd_str, tDb.Conn_str)
                ubLocal.Action = "Dataset fill"
                tDb.Rows_affected = tDb.Data_adapter.Fill(tDb.Dataset, tDb.Table_name)
                ubLocal.Msg = "records returned: " & tDb.Rows_affected & "."
                If tDb.Rows_affected = 0 Then Stop
            Case Else
                Stop ' Add the sql command and check syntax.
        End Select

        tDb.Success = True


        ' Cleared on success, so the next caller must supply its own statement;
        ' Database_diagnostic_00_SqLite keeps its own copy for that reason.
        tDb.Cmd_str = ""
        tDb.Cmd.CommandText = ""

' Reached by Resume from the handler and also by falling through, where ubLocal.Action holds a
' statement label that matches no case. Upgrade closes any open connection and starts the repair
' path, which re-runs the saved command. Password sets Use_password, rebuilds the objects and
' calls this routine again.
Resume_action:

        Select Case ubLocal.Action
            Case "Upgrade"
                If tDb.Conn.State = ConnectionState.Open Then tDb.Conn.Close()
                Database_diagnostic_00_SqLite(tDb) : If uOp.Subr = "" Then uOp.Subr = Subr_saved
                ubLocal.Action = ""
            Case "Password"
                tDb.Use_password = True
                Database_instantiate_SqLite(tDb)
                uOp.Subr = ubLocal.Subr
                Database_general_SqLite(tDb)
                uOp.Subr = ubLocal.Subr

        End Select

' Reached by falling through, by GoTo for validation failures, and by Resume for a lock. An empty
' message copies tDb.Success into uOp.Success; named messages show their dialogs.
Exit_handler_benign: Stop
        Select Case uError.Message
            Case ""
                uOp.Success = tDb.Success
                If tDb.Success Then
                    If ubLocal.Msg = "" Then ubLocal.Msg = "Success." Else ubLocal.Msg = "Success; " & ubLocal.Msg
                    uOp.Result = ubLocal.Msg
                Else
                    Stop
                End If
            Case "Database not instantiated."

            Case "Exclusive access denied."

                Sound_alert() : Stop : uError.Message = uApp.App_name & " does not have exclusive access to this database" & vbCr & "(" & tDb.Database & ")." & vbCr & "Please contact your database administrator." : Stop : Msgbox_LIS_top(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, uOp.Subr)

            Case "No command."

                Sound_alert() : Stop : Msgbox_LIS_top("The s.q.l. command was empty.", udtAlert_types.Critical, udtDialogue_types.Okay_only, uOp.Subr)

            Case Else

                Stop : Msgbox_LIS_top(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, uOp.Subr)
                ' A file-access error closes the main form and ends the program.
                If InStr(uError.Description, "The process cannot access the file") > 0 Then
                    Stop
                    frmMain.Close()
                    End_game()
                End If
        End Select

        uError.Message = ""

' Also reached by falling through with Err.Number 0, where only the cleanup after the error block
' runs. uError.Message gets the statement text, which is already blank on the success path.
Error_handler:

        ubLocal.Error_number = Err.Number : ubLocal.Error_description = Err.Description : ubLocal.Error_source = Err.Source

        uError.Message = tDb.Cmd_str

        If Err.Number <> 0 Then

            Stop
            ubLocal.Error_count += 1
            ubLocal.Success = udtBoolean_extended.False_

            ' Errors raised during a repair are not counted, so a repair that meets the errors it
            ' expects cannot trip Infinite_loop through uError.Count.
            If Not tDb.Upgrade_in_progress Then uError.Count += 1
            If ubLocal.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(ubLocal)

            If ubLocal.Action = "Fill" Then ubLocal.Action = ""

            If uApp.Terminating = 0 Then

                Select Case ubLocal.Error_number
                    ' A locked .TXT file records a restart hint and continues; any other locked
                    ' file resumes at Exit_handler_benign to show the exclusive-access dialog.
                    Case 75 ' Path/File access error.
                        If InStr(uError.Description, "The process cannot access the file") > 0 Then
                            If InStr(UCase(uError.Description), ".TXT") > 0 Then
                                uError.Message = uError.Description & vbCr
                                uError.Message &= "To resolve this, please restart your computer."
                                Resume Next
                            Else
                                uError.Message = "Exclusive access denied." : Resume Exit_handler_benign
                            End If
                        End If
                        Stop
                        Error_display(ubLocal)
                    Case Else
                        If tDb.Database = "" Then
                            Stop
                            Error_display(ubLocal)
                        Else
                            ' The classifier may set ubLocal.Action to Upgrade through its ByRef
                            ' parameter. Resume Resume_action then starts the repair unless one is
                            ' already in progress. Otherwise Resume Error_handler re-enters this
                            ' block with Err cleared, so only the cleanup runs.
                            Database_error_handler_SqLite(ubLocal.Action, tDb)
                            If ubLocal.Action <> "" Or tDb.Upgrade_table <> "" Then If Not tDb.Upgrade_in_progress Then Resume Resume_action
                            Resume Error_handler
                        End If
                End Select
            End If
        End If

        ' SELECT never opened tDb.Conn, so only other statements close it here.
        If First_word <> "SELECT" Then
            If Not tDb.Conn Is Nothing Then
                If tDb.Conn.State = ConnectionState.Open Then tDb.Conn.Close()
            End If
        End If

        tDb.Cmd_str = ""
        If (Not tDb.Cmd Is Nothing) Then tDb.Cmd.CommandText = ""

        uOp.Result = Nothing

    End Sub

    ''' <summary>
    ''' Rewrites SQL for SQLite in place: SINGLE becomes INTEGER in CREATE TABLE text, SELECT TOP n
    ''' becomes a trailing LIMIT n, and True and False literals become 1 and 0. An empty command
    ''' returns unchanged.
    ''' </summary>
    Private Sub Sql_conditioning_SqLite(ByRef tDb As udtDatabase_SqLite)
        Dim oT As Int32
        Dim First_word As String
        Dim Second_part As String
        Dim Left_part As String

        Stop
        If tDb.Cmd_str = "" Then
            Sound_alert()
            Stop
            Exit Sub
        End If

        First_word = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))

        If InStr(tDb.Cmd_str, "CREATE TABLE") > 0 Then
            ' Replace compares case-sensitively by default, so only upper-case SINGLE is
            ' rewritten.
            tDb.Cmd_str = Replace(tDb.Cmd_str, "SINGLE", "INTEGER")

        ElseIf InStr(tDb.Cmd_str, "SELECT") <> 0 Then
            ' Example: SELECT TOP 1 Name FROM Log WHERE A=1 keeps SELECT, drops everything up to
            ' and including TOP 1, and appends a line break and LIMIT 1 (Str adds the space):
            ' SELECT Name FROM Log WHERE A=1, then LIMIT 1.
            If InStr(tDb.Cmd_str, " TOP ") <> 0 Then
                oT = 0
                Second_part = Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1)
                tDb.Cmd_str = Mid(tDb.Cmd_str, InStr(1, tDb.Cmd_str, " TOP ") + 5)
                oT = Val(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ")))
                tDb.Cmd_str = Mid(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") + 1)

                tDb.Cmd_str = Second_part & " " & tDb.Cmd_str & vbCr & "LIMIT" & Str(oT)
            End If
        End If

        ' Only the "True," and "=True" forms (and the same for False) become 1 and 0. The
        ' replacement skips text inside single-quoted string literals.
        If InStr(tDb.Cmd_str, "True,") > 0 Then tDb.Cmd_str = Replace_outside_literals(tDb.Cmd_str, "True,", "1,")
        If InStr(tDb.Cmd_str, "=True") > 0 Then tDb.Cmd_str = Replace_outside_literals(tDb.Cmd_str, "=True", "=1")
        If InStr(tDb.Cmd_str, "False,") > 0 Then tDb.Cmd_str = Replace_outside_literals(tDb.Cmd_str, "False,", "0,")
        If InStr(tDb.Cmd_str, "=False") > 0 Then tDb.Cmd_str = Replace_outside_literals(tDb.Cmd_str, "=False", "=0")

    End Sub

    ''' <summary>
    ''' Example: a='x''y',True, splits on quotes into a=, x, an empty part, y and ,True,. Parts 0, 2
    ''' and 4 lie outside literals, so only the last one changes, giving a='x''y',1,.
    ''' </summary>
    Private Function Replace_outside_literals(tText As String, tFind As String, tNew As String) As String
        ' Even parts lie outside single-quoted literals; a doubled quote keeps the parity.
        Dim Parts() As String = Split(tText, "'")
        For lPart As Integer = 0 To Parts.Length - 1 Step 2
            Parts(lPart) = Parts(lPart).Replace(tFind, tNew)
        Next
        Return Join(Parts, "'")
    End Function

    ''' <summary>
    ''' Classifies the current Err by the text in uError.Description, so it must be called while Err
    ''' still holds the error, before any Resume. Messages about a missing table, field or parameter
    ''' set Upgrade_table to the current table and hand Upgrade back through the ByRef tAction. An
    ''' already-exists message clears the error state. A lock sets the Exclusive access denied
    ''' message that Database_general_SqLite shows, and anything unrecognised is displayed.
    ''' </summary>
    Public Sub Database_error_handler_SqLite(ByRef tAction As String, ByRef tDb As udtDatabase_SqLite)
        Dim uL As udtLocals

        Stop
        uL = New udtLocals

        Select Case Err.Number
            Case 0 '	no error.
                Stop
            Case 5 ' Invalid procedure call or argument.
                If InStr(uError.Description, "already exists") > 0 Then
                    uL.Msg = uError.Description
                    uError.Message = ""
                    uError.Number = 0
                    uError.Description = ""
                    uError.Source = ""
                    uL.Action = ""
                ElseIf InStr(uError.Description, "Could not find output table") > 0 Then
                    tDb.Upgrade_table = tDb.Table_name : uL.Action = "Upgrade"
                ElseIf uError.Description = "Cannot find table or constraint." Then
                    tDb.Upgrade_table = tDb.Table_name : uL.Action = "Upgrade"
                ElseIf InStr(uError.Description, "does not belong to table") > 0 Then
                    ' Marks the table for upgrade but returns no Upgrade action.
                    tDb.Upgrade_table = tDb.Table_name
                ElseIf InStr(uError.Description, "ERROR [08001] Client unable to establish connection") > 0 Then
                    Stop : Error_display(uL)
                ElseIf InStr(uError.Description, "is exclusively locked by user ") > 0 Then
                    uError.Message = "Exclusive access denied."
                ElseIf InStr(uError.Description, "No value given for one or more required parameters.") > 0 Then
                    tDb.Upgrade_table = tDb.Table_name
                    uL.Action = "Upgrade"
                ElseIf InStr(uError.Description, "Syntax error (missing operator) in query expression ") > 0 Then
                    Stop
                    Error_display(uL)
                ElseIf InStr(uError.Description, "The INSERT INTO statement contains the following unknown field name") > 0 Then
                    tDb.Upgrade_table = tDb.Table_name
                    uL.Action = "Upgrade"
                ElseIf InStr(uError.Description, "The Microsoft Jet database engine cannot find the input table or query") > 0 Then
                    tDb.Upgrade_table = tDb.Table_name
                    uL.Action = "Upgrade"
                ElseIf InStr(uError.Description, "Unrecognized database format") > 0 Then
                    Stop
                ElseIf InStr(uError.Description, "SQLite error") > 0 And InStr(uError.Description, "no such table") > 0 Then
                    tDb.Upgrade_table = tDb.Table_name : uL.Action = "Upgrade"
                Else
                    Stop
                    Error_display(uL)
                End If
                ' Only Upgrade leaves this routine; other action values stay local.
                If uL.Action = "Upgrade" Then tAction = uL.Action

            Case Else
                Stop
                Error_display(uL)
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Returns True when the first row of uMemory's dataset has a non-null Date more than seven
    ''' days before today. Example: a date 10 days ago plus 7 is 3 days ago, which is before today,
    ''' so True; exactly 7 days ago plus 7 equals today and gives False.
    ''' </summary>
    Function Last_use_SqLite_fn() As Boolean

        Stop
        Dim uL As udtLocals
        Dim us As udtSearch
        Dim Last_use As Date
        Dim running_var As String
        uL = New udtLocals
        Stop
        us = New udtSearch

        uL.Subr = "fnLast use SqLite"
        uOp.Subr = uL.Subr

        Stop
        running_var = Date.Today
        uOp.Subr = uL.Subr

        ' The check runs only when Rows_affected is 2 or more; a single row, none or -1 leaves the
        ' default False.
        If uMemory.Rows_affected <> 1 Then
            uOp.Subr = uL.Subr
            us.Keyword = "Date"
            If uMemory.Rows_affected > 0 Then
                uL.Action = "Dataset read"
                If IsDBNull(uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(us.Keyword)) Then
                Else
                    Last_use = uMemory.Dataset.Tables(uMemory.Table_name).Rows(0).Item(us.Keyword)
                    If DateAdd(DateInterval.Day, 7, Last_use) < Date.Today Then Last_use_SqLite_fn = True
                End If
            End If
        End If

        uOp.Called_from = ""

    End Function


#End Region

End Module
