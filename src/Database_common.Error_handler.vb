' Inspects and prepares OLE DB command text and turns provider error messages into a next step for
' the caller. One routine cuts the table name out of tDb.Cmd_str according to the statement word
' and checks it against tDb.Table_name. Another rewrites tDb.Cmd_str in place before it runs. The
' error handler reads the caller's error number and description and writes an Action ("Retry",
' "Upgrade", "Create", "Continue" or empty), and sometimes tDb.Upgrade_table, for the caller to
' act on. Every routine reports its outcome through the shared uOp.Success, and the handler also
' reads and updates uError, uApp.Terminating and uMemory.
Partial Module Database_common
    Private Function Database_general_detect_table_fn(ByVal tDb As udtDatabase_oledb, ByRef tTable_name As String, ByRef tStatement As String) As Boolean

        ' uLocals starts as an empty record, so the function returns True and uOp.Success becomes
        ' True only on the one path that sets True_.
        Dim uLocals As udtLocals = Nothing
        Dim Blank As Short = 0
        Dim tString As Short = 0

        With uOp
            ' uOp.Subr names this routine while it runs and is cleared again at Make_exit.
            .Subr = "Database general detect table"
        End With
        uLocals.Action = "Determine table name"

        Blank = 0

        ' Every statement is taken from the caller's tStatement, the command's first word, so a
        ' value such as 'Preference insert first' in a SELECT does not make it an INSERT. INSERT,
        ' CREATE and ALTER then overwrite tStatement with their longer forms.
        If UCase(tStatement) = "INSERT" Then
            ' tStatement is ByRef, so the caller gets back the longer form.
            tStatement = "INSERT INTO"
            ' The search ignores case. For "INSERT INTO Orders VALUES (1)", INTO is found at 8,
            ' Mid gives "INTO Orders VALUES (1)", the Replace leaves "Orders VALUES (1)", and the
            ' cut at the first space below leaves "Orders".
            Blank = InStr(tDb.Cmd_str, "INTO", CompareMethod.Text)
            tTable_name = Mid(tDb.Cmd_str, Blank)
            ' Replace is case-sensitive here, so only the all-lower and all-upper keyword forms
            ' are removed.
            tTable_name = Replace(tTable_name, "into ", "")
            tTable_name = Replace(tTable_name, "INTO ", "")
        ElseIf UCase(tStatement) = "SELECT" Then
            ' For "SELECT * FROM [Orders] WHERE Id=1", the text from FROM becomes "[Orders] WHERE
            ' Id=1", then "[Orders]" after the space cut, then "Orders" once the brackets are
            ' stripped.
            Blank = InStr(tDb.Cmd_str, "FROM", CompareMethod.Text)
            tTable_name = Mid(tDb.Cmd_str, Blank)
            tTable_name = Replace(tTable_name, "from ", "")
            tTable_name = Replace(tTable_name, "FROM ", "")
        ElseIf UCase(tStatement) = "CREATE" Then
            tStatement = "CREATE"
            Blank = InStr(tDb.Cmd_str, "CREATE TABLE", CompareMethod.Text)
            tTable_name = Mid(tDb.Cmd_str, Blank)
            tTable_name = Replace(tTable_name, "create table ", "")
            tTable_name = Replace(tTable_name, "CREATE TABLE ", "")
        ElseIf UCase(tStatement) = "UPDATE" Then
            Blank = InStr(tDb.Cmd_str, "UPDATE", CompareMethod.Text)
            tTable_name = Mid(tDb.Cmd_str, Blank)
            tTable_name = Replace(tTable_name, "update ", "")
            tTable_name = Replace(tTable_name, "UPDATE ", "")
        ElseIf UCase(tStatement) = "DELETE" Then
            Blank = InStr(tDb.Cmd_str, "DELETE", CompareMethod.Text)
            tTable_name = Mid(tDb.Cmd_str, Blank)
            ' The search starts at DELETE, but the removed prefix includes FROM, so the table name
            ' follows "DELETE FROM ".
            tTable_name = Replace(tTable_name, "delete from ", "")
            tTable_name = Replace(tTable_name, "DELETE FROM ", "")
        ElseIf UCase(tStatement) = "ALTER" Then
            tStatement = "ALTER TABLE"
            Blank = InStr(tDb.Cmd_str, "ALTER TABLE", CompareMethod.Text)
            tTable_name = Mid(tDb.Cmd_str, Blank)
            tTable_name = Replace(tTable_name, "alter table ", "")
            tTable_name = Replace(tTable_name, "ALTER TABLE ", "")
        ElseIf UCase(tStatement) = "PROCEDURE" Then
            ' PROCEDURE and any unrecognised word leave tTable_name unchanged and jump to
            ' Make_exit, so uOp.Success ends False.
            Stop
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
            GoTo Make_exit
        Else
            Stop
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
            GoTo Make_exit
        End If
        ' An empty result fails without setting Success, so the function returns False.
        If tTable_name = "" Then
            Stop
            uLocals.Status = "Failed"
        Else
            ' Blank and tString are reused here as the positions of the first space and the first
            ' opening parenthesis.
            Blank = InStr(tTable_name, " ")
            tString = InStr(tTable_name, "(")
            If UCase(tStatement) = "INSERT INTO" And Blank > tString Then
                If Blank < tString Then
                    Stop
                    uLocals.Error_count += 1
                    uLocals.Status = "Failed"
                    uLocals.Success = udtBoolean_extended.False_
                    GoTo Make_exit
                End If
            End If
            ' Keeping only the text before the first space drops everything after the table name.
            If Blank > 0 Then tTable_name = Mid(tTable_name, 1, Blank - 1)
            ' A carriage return also ends the name, which covers commands split over lines.
            Blank = InStr(tTable_name, vbCr, CompareMethod.Text)
            If Blank > 0 Then
                tTable_name = Mid(tTable_name, 1, Blank - 1)
            End If
            ' Square brackets and opening parentheses are removed so that a quoted or directly
            ' followed name compares as a plain name.
            tTable_name = Replace(tTable_name, "[", "")
            tTable_name = Replace(tTable_name, "]", "")
            tTable_name = Replace(tTable_name, "(", "")

            ' The comparison ignores case. "orders" against a tDb.Table_name of "Orders" counts as
            ' a match and returns True.
            If UCase(tDb.Table_name) <> UCase(tTable_name) Then
                Stop
                uLocals.Status = "Failed"
                tDb.Table_name = tTable_name
            Else
                Database_general_detect_table_fn = True
                uLocals.Success = udtBoolean_extended.True_
            End If
        End If

Make_exit:
        With uOp
            .Subr = ""
            ' uOp.Success copies the local outcome, so callers can read either the return value or
            ' uOp.
            If uLocals.Success = udtBoolean_extended.True_ Then .Success = True Else .Success = False
        End With
    End Function
    Public Sub Sql_conditioning(ByRef tDb As udtDatabase_oledb, ByVal tStatement As String)

        Dim uLocals As udtLocals = Nothing

        ' An empty command sounds an alert and sets only Status. Success is never marked False_ on
        ' this path, so it still ends as success at Make_exit.
        If tDb.Cmd_str = "" Then
            Sound_alert(False)
            Stop
            uLocals.Status = "Failed"
        Else
            ' A double quote is flagged unless the command contains "format" in any case or the
            ' record says speech marks are required.
            If InStr(LCase(tDb.Cmd_str), "format") = 0 And InStr(tDb.Cmd_str, Chr(34)) > 0 And tDb.Speech_marks_required = False Then
                Stop
                uLocals.Error_count += 1
                uLocals.Status = "Failed"
                uLocals.Success = udtBoolean_extended.False_
                ' Continue_ is never set in this routine, so it keeps its default False and the
                ' jump to Make_exit always follows a failure.
                If uLocals.Continue_ = False Then
                    GoTo Make_exit
                End If
            End If

            ' These tests are case-sensitive and the first match wins. "INSERT INTO t SELECT ..."
            ' takes the INSERT INTO branch, and empty branches leave the command unchanged.
            If InStr(tDb.Cmd_str, "ALTER TABLE") > 0 Then
            ElseIf InStr(tDb.Cmd_str, "CREATE") > 0 Then
            ElseIf InStr(tDb.Cmd_str, "DELETE") > 0 Then
            ElseIf InStr(tDb.Cmd_str, "INSERT INTO") > 0 Then
                If InStr(tDb.Cmd_str, "%") <> 0 Then
                    ' Each % in an INSERT becomes the literal text quote, ampersand, Chr(37),
                    ' ampersand, quote.
                    tDb.Cmd_str = Replace(tDb.Cmd_str, "%", "' & Chr(37) & '")
                End If
            ElseIf InStr(tDb.Cmd_str, "MODIFY COLUMN") > 0 Then
                ' Any command containing ALTER TABLE was caught by the first branch, so this
                ' rewrite only affects commands without it.
                tDb.Cmd_str = Replace(tDb.Cmd_str, "MODIFY COLUMN", "ALTER TABLE")
            ElseIf InStr(tDb.Cmd_str, "SELECT") > 0 Then
            ElseIf InStr(tDb.Cmd_str, "SHOW") > 0 Then
                ' SHOW only sets a message. The command is left as is and the routine still
                ' reports success.
                uError.Message = "Command 'SHOW' is not understood in an Access database."
            ElseIf InStr(tDb.Cmd_str, "UPDATE") > 0 Then
                ' " LIKE " is matched in any case. Every * in the command is then turned into %,
                ' not only those in the pattern.
                If InStr(UCase(tDb.Cmd_str), " LIKE ") > 0 Then
                    tDb.Cmd_str = Replace(tDb.Cmd_str, "*", "%")
                End If
            Else
                ' A command with none of the listed keywords is counted as a failure.
                uLocals.Error_description = "Sql command has not been properly formed."
                uLocals.Error_count += 1
                uLocals.Status = "Failed"
                uLocals.Success = udtBoolean_extended.False_
                If uLocals.Continue_ = False Then
                    GoTo Make_exit
                End If
            End If
        End If
Make_exit:
        ' Any path that did not mark failure is promoted to success.
        If uLocals.Success <> udtBoolean_extended.False_ Then
            uLocals.Success = udtBoolean_extended.True_
        End If

        With uOp
            If uLocals.Success = udtBoolean_extended.True_ Then .Success = True Else .Success = False
        End With
    End Sub
    ''' <summary>
    ''' tLocals_external is the failing routine's record. Its Error_number and Error_description
    ''' choose the branch, and its Action tells that routine what to do next.
    ''' </summary>
    Public Sub Database_error_handler(ByRef tLocals_external As udtLocals, ByRef tDb As udtDatabase_oledb)
        '    Asynchronous processing could cause this error handler to pick up the next/another error, not the one
        '     being processed.

        Dim uLocals As udtLocals = Nothing

        With uLocals
            .Subr = "Database error handler"
            .Action = ""
        End With

        ' The description is copied onto tDb so that it travels with the database record.
        tDb.Error_ = tLocals_external.Error_description

        ' Action is cleared first, so any branch that sets nothing leaves the caller with no next
        ' step.
        tLocals_external.Action = ""
        uError.Last_error_sub = tLocals_external.Subr
        ' Execution pauses in the debugger unless diagnostics are running or the caller's name
        ' contains "Data fix".
        If uOp.Diagnostics.In_progress = False And InStr(uOp.Called_from, "Data fix") = 0 Then
            Stop
        End If

        ' Within case 5, descriptions are tested in order, some by equality and some by substring,
        ' and the first match decides the action.
        Select Case tLocals_external.Error_number
            Case 0
                Stop
                tLocals_external.Action = "Retry"
            Case 5
                ' An "already exists" error is cleared and treated as harmless, so the caller
                ' continues.
                If InStr(tLocals_external.Error_description, "already exists") > 0 Then
                    uLocals.Msg = tLocals_external.Error_description
                    Error_clear(uLocals, False)
                    tLocals_external.Action = "Continue"
                ElseIf tLocals_external.Error_description = "Cannot find table or constraint." Then
                    ' Upgrade_table names the table the caller should upgrade before trying again.
                    tDb.Upgrade_table = tDb.Table_name
                    tLocals_external.Action = "Upgrade"
                ElseIf InStr(tLocals_external.Error_description, "Could not find file") > 0 And InStr(tLocals_external.Error_description, UCase(Left("Information_Schema.Columns", InStr("Information_Schema.Columns", ".") - 1))) Then
                    Stop
                ElseIf InStr(tLocals_external.Error_description, "Could not find output table") > 0 Then
                    tDb.Upgrade_table = tDb.Table_name
                    tLocals_external.Action = "Upgrade"
                ElseIf tLocals_external.Error_description = "Could not update; currently locked." Then
                    Stop
                    tLocals_external.Action = "Retry"
                ElseIf InStr(tLocals_external.Error_description, "Data type mismatch in criteria expression.") > 0 Then
                    Stop
                    uApp.Terminating += 1
                ElseIf InStr(tLocals_external.Error_description, "does not belong to table") > 0 Then
                    Stop
                    tDb.Upgrade_table = tDb.Table_name
                    Database_diagnostic_level_05(tDb)
                    With uOp
                        .Subr = uLocals.Subr
                        If .Event_ = "" Or .Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                            Stop
                            uLocals.Error_count += 1
                            uLocals.Status = "Failed"
                            uLocals.Success = udtBoolean_extended.False_
                        Else
                            uLocals.Success = udtBoolean_extended.True_
                            tLocals_external.Action = "Retry"
                        End If
                    End With
                ElseIf InStr(tLocals_external.Error_description, "ERROR [08001] Client unable to establish connection") > 0 Then
                    Stop
                    Error_display(uLocals)
                ElseIf InStr(tLocals_external.Error_description, "is already opened exclusively by another user") > 0 Then
                    ' Values up to 2 allow a retry and add one. Starting from 0, the retries
                    ' happen at 0, 1 and 2, and the fourth call shows the message. Attempt is not
                    ' reset here.
                    If tDb.Attempt <= 2 Then
                        tDb.Attempt += 1
                        tLocals_external.Action = "Retry"
                    Else
                        uError.Message = "Please close the memory database."
                        Msgbox_LIS_top(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, uOp.Subr)
                    End If
                ElseIf InStr(tLocals_external.Error_description, "is exclusively locked by user ") > 0 Then
                    uError.Message = "Exclusive access denied."
                    ' In debug mode the caller retries. Otherwise Action stays empty and the
                    ' terminating count rises.
                    If uApp.Debug = True Then
                        tLocals_external.Action = "Retry"
                    Else
                        tLocals_external.Action = ""
                        Stop
                        uApp.Terminating += 1
                        Error_display(uLocals)
                    End If
                ElseIf InStr(tLocals_external.Error_description, "No value given for one or more required parameters.") > 0 Then
                    ' During a field rename, a missing parameter counts as success and no table is
                    ' marked for upgrade.
                    If uOp.Called_from = "Data fix field rename" Then
                        tDb.Upgrade_table = ""
                        uLocals.Success = udtBoolean_extended.True_
                    Else
                        tDb.Upgrade_table = tDb.Table_name
                        tLocals_external.Action = "Upgrade"
                        Stop
                        Database_diagnostic_level_05(tDb)
                        If Not uOp.Success Then uLocals.Success = udtBoolean_extended.False_
                    End If
                ElseIf InStr(tLocals_external.Error_description, "Not a valid password.") > 0 Then
                    ' The password flag is set both globally and on this record, so the retry and
                    ' later connections use it.
                    uMemory.Use_password = True
                    tDb.Use_password = True
                    tLocals_external.Action = "Retry"
                ElseIf tLocals_external.Error_description = "Operation must use an updateable query." Then
                    frmMain.txtDiagnostic_result_append("Access denied. Skipping this database." & vbCrLf & vbCrLf)
                    tLocals_external.Action = "Retry"
                    uLocals.Status = "Failed"
                    ' Only a failure on the memory database is counted as an error. Any other
                    ' database is reported as skipped and its error is cleared.
                    If tDb.Database = uMemory.Database Then
                        Stop
                        uLocals.Error_count += 1
                        uLocals.Status = "Failed"
                        uLocals.Success = udtBoolean_extended.False_
                    Else
                        Error_clear(uLocals, False)
                    End If
                ElseIf InStr(tLocals_external.Error_description, "Syntax error (missing operator) in query expression ") > 0 Then
                    Stop
                    Error_display(uLocals)
                ElseIf InStr(tLocals_external.Error_description, "Syntax error in date in query expression") > 0 Then
                    Stop
                ElseIf InStr(tLocals_external.Error_description, "Syntax error in field definition.") > 0 Then
                    Stop
                ElseIf InStr(tLocals_external.Error_description, "Syntax error in number in query expression") > 0 Then
                    Stop
                ElseIf InStr(tLocals_external.Error_description, "The database engine could not lock table") > 0 Then
                    tLocals_external.Action = "Retry"
                ElseIf InStr(tLocals_external.Error_description, "The INSERT INTO statement contains the following unknown field name") > 0 Then
                    ' An existing "All" is kept so that a full upgrade is not narrowed to one
                    ' table.
                    If tDb.Upgrade_table = "All" Then
                    Else
                        tDb.Upgrade_table = tDb.Table_name
                    End If
                    tDb.Error_ = tLocals_external.Error_description
                    tLocals_external.Action = "Upgrade"
                    ' When called from that diagnostic step, the action stays Upgrade and no
                    ' diagnostic is run from here.
                    If uOp.Called_from = "Database diagnostic level 05, part 01" Then
                    Else
                        ' The connection is closed before the diagnostic runs.
                        If tDb.Conn.State = ConnectionState.Open Then tDb.Conn.Close()

                        Database_diagnostic_00(tDb)
                        With uOp
                            If .Event_ = "" Or .Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                                Stop
                                uLocals.Continue_ = False
                                uLocals.Error_count += 1
                                uLocals.Status = "Failed"
                                uLocals.Success = udtBoolean_extended.False_
                            Else
                                uOp.Success = False
                                tLocals_external.Action = "Retry"
                            End If
                        End With
                    End If
                ElseIf tLocals_external.Error_description = "The 'Microsoft.ACE.OLEDB.12.0' provider is not registered on the local machine." Then
                    ' Both provider-not-registered cases only build a message naming
                    ' gMemory.Database, and Action stays empty.
                    tDb.Error_ = "Access to the database " & gMemory.Database & " failed." & vbCrLf
                    tDb.Error_ = tDb.Error_ & tLocals_external.Error_description
                ElseIf tLocals_external.Error_description = "The 'Microsoft.Jet.OLEDB.4.0' provider is not registered on the local machine." Then
                    tDb.Error_ = "Access to the database " & gMemory.Database & " failed." & vbCrLf
                    tDb.Error_ = tDb.Error_ & tLocals_external.Error_description
                ElseIf InStr(tLocals_external.Error_description, "The Microsoft Jet database engine cannot find the input table or query") > 0 Then
                    tDb.Upgrade_table = tDb.Table_name
                    ' A missing input table gets "Create" rather than "Upgrade".
                    tLocals_external.Action = "Create"
                ElseIf InStr(tLocals_external.Error_description, "The table '") > 0 And InStr(tLocals_external.Error_description, "' is already opened exclusively by another user, or it is already open through the user interface and cannot be manipulated programmatically.") > 0 Then
                    Stop
                    uApp.Terminating += 1
                    Error_display(uLocals)
                ElseIf InStr(tLocals_external.Error_description, "There is no field named") > 0 Then
                    If uOp.Called_from = "Data fix field rename" Then
                        tDb.Upgrade_table = ""
                        uLocals.Success = udtBoolean_extended.True_
                    Else
                        tDb.Upgrade_table = tDb.Table_name
                        tLocals_external.Action = "Upgrade"
                    End If
                ElseIf InStr(tLocals_external.Error_description, "Unrecognized database format") > 0 Then
                    Stop
                Else
                    Stop
                    ' An empty description is retried. Any other unmatched description is
                    ' displayed, and Action stays empty.
                    If tLocals_external.Error_description = "" Then
                        tLocals_external.Action = "Retry"
                    Else
                        Error_display(uLocals)
                    End If
                End If
            Case 9
                Stop
                Select Case uLocals.Action
                    Case "Check memory db"
                        Resume Next
                    Case "Read"
                        uLocals.Msg = ""
                        Resume Next
                End Select
                Stop
                Error_display(uLocals)
            Case Else
                Stop
                Error_display(uLocals)
        End Select

        With uOp
            ' The outcome is failure if no event is set, any error was counted here, or
            ' termination has been requested. Otherwise any path that did not mark failure reports
            ' success.
            If .Event_ = "" Or uLocals.Error_count <> 0 Or uApp.Terminating > 0 Then
                Stop
                uLocals.Success = udtBoolean_extended.False_
            End If
            If uLocals.Success <> udtBoolean_extended.False_ Then .Success = True Else .Success = False
        End With
    End Sub
End Module
