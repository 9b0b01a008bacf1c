' Keeps the local memory database usable: it seeds the database files, builds the OLE DB
' connection for a database record, and creates tables in it. Database_instantiate checks the
' target file. If the file is missing it calls Memory_create, which runs
' uMemory_copy_from_progfiles and then Memory_instantiate. After that it picks a provider from the
' file extension and builds the connection and command objects. Database_table_create writes a
' CREATE TABLE statement into tDb.Cmd_str and passes tDb to Database_general. The shared uOp
' record carries results between these routines: each routine sets uOp.Success on exit, and the
' caller checks it, with uOp.Event_ non-empty, before resetting it to False.
Partial Module Database_common
    Public Const cDatabase_common_version As Date = #5/23/2021#


    ''' <summary>
    ''' tChanged is ByRef so the caller learns whether any seed file was copied during the check.
    ''' Its value is passed straight through to uMemory_copy_from_progfiles.
    ''' </summary>
    Public Sub Memory_create(ByRef tChanged As Boolean)
        Dim uLocals As New udtLocals

        uLocals.Subr = "Memory create"
        uLocals.Status = "Initiation"
        Log_write(uLocals, , )

        frmMain.Statuslabel1_set(uLocals.Subr & ".", False)

        ' Null means "not yet decided". Success only becomes True_ at the final evaluation, after
        ' both steps have reported.
        uLocals.Success = udtBoolean_extended.Null
        uMemory.Success = False

        ' One progress step is reserved for this check. The copy routine reserves three more of
        ' its own.
        uApp.Progressbar_steps_total += 1
        frmMain.txtDiagnostic_result_append(uLocals.Subr & ": check memory.")

        ' *******************************************************************
        ' Copy uMemory from the resources folder
        uLocals.Action = "uMemory copy from progfiles"
        uMemory_copy_from_progfiles(tChanged)
        uOp.Subr = uLocals.Subr
        ' The callee's outcome is read from the shared uOp. An empty uOp.Event_ counts as failure
        ' just like uOp.Success = False.
        If uOp.Event_ = "" Or Not uOp.Success Then

            System.Diagnostics.Debugger.Break()
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        Else

            ' uOp.Success is reset after reading it, so a stale True cannot be mistaken for the
            ' outcome of Memory_instantiate.
            uOp.Success = False

            ' *******************************************************************
            ' Read uMemory
            uLocals.Action = "Memory instantiate"
            Memory_instantiate()
            uOp.Subr = uLocals.Subr
            If uOp.Event_ = "" Or Not uOp.Success Then

                System.Diagnostics.Debugger.Break()
                uLocals.Error_count += 1
                uLocals.Status = "Failed"
                uLocals.Success = udtBoolean_extended.False_
            Else

                uOp.Success = False
            End If

        End If

        ' Failures are also counted in the shared uError.Count. Once either counter reaches
        ' udtError.Infinite_loop_limit, Infinite_loop is called to stop repeated retries.
        If uLocals.Error_count <> 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Or uOp.Event_ = "" Then

            System.Diagnostics.Debugger.Break()
            uLocals.Success = udtBoolean_extended.False_
            uError.Count += 1

            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then

                Infinite_loop(uLocals)
            End If
        End If

        ' The final verdict also fails on a pending uError.Number or any termination request, even
        ' if both steps themselves succeeded.
        If uLocals.Error_count > 0 _
        Or uLocals.Status = "Cancelled" _
        Or uLocals.Status = "Failed" _
        Or uLocals.Success = udtBoolean_extended.False_ _
        Or uOp.Event_ = "" _
        Or uError.Number <> 0 _
        Or uApp.Terminating > 0 Then

            uLocals.Success = udtBoolean_extended.False_
            ' The failure note is suppressed during initialisation. The success note is always
            ' written.
            If Not uApp.Initialising Then frmMain.txtDiagnostic_result_append(uLocals.Subr & " check failed.")
        Else
            uLocals.Success = udtBoolean_extended.True_
            frmMain.txtDiagnostic_result_append(uLocals.Subr & " check completion." & vbNewLine)
        End If

        uOp.Called_from = ""

        If uLocals.Success <> udtBoolean_extended.False_ Then

            uLocals.Status = "Completion"
        End If

        Log_write(uLocals, , )
        frmMain.ToolStripProgressBar1_set(True)

        uOp.Subr = ""

        ' uLocals.Success is tri-state, but the caller only sees a Boolean in uOp.Success, so Null
        ' is reported as False.
        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub

    ''' <summary>
    ''' Makes sure the memory database exists in the profile folder, copying a seed file if needed.
    ''' On development or testing machines it first restores the password and no-password seed
    ''' copies in Resources_path from the shared development folder. On a testing machine that
    ''' folder lives under My_dox instead. Only the final copy into Profile_path is treated as
    ''' critical.
    ''' </summary>
    Private Sub uMemory_copy_from_progfiles(ByRef tChanged As Boolean)
        Dim uFile As New udtFile
        Dim uLocals As New udtLocals

        uLocals.Subr = "uMemory copy from progfiles"
        uOp.Called_from = uLocals.Subr

        uApp.Progressbar_steps_total += 3

        uLocals.Action = "Main start"
        ' The seed restoring block runs only on development or testing machines. Other machines go
        ' straight to the profile copy below.
        If uMachine.Development_machine Or _
        uMachine.Testing_machine Then

            uFile.File_name = "LIS_memory_populated_password.mdb"
            uFile.File_full_name = uLIS.Resources_path & "\" & uFile.File_name
            uLocals.Action = "Check exists 1, " & uFile.File_full_name
            ' Dir returns an empty string when the file is absent, so this branch runs only when
            ' the password seed is missing locally.
            If Dir(uFile.File_full_name, FileAttribute.Normal) = "" Then

                uFile.Copy_source = uLIS.Development_path & "\Dept 11A-2, Application development\0 Programme files shared\Resources\" & uFile.File_name
                If uMachine.Testing_machine Then uFile.Copy_source = uUser.My_dox & "\Dept 11A-2, Application development\0 Programme files shared\Resources\" & uFile.File_name
                If Dir(uFile.Copy_source, FileAttribute.Normal) = "" Then

                    Debugger.Break()
                Else

                    uFile.Copy_destination = uLIS.Resources_path & "\" & uFile.File_name

                    uLocals.Action = "Copy LIS_memory_populated_password from " & uFile.Copy_source & " to " & uFile.Copy_destination
                    If Dir(uFile.File_full_name, FileAttribute.Normal) = "" Then

                        Try
                            FileCopy(uFile.Copy_source, uFile.Copy_destination)

                            tChanged = True
                            uLocals.Success = udtBoolean_extended.True_
                        Catch ex As Exception

                            Debugger.Break()

                            uLocals.Error_description = ex.Message

                            uError.Message = uFile.File_name & " could not be copied from" & vbNewLine
                            uError.Message &= uLIS.Development_path & "\Dept 11A-2, Application development\0 Programme files shared\Resources to" & vbNewLine
                            uError.Message &= uLIS.Resources_path & "." & vbNewLine
                            ' A failed seed copy only shows an information dialogue and does not
                            ' add to the error count.
                            uError.Message &= "This is a non-critical error."
                            uDialogue.Dialogue_result = Msgbox_LIS(uError.Message, udtAlert_types.Information, udtDialogue_types.Okay_only, frmMain.tabControl_main, udtDialogue_position.Top_left)

                            ' The failure becomes fatal only when the memory database itself is
                            ' also missing. Then Terminating is raised and the jump below goes to
                            ' Err_.
                            If Dir(uMemory.Database, FileAttribute.Normal) = "" Then

                                uApp.Terminating += 1
                            End If
                        End Try
                    End If
                End If
            Else

                uLocals.Continue_ = True
                uLocals.Success = udtBoolean_extended.True_
            End If

            Log_write(uLocals, , )
            frmMain.ToolStripProgressBar1_set(True)

            ' uFile is reused for the next file, so its paths are cleared to stop one check
            ' picking up the previous file's values.
            uFile.Copy_source = ""
            uFile.Copy_destination = ""
            uFile.File_name = ""
            uFile.File_full_name = ""

            ' Raising Terminating skips the no-password seed and the profile copy.
            If uApp.Terminating > 0 Then GoTo Err_

            ' No password
            uLocals.Success = udtBoolean_extended.Null
            uFile.File_name = "LIS_memory_populated_no_password.mdb"
            uFile.File_full_name = uLIS.Resources_path & "\" & uFile.File_name
            uLocals.Action = "Check exists 2, " & uFile.File_full_name
            If Dir(uFile.File_full_name, FileAttribute.Normal) = "" Then

                uFile.Copy_source = uLIS.Development_path & "\Dept 11A-2, Application development\0 Programme files shared\Resources\" & uFile.File_name
                If uMachine.Testing_machine Then uFile.Copy_source = uUser.My_dox & "\Dept 11A-2, Application development\0 Programme files shared\Resources\" & uFile.File_name
                ' Unlike the password seed, a missing no-password source is counted as an error
                ' and aborts to Err_.
                If Dir(uFile.Copy_source, FileAttribute.Normal) = "" Then

                    Debugger.Break()
                    uLocals.Error_count += 1
                    uLocals.Success = udtBoolean_extended.False_
                    GoTo Err_
                Else

                    uFile.Copy_destination = uLIS.Resources_path & "\" & uFile.File_name

                    uLocals.Action = "Copy LIS_memory_populated_no_password from " & uFile.Copy_source & " to " & uFile.Copy_destination
                    If Dir(uFile.File_full_name, FileAttribute.Normal) = "" Then

                        Try
                            FileCopy(uFile.Copy_source, uFile.Copy_destination)

                            tChanged = True
                            uLocals.Success = udtBoolean_extended.True_
                        Catch ex As Exception

                            Debugger.Break()

                            uLocals.Error_description = ex.Message

                            uError.Message = uFile.File_name & " could not be copied from" & vbNewLine
                            uError.Message &= uLIS.Development_path & "\Dept 11A-2, Application development\0 Programme files shared\Resources to" & vbNewLine
                            uError.Message &= uLIS.Resources_path & "." & vbNewLine
                            uError.Message &= "This is a non-critical error."
                            uDialogue.Dialogue_result = Msgbox_LIS(uError.Message, udtAlert_types.Information, udtDialogue_types.Okay_only, frmMain.tabControl_main, udtDialogue_position.Top_left)
                        End Try
                    End If
                End If
            Else

                uLocals.Continue_ = True
                uLocals.Success = udtBoolean_extended.True_
            End If

            Log_write(uLocals, , )
            frmMain.ToolStripProgressBar1_set(True)

            uFile.Copy_source = ""
            uFile.Copy_destination = ""
            uFile.File_name = ""
            uFile.File_full_name = ""
        End If

        ' *****************************************************************************
        uLocals.Success = udtBoolean_extended.Null
        ' The profile copy is the one the program uses. If it already exists nothing is copied and
        ' the step counts as success.
        uFile.File_full_name = uLIS.Profile_path & "\LIS_memory.mdb"
        uLocals.Action = "Check exists 3, " & uFile.File_full_name
        If Dir(uFile.File_full_name, FileAttribute.Normal) = "" Then

            uFile.Copy_source = uLIS.Resources_path & "\LIS_memory_populated_password.mdb"
            If uMachine.Development_machine Or _
            uMachine.Testing_machine Then

                uLocals.Action = "No password"
                ' With no My_dox path this jumps past Err_ and the final log straight to Exit_.
                ' uLocals.Success is still Null there, so uOp.Success ends False.
                If uUser.My_dox = "" Then GoTo Exit_

                ' On development or testing machines the profile copy prefers the no-password seed
                ' taken from My_dox.
                uFile.Copy_source = uUser.My_dox & "\Dept 11A-2, Application development\0 Programme files shared\Resources\LIS_memory_populated_no_password.mdb"
            End If

            ' If the preferred source is absent, it falls back to the password seed in
            ' Resources_path. uMemory.Use_password is then set so later connections add the
            ' database password.
            If Dir(uFile.Copy_source, FileAttribute.Normal) = "" Then

                ' Password
                uFile.Copy_source = uLIS.Resources_path & "\LIS_memory_populated_password.mdb"
                uMemory.Use_password = True
            End If

            ' Both candidates missing is a hard failure, because there is nothing to copy into the
            ' profile.
            If Dir(uFile.Copy_source, FileAttribute.Normal) = "" Then

                Debugger.Break()
                uLocals.Error_count += 1
                uLocals.Success = udtBoolean_extended.False_
                GoTo Err_
            Else

                uFile.Copy_destination = uLIS.Profile_path & "\LIS_memory.mdb"

                uLocals.Action = "Copy LIS_memory_populated from " & uFile.Copy_source & " to " & uFile.Copy_destination
                Try
                    FileCopy(uFile.Copy_source, uFile.Copy_destination)

                    tChanged = True
                    uLocals.Success = udtBoolean_extended.True_
                Catch ex As Exception

                    uError.Description = ex.Message

                    Debugger.Break()
                    uLocals.Error_description = ex.Message
                    uLocals.Error_count += 1
                    uLocals.Success = udtBoolean_extended.False_
                    GoTo Err_
                End Try
            End If
        Else

            uLocals.Continue_ = True
            uLocals.Success = udtBoolean_extended.True_
        End If

        Log_write(uLocals, , )
        uLocals.Action = ""


' Err_ is reached both by the jumps above and by falling through after a normal run. Both paths
' share the same final evaluation.
Err_:
        uLocals.Error_number = Err.Number

        ' An empty Err.Description does not overwrite a message already captured from a caught
        ' exception.
        If Err.Description <> "" Then uLocals.Error_description = Err.Description

        uLocals.Error_source = Err.Source
        If Err.Number <> 0 Or uApp.Terminating > 0 Then

            Debugger.Break()
            uLocals.Error_count += 1
            uLocals.Success = udtBoolean_extended.False_

            uError.Count += 1

            If uLocals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then

                Infinite_loop(uLocals)
            End If

            ' The error dialogue is shown only while the program is not terminating.
            If uApp.Terminating = 0 Then

                Debugger.Break()
                Error_display(uLocals)
            End If
        End If
        frmMain.ToolStripProgressBar1_set(True)

        uFile.Copy_source = ""
        uFile.Copy_destination = ""
        uFile.File_name = ""
        uFile.File_full_name = ""

        ' Status is never set to Cancelled or Failed earlier in this sub, so this normally yields
        ' Completion.
        If uLocals.Status = "Cancelled" _
        Or uLocals.Status = "Failed" Then

            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        Else

            uLocals.Status = "Completion"
        End If

        If uLocals.Error_count > 0 _
        Or uLocals.Status = "Cancelled" _
        Or uLocals.Status = "Failed" _
        Or uLocals.Success = udtBoolean_extended.False_ _
        Or uOp.Event_ = "" _
        Or uError.Number <> 0 _
        Or uApp.Terminating > 0 Then

            uLocals.Success = udtBoolean_extended.False_
        Else

            uLocals.Success = udtBoolean_extended.True_
        End If

        Log_write(uLocals, , )

Exit_:
        uOp.Subr = ""

        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub

    ''' <summary>
    ''' Builds the CREATE TABLE statement from the 1-based Name_ and Type_ arrays and runs it with
    ''' Database_general. For example, table Log with Length 2, Name_ = {Id, Text} and Type_ =
    ''' {COUNTER, TEXT(50)} gives CREATE TABLE Log ([Id] COUNTER NOT NULL PRIMARY KEY, [Text]
    ''' TEXT(50)), with a vbCr after each opening and each comma.
    ''' </summary>
    Public Sub Database_table_create(ByRef tDb As udtDatabase_oledb, ByVal tTable_def As udtMemory_Fields)
        Dim uLocals As New udtLocals

        uLocals.Subr = "Create table " & tTable_def.Table

        tDb.Table_name = tTable_def.Table

        uOp.Subr = uLocals.Subr

        uLocals.Action = "Main start"
        ' The "First run" marker is kept so later steps can still tell they are part of the first
        ' run.
        If uOp.Called_from <> "First run" Then uOp.Called_from = uLocals.Subr

        uLocals.Action = "Create table"

        tDb.Cmd_str = "CREATE TABLE " & tDb.Table_name & " (" & vbCr
        For rCount As Integer = 1 To tTable_def.Length

            ' Column names are bracketed, so names with spaces or reserved words still parse.
            tDb.Cmd_str = tDb.Cmd_str & "[" & tTable_def.Name_(rCount) & "] " & tTable_def.Type_(rCount)
            ' Only a column named exactly Id becomes the primary key. Any other column name gets
            ' no key.
            If tTable_def.Name_(rCount) = "Id" Then

                tDb.Cmd_str &= " NOT NULL PRIMARY KEY"
            End If

            If rCount = tTable_def.Length Then

                tDb.Cmd_str &= ")"
            Else

                tDb.Cmd_str &= ", " & vbCr
            End If
        Next

        Database_general(tDb)

        If Not uOp.Success Then

            ' A failure whose uOp.Result contains "already exists." is tolerated. Creating an
            ' existing table is therefore harmless.
            If InStr(uOp.Result, "already exists.") = 0 Then

                Debugger.Break()
                uLocals.Error_count += 1
                uLocals.Status = "Failed"
                uLocals.Success = udtBoolean_extended.False_
            End If
        End If

        uOp.Success = False

        ' Upgrade_counter rises on every attempt, whether it succeeded or failed.
        tDb.Upgrade_counter += 1

        If uLocals.Error_count > 0 _
        Or uLocals.Status = "Cancelled" _
        Or uLocals.Status = "Failed" _
        Or uLocals.Success = udtBoolean_extended.False_ _
        Or uOp.Event_ = "" _
        Or uError.Number <> 0 _
        Or uApp.Terminating > 0 Then

            uLocals.Success = udtBoolean_extended.False_

            frmMain.txtDiagnostic_result_append(uLocals.Subr & " failed.")
        Else

            uLocals.Success = udtBoolean_extended.True_

            frmMain.txtDiagnostic_result_append(uLocals.Subr & " completion." & vbNewLine)
        End If

        Log_write(uLocals, , )

        uOp.Subr = uLocals.Subr

        uOp.Called_from = ""
        uOp.Subr = ""

        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False

            frmMain.Statuslabel1_failed(uLocals.Subr)
        End If

    End Sub

    ''' <summary>
    ''' Fills tDb with a connection string, an OleDbConnection and a text OleDbCommand for the file
    ''' in tDb.Database. The connection is created here but not opened. If the file is missing it is
    ''' recreated first with Memory_create.
    ''' </summary>
    Public Sub Database_instantiate(ByRef tDb As udtDatabase_oledb)
        Dim uFile As New udtFile
        Dim uLocals As New udtLocals

        uLocals.Subr = "Database instantiate"
        uLocals.Status = "Initiation"

        ' Logging is skipped when the caller is "Log write memory". The same check at Exit_ also
        ' leaves uOp.Success untouched before the final assignment.
        If uOp.Called_from = "Log write memory" Then

        Else

            uFile.File_full_name = tDb.Database

            Log_write(uLocals, , )

            uFile.File_full_name = tDb.Database

        End If
        uLocals.Status = ""

        uOp.Success = False

        uLocals.Action = "Main start"
        ' An empty database path is an error. It plays an alert sound and fails.
        If tDb.Database = "" Then

            Sound_alert(False)

            Debugger.Break()
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
            GoTo Exit_
        End If

        ' "Off" leaves without counting an error. uLocals.Success stays Null, so the caller still
        ' sees uOp.Success = False.
        If tDb.Database = "Off" Then

            Debugger.Break()
            GoTo Exit_
        End If

        uLocals.Action = "Instantiate database " & tDb.Database
        ' A missing database file triggers Memory_create. Its uOp outcome must be checked and
        ' reset before uOp is reused below.
        If Dir(tDb.Database, FileAttribute.Normal) = "" Then

            Dim dTacker As Boolean

            Debugger.Break()
            dTacker = False
            Memory_create(dTacker)
            If uOp.Event_ = "" _
            Or Not uOp.Success _
            Or uApp.Terminating > 0 Then
                Debugger.Break()
                uLocals.Error_count += 1
                uLocals.Status = "Failed"
                uLocals.Success = udtBoolean_extended.False_
                GoTo Exit_
            Else

                uOp.Success = False
            End If
        End If

        tDb.Indent = Space(8)

        uLocals.Action = "Set tDb.Conn_str"
        ' The provider is chosen from the case-insensitive extension. For example,
        ' C:\Data\LIS_memory.MDB gives ".mdb", so Jet 4.0 and Database_version 11 are used. Any
        ' extension other than .mdb or .accdb fails.
        If LCase(Right(tDb.Database, 4)) = ".mdb" Then  ' Microsoft.Jet.OLEDB.4.0

            tDb.Database_version = 11    ' 2003

            tDb.Conn_str = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & tDb.Database
        ElseIf LCase(Right(tDb.Database, 6)) = ".accdb" Then  ' Microsoft.ACE.OLEDB.12.0

            tDb.Conn_str = "Provider=Microsoft.ACE.OLEDB.12.0; Data Source=" & tDb.Database
            tDb.Database_version = 12    ' 2007
        Else

            Debugger.Break()
            uLocals.Error_count += 1
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
            GoTo Exit_
        End If

        uLocals.Action = "Set tDb.Use_password"
        ' A file name containing "password" turns the password on, unless it contains
        ' "no_password". So LIS_memory_populated_no_password.mdb does not set it here.
        If InStr(tDb.Database, "password") > 0 Then

            If InStr(tDb.Database, "no_password") = 0 Then

                tDb.Use_password = True
            End If
        End If

        If Not uMachine.Development_machine Then tDb.Use_password = True
        If Not uMachine.Testing_machine Then tDb.Use_password = True

        If Not uLIS.Dev Then tDb.Use_password = True

        ' When a password is needed, it is appended to the connection string as the Jet
        ' OLEDB:Database Password property, using the value returned by clsEncrypt.Encrypt_LIS_fn.
        If tDb.Use_password Then

            tDb.Conn_str &= ";Jet OLEDB:Database Password=" & clsEncrypt.Encrypt_LIS_fn()
        End If

        uLocals.Action = "Set tDb.Conn"
        tDb.Conn = New Data.OleDb.OleDbConnection(tDb.Conn_str)

        uLocals.Action = "Set tDb.Cmd"
        tDb.Cmd = New OleDb.OleDbCommand

        uLocals.Action = "Set tDb.Cmd.Connection"
        ' The command is bound to the new connection, so callers only need to set its command
        ' text.
        tDb.Cmd.Connection = tDb.Conn

        uLocals.Action = "Set tDb.Cmd.CommandType"
        tDb.Cmd.CommandType = CommandType.Text      ' Specifies a SQL text command.

        ' ****************************************************************************************************************

        tDb.Success = True

        uLocals.Success = udtBoolean_extended.True_

Exit_:
        ' An empty uOp.Event_ counts as failure even if every step above succeeded.
        If uOp.Event_ = "" Or uLocals.Error_count <> 0 Then

            Debugger.Break()
            uLocals.Success = udtBoolean_extended.False_
        End If

        If uLocals.Status <> "Cancelled" And uLocals.Status <> "Failed" Then uLocals.Status = "Completion"

        If uOp.Called_from <> "Log write memory" Then

            Log_write(uLocals, , )

            uOp.Success = False
        End If

        tDb.Success = False
        uFile.File_full_name = ""

        uOp.Subr = ""

        If uLocals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub

End Module
