' Runs OLE DB commands against the database described by a udtDatabase_oledb record, and writes
' event rows to a log table through that same path. Log_write_memory cleans the error text held in
' uError, builds a parameterised INSERT with positional placeholders and hands it to
' Database_general. Database_general checks the record and re-creates the connection or the
' database file when they are missing. It then conditions and records the SQL, runs non-query
' verbs with ExecuteNonQuery and SELECT with a data adapter, and recovers from runtime errors
' through Database_error_handler and an action history reached by Resume. The two micro routines
' skip those checks and run a scalar query or a fill directly. All report through shared globals
' such as uOp.Success, uOp.Subr and uError.
Partial Module Database_common
    '-------------------------------------------------------------------------------------------------------------------------------
    Public Sub Log_write_memory(ByVal tLocals_external As udtLocals)
        '   Subroutine to add a record line to the minor Log.
        '   NB: No atomic writes to avoid a subroutine loop.

        Dim tDb As New udtDatabase_oledb
        Dim tError As udtError
        ' tLocals_internal tracks this routine's own result, while the caller's tLocals_external
        ' supplies the Subr, Status, Action and Success values written into the row.
        Dim tLocals_internal As New udtLocals

        tLocals_internal.Status = "Initiation"
        ' When either the log table name or the memory database path is empty, logging is skipped
        ' and still reported as success, so callers are not failed by an absent log.
        If uTables.Log = "" Or uMemory.Database = "" Then
            tLocals_internal.Success = udtBoolean_extended.True_

        Else

            tError.Description = uError.Description
            tError.Extra = uError.Extra
            tError.Message = uError.Message
            tError.Number = uError.Number
            tError.Source = uError.Source

            tLocals_internal.Subr = "Log write memory"

            ' Logging is refused when the last recorded error came from this same routine, so a
            ' failing log write does not keep calling itself to log its own failure.
            If uError.Last_error_sub = tLocals_internal.Subr Then
                Stop
                tLocals_internal.Error_count = tLocals_internal.Error_count + 1
                tLocals_internal.Status = "Failed"
                tLocals_internal.Success = udtBoolean_extended.False_

            Else
                tLocals_internal.Action = "Condition the text to be inserted"
                ' Single quotes in the caller's routine name become underscores before it is
                ' stored.
                tLocals_external.Subr = Replace(tLocals_external.Subr, "'", "_")

                If tError.Description = "" Then
                    tError.Description = ""
                Else
                    ' A description carrying an INSERT INTO statement is blanked, so the text of a
                    ' failed insert is not written back into the log.
                    If InStr(tError.Description, "INSERT INTO") > 0 Then
                        tError.Description = ""
                    End If

                    ' The description is cut to 255 characters, then double quotes become single
                    ' quotes, and only after that does a pair of single quotes become a backtick.
                    ' For example, a description of two double quotes in a row ends as one
                    ' backtick.
                    tError.Description = Left(tError.Description, 255)
                    tError.Description = Replace(tError.Description, """", "'")
                    tError.Description = Replace(tError.Description, "''", "`")
                End If

                ' Extra is dropped when it equals the command string of the newly created tDb.
                If tError.Extra = tDb.Cmd_str Then
                    tError.Extra = ""
                End If

                ' Message is dropped when it only repeats Description, avoiding the same text in
                ' two columns.
                If tError.Message = tError.Description Then
                    tError.Message = ""
                Else
                    tError.Message = Replace(tError.Message, """", "'")
                End If

                uOp.Called_from = tLocals_internal.Subr

                ' When tDb cannot be pointed at the memory database, no INSERT is built and the
                ' routine ends as failed.
                If Not tDb_point_to_uMemory_fn(tDb) Then
                    Stop
                    tLocals_internal.Error_count = tLocals_internal.Error_count + 1
                    tLocals_internal.Status = "Failed"
                    tLocals_internal.Success = udtBoolean_extended.False_
                    uOp.Success = False
                Else
                    ' uOp.Success is reused here as the value of the Success column. It starts
                    ' False and becomes True only when the caller's Success is True_.
                    uOp.Success = False
                    tLocals_internal.Action = "Sql build insert"
                    tDb.Table_name = uTables.Log
                    ' The column list and the placeholders are built side by side. OLE DB binds ?
                    ' placeholders by position, not by the @ names, so each AddWithValue must
                    ' follow the column order: 16 columns normally, 17 when Application is
                    ' included.
                    tDb.Cmd_str = "INSERT INTO " & tDb.Table_name & " (" & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Date_, " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Time_, " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "[User], " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Computer_name, " & vbCr

                    ' Application is logged for three application names only. The identical test
                    ' further down must stay in step, so that the column and parameter counts
                    ' match.
                    If uApp.App_name = "Seer" Or uApp.App_name = "Financier Personal Edition" Or uApp.App_name = "Financier Commercial Edition" Then
                        tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Application, " & vbCr
                    End If

                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Event_, " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Subr, " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "[Status], " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "[Action], " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Error_Number, " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Error_Description, " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "[Error_Extra], " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "[Error_Message], " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Error_Source, " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Corporation, " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "[Branch], " & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "Success" & vbCr
                    tDb.Cmd_str = tDb.Cmd_str & ") VALUES (" & vbCr
                    ' Parameters left on the shared command object by an earlier statement are
                    ' removed before the new ones are added.
                    tDb.Cmd.Parameters.Clear()
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Date_", Date.Today)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    ' Date_ gets today's date and Time_ gets the current time as the string
                    ' TimeString returns.
                    tDb.Cmd.Parameters.AddWithValue("@Time_", TimeString)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    ' Prefixing "" turns a Nothing value into an empty string, so no text
                    ' parameter is passed as null.
                    tDb.Cmd.Parameters.AddWithValue("@User", "" & uUser.First_name)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Computer_name", "" & uMachine.Name)

                    If uApp.App_name = "Seer" Or uApp.App_name = "Financier Personal Edition" Or uApp.App_name = "Financier Commercial Edition" Then
                        tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                        tDb.Cmd.Parameters.AddWithValue("@Application", "" & uApp.App_name)
                    End If

                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Event_", "" & uOp.Event_)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Subr", "" & tLocals_external.Subr)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Status", "" & tLocals_external.Status)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Action", "" & tLocals_external.Action)

                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    ' Error_Number is the only error field passed without the "" prefix, so it
                    ' keeps its numeric type.
                    tDb.Cmd.Parameters.AddWithValue("@Error_Number", tError.Number)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Error_Description", "" & tError.Description)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Error_Extra", "" & tError.Extra)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Error_Message", "" & tError.Message)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Error_Source", "" & tError.Source)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Corporation", "" & uActive.Corporation_name)
                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?, " & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Branch", "" & uActive.Branch_name)

                    If tLocals_external.Success = udtBoolean_extended.True_ Then
                        uOp.Success = True
                    End If

                    tDb.Cmd_str = tDb.Cmd_str & tDb.Indent & "?" & vbCr
                    tDb.Cmd.Parameters.AddWithValue("@Success", uOp.Success)
                    tDb.Cmd_str = tDb.Cmd_str & ")"

                    ' Database_general runs the statement and sets tDb.Success and uOp.Success,
                    ' which the checks below read.
                    Database_general(tDb)

                    ' The guard avoids clearing parameters when Cmd is Nothing after the call.
                    If tDb.Cmd IsNot Nothing Then
                        tDb.Cmd.Parameters.Clear()
                    End If

                    ' The write counts as failed when there is no current event, the run failed,
                    ' tDb reports failure or an error number is pending.
                    If uOp.Event_ = "" Or Not uOp.Success Or Not tDb.Success Or uError.Number <> 0 Then
                        Stop
                        tLocals_internal.Success = udtBoolean_extended.False_
                    Else

                    End If

                End If

                ' The outer check adds the error count and the local flag, and raises the global
                ' uError.Count on failure, the counter Database_general compares with the loop
                ' limit.
                If uOp.Event_ = "" Or Not uOp.Success Or tLocals_internal.Error_count <> 0 Or tLocals_internal.Success = udtBoolean_extended.False_ Or uError.Number <> 0 Then
                    Stop
                    tLocals_internal.Success = udtBoolean_extended.False_
                    uError.Count = uError.Count + 1

                Else
                    tLocals_internal.Success = udtBoolean_extended.True_
                End If

            End If

        End If

        ' The internal result is published through uOp.Success, the only outcome the caller sees.
        If tLocals_internal.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub

    '-------------------------------------------------------------------------------------------------------------------------------
    Public Sub Database_general(ByRef tDb As udtDatabase_oledb)
        Dim Command As String = ""
        Dim Sql_command As String = ""
        Dim Sql_verb As String = ""
        Dim tLocals As New udtLocals

        ' Runtime errors from any step, the OLE DB calls included, jump to Error_handler, which
        ' may resume the failing statement or the action history.
        On Error GoTo Error_handler
        tLocals.Subr = "Database general"
        uOp.Subr = tLocals.Subr
        uError.Message = ""

        '-------------------------------------------------------------Tests----------------------------------------------Tests---
        tLocals.Action = "Check database and sql basics"

        ' Outputs are reset first. Rows_affected of -1 means no statement ran, and Success stays
        ' False unless the execute step completes.
        tDb.Error_ = ""
        tDb.Rows_affected = -1
        tDb.Success = False

        If tDb.Table_name = "" Then
            Sound_alert(False)
            Stop
            tLocals.Error_count = tLocals.Error_count + 1
            tLocals.Status = "Failed"
            tLocals.Success = udtBoolean_extended.False_
            uError.Message = "Table not specified in tDb.Table_name."
            GoTo Exit_sub
        End If

        If tDb.Cmd_str = "" Then
            Stop
            uError.Message = "No s.q.l. command."
            tLocals.Status = "Failed"
            GoTo Exit_sub
        Else
            ' Trimming removes leading blanks, so the verb extracted below starts at the first
            ' character.
            tDb.Cmd_str = Trim(tDb.Cmd_str)
            Sql_command = tDb.Cmd_str
        End If

        ' When any connection piece is missing, the table name and command are saved in locals
        ' before Database_instantiate and written back after a successful instantiation, so the
        ' same statement runs on the new objects.
        If tDb.Conn_str = "" Or tDb.Conn Is Nothing Or tDb.Cmd Is Nothing Or tDb.Database Is Nothing Then
            Stop
            tLocals.Subr = uOp.Subr
            Command = tDb.Table_name
            Sql_command = tDb.Cmd_str
            Database_instantiate(tDb)
            uOp.Subr = tLocals.Subr

            If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Then
                Stop
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_
                uError.Message = "Database not instantiated."
                GoTo Exit_sub

            Else
                tDb.Table_name = Command
                tDb.Cmd_str = Sql_command
            End If

        End If

        ' A database path that names no existing file triggers Memory_create. The command is saved
        ' around that call, and uOp.Success is cleared so the next test reflects only
        ' Sql_conditioning.
        If tDb.Database <> "" And Not IO.File.Exists(tDb.Database) Then
            Sound_alert(False)
            Stop
            Sql_command = tDb.Cmd_str
            Memory_create(False)
            uOp.Subr = tLocals.Subr

            If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Then
                Stop
                tLocals.Continue_ = False
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_
                GoTo Exit_sub
            End If

            uOp.Success = False
            tDb.Cmd_str = Sql_command
        End If

        uError.Message = ""
        tLocals.Action = "Check sql syntax"
        ' The verb is the upper-cased text before the first space, e.g. "select * from Log" gives
        ' "SELECT". A command with no space gives a length of -1, which raises an error handled at
        ' Error_handler.
        Sql_verb = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))
        ' Sql_conditioning's result is judged only by the shared globals uOp.Event_, uOp.Success
        ' and uError.Number.
        Sql_conditioning(tDb, Sql_verb)  '--------------------------------------------------------- Check sql syntax ---

        If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Then
            Stop
            tLocals.Error_count = tLocals.Error_count + 1
            tLocals.Status = "Failed"
            tLocals.Success = udtBoolean_extended.False_
            GoTo Exit_sub

        Else
            tLocals.Action = "Write sql to text file"
            ' The SQL text is recorded before the table check and before anything runs.
            Sql_write(tDb.Cmd_str)  '------------------------------------------------------------- Write sql to text file---

            If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Then
                Stop
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_
                GoTo Exit_sub
            End If

            tLocals.Action = "Detect and check table"

            ' The table check receives the saved table name and the verb. False ends the routine
            ' as failed.
            If Not Database_general_detect_table_fn(tDb, Command, Sql_verb) Then
                Stop
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_
                GoTo Exit_sub
            End If

        End If

        ' Only the listed verbs are run. Anything else is counted as a failure without touching
        ' the database.
        Select Case Sql_verb
            Case "CREATE", "INSERT INTO", "UPDATE", "DELETE", "ALTER TABLE"
                tLocals.Action = Sql_verb & " " & tDb.Table_name '------------------------------------------------ CREATE/UPDATE/DELETE ---

                ' Non-query verbs open the connection only if needed and close it after
                ' ExecuteNonQuery, whose affected-row count goes to Rows_affected.
                If tDb.Conn.State <> ConnectionState.Open Then
                    tDb.Conn.Open()
                End If

                tDb.Cmd.CommandText = tDb.Cmd_str
                ' Action becomes "Sql write" before the execute, so the history loop accepts it
                ' both on the normal path and after Resume Action_history.
                tLocals.Action = "Sql write"
                tDb.Rows_affected = tDb.Cmd.ExecuteNonQuery()
                tDb.Conn.Close()
                tLocals.Msg = "records returned: " & tDb.Rows_affected & "."

            Case "SELECT" '-----------------------------------------------------------------------------------------------------SELECT---
                tDb.Dataset = New DataSet
                ' SELECT builds a new DataSet and an adapter from the connection string, so it
                ' does not use tDb.Conn. Fill returns the number of rows loaded into the table
                ' named Table_name.
                tDb.Data_adapter = New OleDb.OleDbDataAdapter(tDb.Cmd_str, tDb.Conn_str)
                tLocals.Action = "Dataset fill"
                tDb.Rows_affected = tDb.Data_adapter.Fill(tDb.Dataset, tDb.Table_name)
                tLocals.Msg = "records returned: " & tDb.Rows_affected & "."

                If tDb.Rows_affected = 0 Then
                End If

            Case Else '---------------------------------------------------------------------------------------------- Case Else---
                Stop
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_
                GoTo Exit_sub

        End Select

        ' Clearing Cmd_str and CommandText marks the command as used. The micro routines compare
        ' these two before reusing the command.
        tDb.Success = True '-------------------------------------------------------------------------------------------- success---
        tDb.Cmd_str = ""
        tDb.Cmd.CommandText = ""

        If tDb.Success Then
            tLocals.Success = udtBoolean_extended.True_
        End If

' Action_history is reached by falling through after success, or by Resume from Error_handler with
' whatever Action remains after Database_error_handler. The loop runs at most once: normal actions
' exit, "Upgrade" runs a diagnostic, "Retry" calls this routine again, "Continue" forces success,
' and anything else fails.
Action_history:
        Do '-------------------------------------------------------------------------------------------------- action history---
            If tLocals.Action = "Sql write" Or tLocals.Action = "Dataset fill" Then '---------- acceptable for all verbs ---
                Exit Do
            End If

            If tLocals.Action = "Fill" Then
                Exit Do
            End If

            ' An Action that still contains the verb, as set at the start of the execute step, is
            ' also accepted.
            If InStr(tLocals.Action, Sql_verb) > 0 Then '-------------------------------- specific to each verb case---
                Exit Do
            End If

            ' Upgrade closes an open connection before Database_diagnostic_00 and, on success,
            ' clears uOp.Success so later checks need a fresh result.
            If tLocals.Action = "Upgrade" Then
                If tDb.Conn.State = ConnectionState.Open Then
                    tDb.Conn.Close()
                End If

                Database_diagnostic_00(tDb)
                uOp.Subr = tLocals.Subr                 ' just in case the sub does its own memory check

                If uOp.Event_ = "" Or Not uOp.Success Then
                    Stop
                    tLocals.Error_count = tLocals.Error_count + 1
                    tLocals.Success = udtBoolean_extended.False_
                    GoTo Exit_sub
                Else
                    uOp.Success = False
                    tLocals.Action = "Upgrade section completed"
                End If

                Exit Do
            End If

            ' Retry reruns the whole routine on the same tDb. When a dialogue is active, this call
            ' leaves at once afterwards.
            If tLocals.Action = "Retry" Then
                Stop
                Database_general(tDb)
                uOp.Subr = tLocals.Subr                 ' just in case the sub does its own memory check

                If uDialogue.Active Then
                    GoTo Exit_sub
                Else
                    Exit Do
                End If
            End If

            ' Continue treats the statement as done, setting both tDb.Success and the local flag.
            If tLocals.Action = "Continue" Then
                tDb.Success = True
                tLocals.Success = udtBoolean_extended.True_
                Exit Do
            Else
                Stop
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_
                GoTo Exit_sub
            End If

            Exit Do '-------------------------------------------------------------------------------------- default response---
        Loop

        ' The outcome is chosen by uError.Message. An empty message yields a response such as
        ' "Success; records returned: 3." in uOp.Result, and on success also resets tDb.Attempt
        ' and tDb.Error_.
        Select Case uError.Message
                '-----------------------------------------------------------------------------------------------------------------------------
            Case ""
                If tLocals.Success = udtBoolean_extended.True_ Then
                    tDb.Attempt = 0
                    tDb.Error_ = ""

                    If tLocals.Msg = "" Then
                        tLocals.Response = "Success."

                    Else
                        tLocals.Response = "Success; " & tLocals.Msg
                    End If

                Else

                    If tLocals.Msg = "" Then
                        tLocals.Response = "Failure."

                    Else
                        tLocals.Response = "Failure;" & tLocals.Msg
                    End If

                    Stop
                End If

                uOp.Result = tLocals.Response

            Case "Database not instantiated."
                Stop
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_

            Case "No s.q.l. command."
                Sound_alert(False)
                Stop
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_

                uError.Message = "The s.q.l. command was empty."
                Msgbox_LIS_top(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, uOp.Subr)

            Case "Table not specified in tDb.Table_name."
                Stop
                tLocals.Error_count = tLocals.Error_count + 1
                tLocals.Status = "Failed"
                tLocals.Success = udtBoolean_extended.False_

            ' Any other message is shown to the user unless the application is terminating. A
            ' file-access message in the description ends the routine as failed.
            Case Else
                Stop

                If uApp.Terminating = 0 Then
                    Msgbox_LIS_top(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, uOp.Subr)
                End If

                If InStr(uError.Description, "The process cannot access the file") > 0 Then
                    Stop
                    tLocals.Error_count = tLocals.Error_count + 1
                    tLocals.Status = "Failed"
                    tLocals.Success = udtBoolean_extended.False_
                    GoTo Exit_sub
                End If

        End Select

Exit_sub:
        ' Exit_sub counts a failure into uError.Count and calls Infinite_loop once either counter
        ' reaches udtError.Infinite_loop_limit. Execution then falls into Error_handler, whose
        ' body is skipped when Err.Number is 0.
        If uOp.Event_ = "" Or tLocals.Error_count <> 0 Or uError.Number <> 0 Or uApp.Terminating > 1 Then
            Stop
            tLocals.Success = udtBoolean_extended.False_
            uError.Count = uError.Count + 1

            If tLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                Infinite_loop(tLocals)
            End If

        End If

Error_handler:
        tLocals.Error_number = Err.Number
        tLocals.Error_description = Err.Description
        tLocals.Error_source = Err.Source

        If Err.Number <> 0 Then
            tLocals.Error_count = tLocals.Error_count + 1
            tLocals.Success = udtBoolean_extended.False_
            uError.Count = uError.Count + 1

            If tLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                Infinite_loop(tLocals)
            End If

            ' Clearing Action for these steps means a successful recovery uses plain Resume, which
            ' retries the failing statement itself instead of going through the action history.
            If tLocals.Action = "Fill" Or Left(tLocals.Action, 11) = "INSERT INTO" Or Left(tLocals.Action, 6) = "UPDATE" Then
                tLocals.Action = ""
            End If

            ' While the application is not terminating, Database_error_handler deals with the
            ' error and Error_clear resets it. uOp.Success afterwards chooses between retrying the
            ' statement, resuming at Action_history, or leaving through Error_end.
            If uApp.Terminating = 0 Then
                tDb.Error_ = uError.Description
                Database_error_handler(tLocals, tDb)
                Error_clear(tLocals, False)

                If uOp.Success Then
                    If tLocals.Action = "" Then
                        Resume
                    Else
                        Resume Action_history
                    End If
                Else
                    Resume Error_end
                End If
            End If
        End If

        uError.Message = ""
Error_end:
        ' A successful SELECT or UPDATE keeps tDb's state, for SELECT the filled DataSet. Every
        ' other case goes through Database_clear_partial.
        If (Sql_verb = "SELECT" Or Sql_verb = "UPDATE") And tDb.Success Then
        Else
            Database_clear_partial(tDb, False)
        End If

        ' The final result is False if any counter, status, flag, missing event or error number
        ' shows trouble. It is published through uOp.Success after uOp.Subr is cleared.
        If tLocals.Error_count > 0 Or tLocals.Status = "Cancelled" Or tLocals.Status = "Failed" Or tLocals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Then
            tLocals.Success = udtBoolean_extended.False_
        Else
            tLocals.Success = udtBoolean_extended.True_
        End If

        uOp.Subr = ""

        If tLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True

        Else
            uOp.Success = False
        End If

    End Sub

    '-------------------------------------------------------------------------------------------------------------------------------
    Public Function Database_general_micro_execute(ByRef tDb As udtDatabase_oledb) As Object
        If tDb.Cmd.CommandText <> "" Then
            If tDb.Cmd_str <> tDb.Cmd.CommandText Then
                Database_general_micro_execute = False
            End If
        End If

        ' The command runs without Database_general's checks. The SQL is recorded, set as
        ' CommandText and run with ExecuteScalar, whose first column of the first row becomes the
        ' return value. tDb.Cmd and tDb.Conn must already exist.
        Sql_write(tDb.Cmd_str)
        tDb.Cmd.CommandText = tDb.Cmd_str

        If tDb.Conn.State <> ConnectionState.Open Then
            tDb.Conn.Open()
        End If

        ' Finally closes the connection even when ExecuteScalar throws, and the exception still
        ' reaches the caller because this routine has no handler.
        Try
            Database_general_micro_execute = tDb.Cmd.ExecuteScalar
        Finally
            tDb.Conn.Close()
        End Try

        ' Clearing both command fields after the run keeps the next call's comparison from finding
        ' this statement.
        tDb.Cmd_str = Nothing
        tDb.Cmd.CommandText = Nothing

    End Function

    '-------------------------------------------------------------------------------------------------------------------------------
    Public Sub Database_general_micro_fill(ByRef tDb As udtDatabase_oledb)
        If tDb.Cmd.CommandText <> "" Then
            If tDb.Cmd_str <> tDb.Cmd.CommandText Then
                tDb.Rows_affected = -2
            End If
        End If

        Sql_write(tDb.Cmd_str)
        tDb.Cmd.CommandText = tDb.Cmd_str
        ' The adapter is built on tDb.Conn, and Fill opens a closed connection itself and closes
        ' it again afterwards.
        tDb.Data_adapter = New OleDb.OleDbDataAdapter(tDb.Cmd_str, tDb.Conn)
        ' The existing DataSet is emptied first, so tDb.Dataset must already exist. Rows_affected
        ' then receives the number of rows Fill added.
        tDb.Dataset.Clear()
        tDb.Rows_affected = tDb.Data_adapter.Fill(tDb.Dataset, tDb.Table_name)
        tDb.Cmd_str = Nothing
        tDb.Cmd.CommandText = Nothing
    End Sub

End Module
