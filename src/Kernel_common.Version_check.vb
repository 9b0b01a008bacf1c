' Checks that this build's shared modules are current before the program runs, and stops
' processing when errors repeat too often. Version_check returns early with success unless the
' machine is a development or testing machine. It first runs Version_check_sub_01, which moves the
' stored revision date forward and reloads Kernel data. On one designated machine it then fills
' mModule through Module_list_load and calls Version_check_sub_02 once per module to compare the
' template's version constant with this build's date for that file. State is shared through uOp,
' uError and uApp, and when the error counts reach udtError.Infinite_loop_limit, Infinite_loop
' logs the error, emails it, speaks a message and closes the main form.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.DirectoryServices.AccountManagement
Imports System.Management
Imports System.Runtime.InteropServices.Marshal
Imports System.Speech.Synthesis
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Devart.Data.SQLite
Imports SHDocVw

Partial Module Kernel_common

#Region "Declarations"

#End Region

#Region "Objects"
#Region "Methods"
#Region "Public"

    ''' <summary>
    ''' The caller's locals are passed by reference so that the Err details copied into them here
    ''' are the ones Error_write_mega logs; this routine's own Locals only carry its status text.
    ''' </summary>
    Public Sub Infinite_loop(ByRef tLocals_external As udtLocals)
        Dim Locals As New udtLocals
        With Locals
            .Subr = "Infinite loop"
            .Status = "Initiation"

#Region "Error checks"
            ' Pauses in the debugger on every entry, before any shared state is changed.
            Stop
            If Err.Number = 0 Or Err.Description = "" Or Err.Source = "" Then
                Stop
            End If
            ' Copies Err into the caller's locals when they disagree, or when uError.Count is
            ' still zero, so the log below describes the current error rather than an older one.
            If tLocals_external.Error_number <> Err.Number Or tLocals_external.Error_description <> Err.Description Or tLocals_external.Error_source <> Err.Source Or uError.Count = 0 Then
                Stop
                tLocals_external.Error_number = Err.Number
                tLocals_external.Error_description = Err.Description
                tLocals_external.Error_source = Err.Source
            End If
            uError.Last_error_sub = tLocals_external.Subr
            .Status = ""
#End Region

#Region "Main start"
            .Action = "Main start"
            ' Either count alone is enough: if uError.Count has reached the limit while the
            ' caller's own Error_count is 0, termination still goes ahead.
            If tLocals_external.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                ' Terminating is a counter, not a flag; each later failure in this block adds one
                ' more, and the email step below is skipped once it reaches 5.
                uApp.Terminating += 1
                .Msg = "Probable infinite loop detected. Terminating processing now. Bummer."
                uError.Message = .Msg
                Error_write_mega(tLocals_external, "", "")
                ' An empty event, a false success or a nonzero error number after Error_write_mega
                ' is treated as the log write itself having failed.
                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Then
                    Stop
                    .Error_count += 1
                    .Success = udtBoolean_extended.False_
                    uApp.Terminating += 1
                End If
                uOp.Success = False
                ' The email needs an app name for its subject and an error log location for its
                ' attachment, so it is skipped if either is empty.
                If uApp.App_name <> "" And uApp.Error_log_loc <> "" Then
                    If uApp.Terminating < 5 Then
                        .Action = "Report error"
                        ' The shared email settings are initialised on first use, then overwritten
                        ' field by field for this report.
                        If uApp.Email_udt.Initialised = False Then uApp.Email_udt.Initialise()
                        uApp.Email_udt.Recipient_address = uLIS.Support_email
                        uApp.Email_udt.Subject = "Infinite loop detected in " & uApp.App_name & " on " & uMachine.Name & "."
                        uApp.Email_udt.Body = ""
                        uApp.Email_udt.Attachment_loc = uApp.Error_log_loc
                        If Email_Smtp.Email_smtp_send_fn() = True Then
                            uError.Reported = True
                        Else
                            Debugger.Break()
                            .Error_count += 1
                            .Success = udtBoolean_extended.False_
                            uApp.Terminating += 1
                        End If
                    End If
                End If
                ' The message is spoken and shown before the main form is closed, and Error_clear
                ' resets only this routine's Locals, not the caller's.
                .Action = "Speak"
                mSpeech.Speak(.Msg)
                frmMain.Statuslabel1_set(.Msg, False)
                frmMain.Close()
                Error_clear(Locals, False)
            End If
#End Region

        End With
    End Sub

    ''' <summary>
    ''' With no argument, the default template folder under uLIS.Development_path is the reference.
    ''' When every module passes, one named application reruns the check once against a second
    ''' reference path. The recursion stops because that second path no longer equals the default.
    ''' </summary>
    Public Sub Version_check(Optional ByVal tTemplate_path As String = "")
        Dim Pass As Boolean = True, Subroutines As String = "", Msg As String = ""
        Dim Locals As New udtLocals, Index As Integer
        Const Subr As String = "Version check"
        Locals.Subr = Subr

        ' Machines that are neither development nor testing skip every check and report success.
        If uMachine.Development_machine = False And uMachine.Testing_machine = False Then
            uOp.Success = True
            Exit Sub
        End If

        uOp.Subr = Locals.Subr
        Locals.Status = "Initiation"
        If tTemplate_path = "" Then tTemplate_path = uLIS.Development_path & "\Dept 11A-2, Application development\Template\Template"
        uError.Message = ""
        ' Adds one progress step per module plus one. It is computed before Module_list_load runs,
        ' so if mModule is still empty only one step is added.
        uApp.Progressbar_steps_total = uApp.Progressbar_steps_total + mModule.Count + 1
        Locals.Status = ""

#Region "Check that Kernel is up to date"
        Locals.Action = "Check that Kernel is up to date"
        Version_check_sub_01()
#End Region

#Region "Check that each module is up-to-date compared to Template"


        uOp.Subr = Locals.Subr
        ' Per-module comparison runs on one named machine only and is skipped when the running
        ' application is the template itself.
        If uMachine.Name = "BRIVITIA-SURFACE-01" And uApp.App_name <> "Template" Then
            Locals.Action = "Check that each module is up-to-date compared to Template"
            Module_list_load()

            uOp.Subr = Locals.Subr
            ' The loop runs from 1 to Count, so mModule must be indexed from 1.
            For Index = 1 To mModule.Count
                uOp.Success = False
                Locals.Msg = mModule.Item(Index) & ".vb"
                ' Pass and Subroutines are passed by reference and build up across iterations:
                ' Pass can only be set to False, and each failing file name is appended with ", ".
                Version_check_sub_02(tTemplate_path, Locals.Msg, Pass, Subroutines)
            Next

            uOp.Subr = Locals.Subr
            Locals.Msg = ""
            If Pass = True Then
                If uApp.App_name = "Financier Commercial Edition" Then
                    If tTemplate_path = uLIS.Development_path & "\Dept 11A-2, Application development\Template\Template" Then
                        tTemplate_path = "C:\GalnoTor Systems\Dept 11A-2, Application development\Financier\Financier\Financier"
                        Version_check(tTemplate_path)
                        uOp.Subr = Locals.Subr
                    End If
                End If
            Else
                Msg = uApp.English_name & " is out of date."
                If uOp.Called_from = "" Then uOp.Called_from = Locals.Subr
                Speak_it(uOp.Called_from, Msg, 2)
                uOp.Subr = Locals.Subr
                uOp.Success = False

                ' The advice depends on the reference checked: a kernel file on the template path
                ' points to the distribute step, other template files to a manual merge, and the
                ' second reference path to a comparison against it.
                If InStr(tTemplate_path, "Template") > 0 Then
                    If InStr(Subroutines, "Declarations_common.vb") > 0 Or InStr(Subroutines, "Kernel_common.vb") > 0 Or InStr(Subroutines, "Database_common.vb") > 0 Or InStr(Subroutines, "Crypt_rc4.vb") > 0 Or InStr(Subroutines, "Email_Smtp.vb") > 0 Or InStr(Subroutines, "Web_common.vb") > 0 Or InStr(Subroutines, "clsEncrypt.vb") > 0 Or InStr(Subroutines, "frmDialogue.vb") > 0 Then
                        ' A single name contains no comma, so InStr returns 0 and the singular
                        ' wording is used. For example, "Kernel_common.vb, frmMain.vb" has its
                        ' comma at 17 and gets "modules".
                        If InStr(Subroutines, ",") > 1 Then
                            Msg = Msg & " Please run Template Kernel distribute to update modules " & Subroutines & "."
                        Else
                            Msg = Msg & " Please run Template Kernel distribute to update module " & Subroutines & "."
                        End If
                    ElseIf InStr(Subroutines, ",") > 1 Then
                        Msg = Msg & " Please use Winmerge to update modules " & Subroutines & "."
                    Else
                        Msg = Msg & " Please use Winmerge to update module " & Subroutines & "."
                    End If
                ElseIf InStr(tTemplate_path, "Financier") > 0 Then
                    Msg = Msg & " Please update " & uApp.App_name & " compared to Financier Personal Edition, for modules " & Subroutines & "."
                Else
                    Stop
                End If
                uDialogue.Called_from = uOp.Subr
                Msgbox_LIS_top(Msg, udtAlert_types.Critical, udtDialogue_types.Okay_only, Locals.Subr)
                uOp.Subr = Locals.Subr
                ' The dialogue is expected to leave an event set, success true and no error.
                ' Otherwise this counts as an error and the status becomes Failed; if not, success
                ' is forced back to False because the check did not pass.
                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                    Stop
                    Locals.Error_count += 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                Else
                    uOp.Success = False
                End If
            End If
        End If
#End Region

#Region "Completion"
        ' Any failure adds one to the global uError.Count, and reaching the limit hands control to
        ' Infinite_loop with this routine's locals.
        If Locals.Error_count <> 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Stop
            Locals.Success = udtBoolean_extended.False_
            uError.Count += 1
            If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                Infinite_loop(Locals)
            End If
        End If
        frmMain.ToolStripProgressBar1_set(True)
        If Locals.Status <> "Cancelled" And Locals.Status <> "Failed" Then Locals.Status = "Completion"
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or Locals.Steps_completed < Locals.Steps_to_complete Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
            Locals.Success = udtBoolean_extended.False_
        Else
            Locals.Success = udtBoolean_extended.True_
        End If
        ' Msg is empty unless a mismatch was found, so the log entry carries the out-of-date text
        ' only on failure.
        uError.Message = Msg
        Log_write(Locals, 0, False)
        ' Anything other than True_ in the three-state result is reported as failure.
        If Locals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If
#End Region

    End Sub

    ''' <summary>
    ''' Writes a success entry under its own name, sets uOp.Called_from to it and closes the main
    ''' form.
    ''' </summary>
    Public Sub Version_check_after_dialogue_tab()
        Const Subr As String = "Version check after dialogue tab"
        Dim Locals As New udtLocals
        Locals.Subr = Subr
        uOp.Called_from = Subr
        Locals.Action = "Main start"
        Locals.Success = udtBoolean_extended.True_
        Log_write(Locals, 0, False)
        frmMain.Close()
    End Sub

#End Region

#Region "Private"

    ''' <summary>
    ''' Each block raises App_revision_date to its fixed mark only if the stored date is earlier, so
    ''' the result is the later of the starting date and the latest mark, whatever order the blocks
    ''' are in. A date earlier than every mark ends at the latest mark with Revisions set, and a
    ''' date at or past it is left unchanged.
    ''' </summary>
    Private Sub Version_check_sub_01()
        ' Make any "catch-up" program changes here.
        Dim Revision_date_init As Date
        Dim Revisions As Boolean


        ' The starting date is kept so the end can tell whether any block moved it.
        Revision_date_init = uApp.App_revision_date
        Revisions = False
        uOp.Subr = "Version check sub 01"


        If uApp.App_revision_date < #5/22/2021# Then
            uApp.App_revision_date = #5/22/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #5/23/2021# Then
            uApp.App_revision_date = #5/23/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #5/23/2021# Then
            uApp.App_revision_date = #5/23/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #4/15/2021# Then
            uApp.App_revision_date = #4/15/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #5/23/2021# Then
            uApp.App_revision_date = #5/23/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #4/8/2021# Then
            uApp.App_revision_date = #4/8/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #3/14/2021# Then
            uApp.App_revision_date = #3/14/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #5/23/2021# Then
            uApp.App_revision_date = #5/23/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #5/23/2021# Then
            uApp.App_revision_date = #5/23/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #4/8/2021# Then
            uApp.App_revision_date = #4/8/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #5/23/2021# Then
            uApp.App_revision_date = #5/23/2021#
            Revisions = True
        End If

        If uApp.App_revision_date < #5/10/2021# Then
            uApp.App_revision_date = #5/10/2021#
            Revisions = True
        End If

        Kernel.Version_check_sub_01_local(Revisions)

        uOp.Subr = "Version check sub 01"

        ' Upgraded follows the Revisions flag, while the argument to
        ' Extract_transform_load_Kernel_vb depends only on whether the date itself changed.
        If Revisions = True Then uApp.Upgraded = True
        If (uApp.App_revision_date = Revision_date_init) Then
            Extract_transform_load_Kernel_vb(False)
        Else
            Extract_transform_load_Kernel_vb(True)
            ' Pauses in the debugger if the template application has itself been moved to a newer
            ' revision.
            If uApp.App_name = "Template" Then Stop
        End If
        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Reads the template copy of one module to find its version constant, parses that date and
    ''' flags the file as out of date when the template is newer than this build's own date for it.
    ''' </summary>
    Private Sub Version_check_sub_02(ByRef tTemplate_path As String, ByRef tFile_name As String, ByRef tPass As Boolean, ByRef tSubroutines As String)
        Dim File As New udtFile
        ' The starting date is a sentinel meaning "not parsed yet"; each later attempt runs only
        ' while Date_read still holds it.
        Dim Locals As New udtLocals, Date_real As Date = #1/1/1904#
        Dim Date_read As Date = #1/1/1904#

        Locals.Subr = "Version check sub 02"
        File.Free_file = FreeFile()

        Locals.Action = "Check " & tFile_name
        File.Open_file = tTemplate_path & "\" & tFile_name
        FileOpen(File.Free_file, File.Open_file, OpenMode.Input)

        ' Input reads one comma- or line-delimited field at a time, so a line with commas is read
        ' in pieces; both words must appear in the same piece. If nothing matches, the last field
        ' read before end of file is used.
        Do
            Input(File.Free_file, File.Text_read_line)
        Loop Until (InStr(File.Text_read_line, "Public Const", CompareMethod.Binary) > 0 And InStr(File.Text_read_line, "version", CompareMethod.Binary) > 0) Or EOF(File.Free_file)
        FileClose(File.Free_file)
        File.Open_file = ""

        ' Keeps the text between the first two '#' signs and puts one back in front. For example,
        ' "...= #M/D/YYYY#" becomes "#M/D/YYYY#". With no '#' at all, InStr gives 0, so the result
        ' is "#" and every parse fails.
        File.Text_read_line = Mid(File.Text_read_line, InStr(File.Text_read_line, "#", CompareMethod.Binary) + 1)
        File.Text_read_line = "#" & Left(File.Text_read_line, InStr(File.Text_read_line, "#", CompareMethod.Binary))

        If Date_read = #1/1/1904# Then

            Try
                ' The four ParseExact attempts cover one- and two-digit months and days with the
                ' '#' signs as literals. A failure leaves its message in Locals.Error_description,
                ' and a later success does not clear it.
                Date_read = Date.ParseExact(File.Text_read_line, "#M/d/yyyy#", System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Locals.Error_description = ex.Message
            End Try

        End If

        If Date_read = #1/1/1904# Then

            Try
                Date_read = Date.ParseExact(File.Text_read_line, "#M/dd/yyyy#", System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Locals.Error_description = ex.Message
            End Try

        End If

        If Date_read = #1/1/1904# Then

            Try
                Date_read = Date.ParseExact(File.Text_read_line, "#MM/d/yyyy#", System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Locals.Error_description = ex.Message
            End Try

        End If

        If Date_read = #1/1/1904# Then

            Try
                Date_read = Date.ParseExact(File.Text_read_line, "#MM/dd/yyyy#", System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                Locals.Error_description = ex.Message
            End Try

        End If

        If Date_read = #1/1/1904# Then

            Try
                ' The last two attempts use DateValue and then CDate with the '#' removed, both of
                ' which follow the current culture rather than the invariant one.
                Date_read = DateValue(File.Text_read_line)
            Catch ex As Exception
                Locals.Error_description = ex.Message
                ' IsDate's result is stored as text for diagnosis only; nothing reads it
                ' afterwards.
                Locals.Msg = IsDate(File.Text_read_line)
            End Try

        End If

        If Date_read = #1/1/1904# Then

            Try
                Date_read = CDate(Replace(File.Text_read_line, "#", ""))
            Catch ex As Exception
                Locals.Error_description = ex.Message
            End Try

        End If

        ' If every parse failed, Date_read stays at the sentinel, so the comparison below can
        ' never fail the file.
        If Date_read = #1/1/1904# Then
            Stop
        End If

        ' Date_real is this build's own version date for each module. Both capitalisations of the
        ' email module's name are listed.
        Select Case tFile_name
            Case "Declarations_common.vb" : Date_real = #5/22/2021#

            Case "Kernel_common.vb" : Date_real = #5/23/2021#

            Case "Database_common.vb" : Date_real = #5/23/2021#

            Case "Crypt_rc4.vb" : Date_real = #4/15/2021#

            Case "Email_smtp.vb", "Email_Smtp.vb" : Date_real = #5/23/2021#

            Case "Web_common.vb" : Date_real = #5/23/2021#

            Case "Declarations.vb" : Date_real = #3/14/2021#

            Case "Kernel.vb" : Date_real = #5/23/2021#

            Case "Database_.vb" : Date_real = #5/23/2021#

            Case "clsEncrypt.vb" : Date_real = #4/8/2021#

            Case "frmMain.vb" : Date_real = #5/23/2021#

            Case "frmDialogue.vb" : Date_real = #5/10/2021#

            ' An unlisted name leaves Date_real at the sentinel, so any parsed template date
            ' counts as newer and the file is reported. The Failed status here stays local to this
            ' call.
            Case Else
                Stop
                Locals.Status = "Failed"
        End Select

        ' Only a strictly newer template date fails the file; equal or older dates pass.
        If Date_read > Date_real Then
            tPass = False
            If tSubroutines = "" Then
                tSubroutines = tFile_name
            Else
                tSubroutines = tSubroutines & ", " & tFile_name
            End If

        End If
        ' Advances the progress bar once per module checked.
        frmMain.ToolStripProgressBar1_set(True)
        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' The list is refilled only when it holds fewer than the 12 names added here. Each name, with
    ''' ".vb" added, must match a case in Version_check_sub_02.
    ''' </summary>
    Public Sub Module_list_load()
        If mModule.Count < 12 Then
            mModule.Clear()
            mModule.Add(GetType(Declarations_common).Name)
            mModule.Add(GetType(Kernel_common).Name)
            mModule.Add(GetType(Database_common).Name)
            mModule.Add(GetType(Crypt_rc4).Name)
            mModule.Add(GetType(Email_Smtp).Name)
            mModule.Add(GetType(Web_common).Name)
            mModule.Add(GetType(Declarations).Name)
            mModule.Add(GetType(Kernel).Name)
            mModule.Add(GetType(Database_).Name)
            mModule.Add(GetType(clsEncrypt).Name)
            mModule.Add(frmMain.Name)
            mModule.Add(frmDialogue.Name)
        End If
        ' Clears the status label after loading.
        frmMain.Statuslabel1_set("", False)
    End Sub

#End Region
#End Region
#End Region

End Module
