''' <summary>
''' Runs the program's startup, upgrade, first-run and shutdown hooks. It also copies shared source
''' and resource files from the template project into sibling projects, and holds a few date-format
''' helpers. Every routine reports through the shared uOp object: it sets uOp.Subr while it runs,
''' clears it at the end, and leaves its result in uOp.Success. Callers read uOp.Success straight
''' after each call, and several routines reset it to False so that the next call's result is read
''' fresh. Progress is tracked by adding to uApp.Progressbar_steps_total, and each finished step
''' advances the status-bar progress bar.
''' </summary>
Module Kernel
Public Const cKernel_version As Date = #5/23/2021#

Public Sub Kernel_local_pre()
  Dim uLocals As New udtLocals

  uLocals.Subr = "Kernel local pre"

  uLocals.Action = "Initiation"

  ' Fills the uApp identity fields; the short, log, preferences and English names all start as
  ' copies of App_name, so changing App_name changes them all.
  uLocals.Action = "Set uApp"
  uApp.App_name = "Template"
  ' Spaces become underscores, so "My App" gives "My_App", while "Template" stays as it is.
  uApp.Internal_name = Replace(uApp.App_name, " ", "_")
  uApp.Short_name = uApp.App_name
  uApp.Name_for_log = uApp.Short_name
  uApp.Name_for_preferences = uApp.App_name
  uApp.English_name = uApp.App_name
  uApp.App_build_number = 20
  ' Both Msg assignments only hold version values for inspection; the second overwrites the first,
  ' and neither is used afterwards.
  uLocals.Msg = My.Application.Info.Version.Revision
  uLocals.Msg = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString   'assembly version
  uApp.App_revision_date = cKernel_version

  ' Debug mode needs an attached debugger and a machine flagged as development or testing; if
  ' either is missing, uApp.Debug keeps whatever value it already had.
  If (System.Diagnostics.Debugger.IsAttached And (uMachine.Development_machine = True Or uMachine.Testing_machine = True)) Then uApp.Debug = True
  ' Sets the starting size of the progress bar; other routines, such as App_revision_upgrade_local
  ' (+7) and First_run_local (+2), add their own steps to this total.
  uApp.Progressbar_steps_total = 42

  uLocals.Action = "Set gStandard_texts"

  uLocals.Action = "Set uApp.Run_count.Iteration_message(x)"

  uLocals.Action = "Set uUser"
  uUser.Initialisation(5)

  uLocals.Action = "Set uMemory common"
  ' The shared memory database is opened only on the development machine; elsewhere
  ' uMemory_ProgFiles is left uninitialised by this routine.
  If (uMachine.Development_machine = True) Then uMemory_ProgFiles.Initialise(uLIS.Resources_path & "\LIS_memory_common.mdb")

  uLocals.Action = "Set per application, as desired"

  uLocals.Action = "Set gMemory (application specific)"

  uLocals.Action = "Set gUser uncommon (application specific)"

  uLocals.Action = "Set local table names"
  gTables.Initialise()

  uLocals.Action = "Set context sensitive help"
  'code context sensitive help
  uCon_help.Brought = uApp.App_name + ", the generic programme, is brought to you by Brookline Softworks." & vbCrLf
  uCon_help.Brought = uCon_help.Brought & "www.brooklinesoftworks.example."

  uLocals.Action = "Set help uncommon"

  uLocals.Action = "Set enumerations"

  ' Clearing Subr and setting Success tells the caller that initialisation finished; this routine
  ' has no error trap, so a runtime error propagates to the caller.
  uOp.Subr = ""
  uOp.Success = True

End Sub

''' <summary>
''' Runs after startup and, only when the app was upgraded on one hard-coded machine name, calls
''' Kernel_distribute; the outcome is returned in uOp.Success.
''' </summary>
Public Sub Kernel_local_post()
  Dim uLocals As New udtLocals

  uLocals.Subr = "Kernel local post"

  On Error GoTo Trap_error

  uLocals.Status = "Initiation"
  Log_write(uLocals, 0, False)
  ' Kernel_distribute overwrites uOp.Subr with its own name, so the name is restored after each
  ' call that can change it.
  uOp.Subr = uLocals.Subr

  uLocals.Action = "Main start"
  If (uApp.Upgraded = True) Then
    If (uMachine.Name = "DEV-SURFACE-01") Then
      uLocals.Action = "Call Kernel distribute"
      Kernel_distribute()
      uOp.Subr = uLocals.Subr
      If (uOp.Success = False) Then
        Stop
        uLocals.Error_count += 1
        uLocals.Status = "Cancelled"
        uLocals.Success = udtBoolean_extended.False_
        ' On a distribution failure, control jumps past the default True result to the completion
        ' checks.
        GoTo Report_completion
      End If
    End If
  End If

  uLocals.Success = udtBoolean_extended.True_


' Execution also falls into this label on the normal path. An empty uOp.Event_, any local or
' global error, or a terminating app counts as failure, and the shared error count moves toward
' the infinite-loop limit.
Report_completion:
  If (uOp.Event_ = "") Or (uLocals.Error_count <> 0) Or (uError.Number <> 0) Or (uApp.Terminating > 0) = True Then
    Stop
    uLocals.Success = udtBoolean_extended.False_
    uError.Count += 1

    If (uLocals.Error_count >= udtError.Infinite_loop_limit) Or (uError.Count >= udtError.Infinite_loop_limit) Then Infinite_loop(uLocals)
  End If


' The Trap_error label is also reached by fall-through; when Err.Number is 0, the error block is
' skipped and only the final result is worked out.
Trap_error:
  uLocals.Error_number = Err.Number
  uLocals.Error_description = Err.Description
  uLocals.Error_source = Err.Source

  If Err.Number <> 0 Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Failed"
    uLocals.Success = udtBoolean_extended.False_

    uError.Count += 1
    uError.Last_error_sub = uLocals.Subr

    If (uLocals.Error_count >= udtError.Infinite_loop_limit) Or (uError.Count >= udtError.Infinite_loop_limit) Then Infinite_loop(uLocals)

    If (uApp.Terminating = 0) Then
      Select Case uLocals.Error_number
        Case Else
          Stop
          Error_display(uLocals)
      End Select
    End If
  End If

  If (uLocals.Status = "Cancelled") Or (uLocals.Status = "Failed") Then
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Status = "Completion"

  End If

  ' The result is True only when no error was counted, the status is neither Cancelled nor Failed,
  ' uOp.Event_ is set, no global error number is set and the app is not terminating.
  If (uLocals.Error_count > 0) Or (uLocals.Status = "Cancelled") Or (uLocals.Status = "Failed") Or (uOp.Event_ = "") Or (uError.Number <> 0) Or (uApp.Terminating > 0) = True Then
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Success = udtBoolean_extended.True_
  End If


  Log_write(uLocals, 0, False)
  uOp.Subr = uLocals.Subr

  ' Clears the status label, because this routine's work is over.
  frmMain.Statuslabel1_set("", False)
  uOp.Subr = ""

  If uLocals.Success = udtBoolean_extended.True_ Then
    uOp.Success = True
  Else
    uOp.Success = False

  End If
End Sub

''' <summary>
''' Called during an upgrade with the last recorded revision date. If that date is older than this
''' build's revision date, tDb is pointed at the uMemory database. tApp_revision_last and tUpgraded
''' are left unchanged here.
''' </summary>
Public Sub App_revision_upgrade_local(ByRef tApp_revision_last As Date, tDb As udtDatabase_oledb, ByRef tUpgraded As Boolean)
  Dim uLocals As New udtLocals

  uLocals.Subr = "App_revision upgrade local"

  uLocals.Status = "Initiation"
  Log_write(uLocals, 0, False)


  ' Reserves 7 progress steps for the upgrade. Progressbar_steps_difference, computed below,
  ' reports how many steps remain.
  uApp.Progressbar_steps_total += 7
  frmMain.Statuslabel1_set("", False)


  '2017.06.02, is this type of update to the null cell required for the other apps too?


  uLocals.Status = ""


  uLocals.Action = "Check versions"
  uLocals.Msg = uApp.App_revision_date
  If uApp.App_build_number > 1 Then
  End If


  If (tApp_revision_last < uApp.App_revision_date) Then
    uLocals.Action = "Upgrade data"


    ' Switches tDb only when it refers to a different database, which avoids re-pointing a handle
    ' that already matches uMemory.
    If (tDb.Database <> uMemory.Database) Then
      Database_common.tDb_point_to_uMemory_fn(tDb)
      uOp.Subr = uLocals.Subr
    End If

  End If

  ' Distribution runs here only on the development machine, after an upgrade, when tDb names no
  ' upgrade table; Kernel_distribute applies its own machine, debug and once-only guards as well.
  If (uMachine.Development_machine And uApp.Upgraded And tDb.Upgrade_table = "") Then
    Kernel_distribute()
    uOp.Subr = uLocals.Subr
  End If


  If (uOp.Event_ = "") Or (uLocals.Error_count <> 0) Or (uError.Number <> 0) Or (uApp.Terminating > 0) = True Then
    Stop
    uLocals.Success = udtBoolean_extended.False_
  End If

  If (uLocals.Status = "Cancelled") Or (uLocals.Status = "Failed") Then
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Status = "Completion"
  End If

  If (uLocals.Error_count > 0) Or (uLocals.Status = "Cancelled") Or (uLocals.Status = "Failed") Or (uOp.Event_ = "") Or (uError.Number <> 0) Or (uApp.Terminating > 0) = True Then
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Success = udtBoolean_extended.True_
  End If

  Log_write(uLocals, 0, False)
  ' For example, with a total of 49 and step 42, the difference is 7.
  uApp.Progressbar_steps_difference = uApp.Progressbar_steps_total - uApp.Progressbar_step

  If uLocals.Success = udtBoolean_extended.True_ Then
    uOp.Success = True
  Else
    uOp.Success = False

  End If
End Sub

''' <summary>
''' uLocals is new, so its error count and status start clear; the result therefore depends only on
''' the global state (uOp.Event_, uError.Number and uApp.Terminating) and on uLocals.Success as
''' newly created.
''' </summary>
Public Sub Run_count_check_local()

  Dim uLocals As New udtLocals


  uLocals.Subr = "Check run count local"

  uOp.Subr = uLocals.Subr

  If (uLocals.Error_count > 0) Or (uLocals.Status = "Cancelled") Or (uLocals.Status = "Failed") Or (uLocals.Success = udtBoolean_extended.False_) Or (uOp.Event_ = "") Or (uError.Number <> 0) Or (uApp.Terminating > 0) = True Then
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Success = udtBoolean_extended.True_
  End If

  uOp.Subr = ""

  If uLocals.Success = udtBoolean_extended.True_ Then
    uOp.Success = True
  Else
    uOp.Success = False
  End If
End Sub
''' <summary>
''' Sets no real state: the result comes only from the Success value of a newly created udtLocals.
''' </summary>
Public Sub Run_count_check_local_after_dialogue_tab()

  Dim uLocals As New udtLocals


  Stop
  uLocals.Subr = "Check run count local after dialogue tab"
  Stop
  uOp.Subr = ""

  If uLocals.Success = udtBoolean_extended.False_ Then
    uOp.Success = False
  Else
    uOp.Success = True
  End If
End Sub

''' <summary>
''' Passes every ByRef argument straight through, so the country, currency, telephone and note
''' values come back filled in by Database_.Country_detect_from_uMemory_ProgFiles_2.
''' </summary>
Public Sub Country_detect_from_uMemory_ProgFiles(ByRef tCountry As String, ByRef tName_two_letter As String, ByRef tISOCurrencySymbol As String, ByRef tCurrency_format As String, ByRef tCurrencySymbol As String, ByRef tTelephone_code As String, ByRef tNote As String)

  Database_.Country_detect_from_uMemory_ProgFiles_2(tCountry, tName_two_letter, tISOCurrencySymbol, tCurrency_format, tCurrencySymbol, tTelephone_code, tNote)

End Sub

''' <summary>
''' First-run hook: inserts sample data and reports the check in the diagnostic text box. tChanged
''' is passed on to the insert, which sets it.
''' </summary>
Public Sub First_run_local(ByRef tChanged As Boolean)

  Dim uLocals As New udtLocals


  uLocals.Subr = "First run local"


  uLocals.Status = "Initiation"
  Log_write(uLocals, 0, False)
  uOp.Success = False
  uLocals.Success = udtBoolean_extended.Null

  ' One step is expected; success below also requires Steps_completed to reach Steps_to_complete,
  ' so a skipped insert fails the check even when no error was recorded.
  uLocals.Steps_to_complete = 1
  uApp.Progressbar_steps_total += 2
  frmMain.Statuslabel1_set(uLocals.Subr, False)


  uOp.Success = False
  uLocals.Status = ""

  uLocals.Action = "Main start"

  ' Check any databases specific to this programme
  uLocals.Action = "Check any databases specific to this programme"
  frmMain.txtDiagnostic_result_append(uLocals.Subr & ": " & LCase(uLocals.Action) & "..." & vbCrLf)


  uLocals.Action = "Insert sample data"
  Database_.Insert_sample_data(tChanged)
  uOp.Subr = uLocals.Subr
  ' Insert_sample_data reports through uOp.Success. On success the flag is reset to False so that
  ' a later reader cannot take a stale True.
  If uOp.Success = False Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Failed"
    uLocals.Success = udtBoolean_extended.False_
  Else
    uOp.Success = False
    uLocals.Steps_completed += 1
    frmMain.ToolStripProgressBar1_set(True)
  End If


  If (uOp.Event_ = "") Or (uLocals.Error_count <> 0) Or (uError.Number <> 0) Or (uApp.Terminating > 0) = True Then
    Stop
    uLocals.Success = udtBoolean_extended.False_
  End If

  If (uLocals.Status = "Cancelled") Or (uLocals.Status = "Failed") Then
    uLocals.Status = "Failed"
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Status = "Completion"
  End If

  ' Besides the usual checks, this line fails the run when fewer steps were completed than planned
  ' (0 of 1 if the insert failed).
  If uLocals.Error_count > 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Or uLocals.Success = udtBoolean_extended.False_ Or uLocals.Steps_completed < uLocals.Steps_to_complete Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
    uLocals.Success = udtBoolean_extended.False_
    frmMain.txtDiagnostic_result_append(uLocals.Subr & " check failed.")
  Else
    uLocals.Success = udtBoolean_extended.True_
    frmMain.txtDiagnostic_result_append(uLocals.Subr & " check completion." & vbCrLf)
  End If

  Log_write(uLocals, 0, False)
  uOp.Subr = uLocals.Subr


  frmMain.Statuslabel1_set("", False)

  uOp.Subr = ""

  If uLocals.Success = udtBoolean_extended.True_ Then
    uOp.Success = True
  Else
    uOp.Success = False
  End If
End Sub

''' <summary>
''' Copies the routine name from tLocals into a local variable and does nothing else; tFreefile is
''' not used.
''' </summary>
Public Sub Log_write_local(ByRef tLocals As udtLocals, tFreefile As Integer)

  Dim sSubname As String : sSubname = tLocals.Subr

End Sub

''' <summary>
''' Raises uApp.App_revision_date to each literal date that is later than the current value, and
''' sets tChanged whenever it raises it. The checks run in the listed order, so the final value is
''' the latest of the current date and the three literals.
''' </summary>
Public Sub Version_check_sub_01_local(ByRef tChanged As Boolean)

  uOp.Subr = "Version check sub 01 local"

  If #4/4/2021# > uApp.App_revision_date Then
    uApp.App_revision_date = #4/4/2021#
    tChanged = True
  End If

  If #3/3/2021# > uApp.App_revision_date Then
    uApp.App_revision_date = #3/3/2021#
    tChanged = True
  End If

  If #5/2/2021# > uApp.App_revision_date Then
    uApp.App_revision_date = #5/2/2021#
    tChanged = True
  End If

  uOp.Subr = ""

End Sub

Public Sub End_game_local()

  Dim uLocals As New udtLocals

  uLocals.Subr = "End game local"

  uApp.Progressbar_steps_total += 1
  frmMain.ToolStripProgressBar1_set(True)

  If uOp.Called_from = uLocals.Subr Then uOp.Called_from = ""


  uOp.Subr = ""

End Sub

''' <summary>
''' Upper-cases the first character and lower-cases the rest, so "hELLO wORLD" becomes "Hello
''' world". An empty string gives an empty string, because Left and Mid return "" for it.
''' </summary>
Public Function Sentence_case_fn(ByRef tString As String) As String

  uOp.Subr = "Sentence case fn"
  Sentence_case_fn = UCase(Left(tString, 1)) & LCase(Mid(tString, 2))
  uOp.Subr = ""
End Function

''' <summary>
''' Reorders the parts of a date string to match the field order that the current culture uses when
''' parsing. The function finds the separator and the positions of the first two separators, then
''' parses a probe date to learn whether the culture puts the year, month or day first.
''' </summary>
Public Function Date_format_detect_fn(tInput As String, tFor_sql As Boolean, Optional tConstruct As Boolean = False) As String
  '2019.04.20
  'only works on dates currently

  Dim dInput1 As Date
  Dim dInput2 As Date
  Dim sSample_date As String
  Dim sDay As String
  Dim sMonth As String
  Dim sYear As String
  Dim uLocals As New udtLocals
  Dim sPart1 As String
  Dim sPart2 As String
  Dim iPart1 As Short = 0
  Dim iPart2 As Short = 0
  Dim sSeperator As String = ""


  uLocals.Subr = "Date format function"
  On Error GoTo Trap_error

  Date_format_detect_fn = ""
  uLocals.Action = "Main start"
  'detect seperator
  If InStr(tInput, ".") Then
    sSeperator = "."
  ElseIf InStr(tInput, "/") Then
    sSeperator = "/"

  ElseIf InStr(tInput, "-") Then
    sSeperator = "-"
  ElseIf InStr(tInput, " ") Then
    sSeperator = " "
  End If

  If sSeperator = "" Then
    'this is awful
    Stop
  End If


  ' DateValue parses tInput with the current culture; the slices below are taken from tInput
  ' itself, at the separators found in it.
  dInput1 = DateValue(tInput)

  'define first substring
  For x As Short = 1 To Len(dInput1)
    uLocals.Msg = Mid(tInput, x, 1)

    ' iPart1 records the first separator position and iPart2 the second; for an input such as
    ' "dd.mm.yyyy", they are 3 and 6.
    If Mid(tInput, x, 1) = sSeperator Then
      If iPart1 = 0 Then
        iPart1 = x
      Else
        iPart2 = x
        Exit For
      End If
    End If

  Next
  If iPart1 = iPart2 Or iPart2 = 0 Then
    'awful, again
    Stop
  End If


  ' The SQL form always joins its parts with a dash, whatever separator the input used.
  If tFor_sql = True Then sSeperator = "-"

  ' Parsing "01.02.03" shows the culture's field order: a year of 2001 means the year comes first,
  ' and a year of 2003 means the year comes last. The month (1 or 2) then tells day-first from
  ' month-first.
  sSample_date = "01.02.03"
  uLocals.Msg = DateValue(sSample_date)
  dInput2 = DateValue(sSample_date)

  sYear = Year(dInput2)
  sMonth = Month(dInput2)
  sDay = DateAndTime.Day(dInput2)

  Select Case sYear
    ' With a year-first culture and month 2, the parts are kept in input order (year, month, day)
    ' and only the separator may change.
    Case 2001
      Select Case sMonth
        Case 2
          sPart1 = Left(tInput, iPart1 - 1)
          sMonth = Mid(tInput, iPart1 + 1, iPart2 - iPart1 - 1)
          sDay = Mid(tInput, iPart2 + 1)
          Date_format_detect_fn = sPart1 & sSeperator & sMonth & sSeperator & sDay

        Case 3
          Stop
        Case Else
          Stop
      End Select


      'called it wrong
      'test it with tFor_sql

      'can not be if
    Case 2003
      Select Case sMonth
        Case 1
          Stop

          sPart1 = Left(tInput, iPart1 - 1)
          sMonth = Mid(tInput, iPart1 + 1, iPart2 - iPart1 - 1)
          sDay = Mid(tInput, iPart2 + 1)
          Date_format_detect_fn = sPart1 & sSeperator & sMonth & sSeperator & sDay

        ' With a day-first culture, the parts are taken as day, month and year and rebuilt in that
        ' order. For SQL, day and month are swapped, so an input "dd.mm.yyyy" becomes
        ' "mm-dd-yyyy".
        Case 2
          sPart1 = Mid(tInput, iPart2 + 1)
          sMonth = Mid(tInput, iPart1 + 1, iPart2 - iPart1 - 1)
          sDay = Left(tInput, iPart1 - 1)
          Date_format_detect_fn = sDay & sSeperator & sMonth & sSeperator & sPart1

          If tFor_sql = True Then
            'reverse
            Date_format_detect_fn = sMonth & sSeperator & sDay & sSeperator & sPart1
          End If
        Case Else
          Stop
      End Select

    Case Else
      Stop
  End Select


' Reached by fall-through as well; the function's value is whatever was assigned above, or "" if
' no branch assigned it.
Trap_error:
  uLocals.Error_number = Err.Number
  uLocals.Error_description = Err.Description
  uLocals.Error_source = Err.Source

  If Err.Number <> 0 Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Failed"
    uLocals.Success = udtBoolean_extended.False_

    uError.Count += 1
    If (uLocals.Error_count >= udtError.Infinite_loop_limit) Or (uError.Count >= udtError.Infinite_loop_limit) Then Infinite_loop(uLocals)

    If (uApp.Terminating = 0) Then
      Select Case uLocals.Error_number
        Case Else
          Stop
          Error_display(uLocals)
      End Select
    End If
  End If

  uOp.Subr = ""
End Function

''' <summary>
''' Returns the index of the first element exactly equal to tKeyword. When nothing matches, the
''' Integer result keeps its default of 0, the same value a match at index 0 gives.
''' </summary>
Public Function Find_in_array_fn(ByVal tSource_array() As String, tKeyword As String) As Integer

  Dim iCounter As Integer
  Dim uLocals As New udtLocals

  Stop
  Dim aKeywords() As String = Filter(tSource_array, tKeyword, True, CompareMethod.Text)
  For iCounter = 0 To UBound(tSource_array)
    If tSource_array(iCounter) = tKeyword Then
      If uApp.Debug = True Then uLocals.Msg = iCounter
      Find_in_array_fn = iCounter
      Exit For
    End If
  Next
End Function


''' <summary>
''' With tNext False, the routine sets uMachine.Date_format from the UI culture's short date
''' pattern. With tNext True, it moves to the next format in a fixed list, so repeated calls try
''' each format in turn.
''' </summary>
Public Sub Date_detect_system_format(ByRef tNext As Boolean)

  Dim uLocals As New udtLocals


  uLocals.Subr = "Detect system date format"

  Culture_detect(False)
  Stop

  If tNext = True Then
    ' Each retry takes one back from the error count, but never lets it go below zero.
    If uLocals.Error_count > 0 Then uLocals.Error_count -= 1
    Dim sSetting As String = LCase(uMachine.Date_format)
    ' The list runs from the dd forms through d, m and mm to the yyyy forms, each with dot, dash
    ' and slash; for example, "dd.mm.yyyy" is followed by "dd-mm-yyyy".
    If sSetting = "dd.mm.yyyy" Then
      uMachine.Date_format = "dd-mm-yyyy"

    ElseIf sSetting = "dd-mm-yyyy" Then
      uMachine.Date_format = "dd/mm/yyyy"

    ElseIf sSetting = "dd/mm/yyyy" Then
      uMachine.Date_format = "d.m.yyyy"

    ElseIf sSetting = "d.m.yyyy" Then
      uMachine.Date_format = "d-m-yyyy"

    ElseIf sSetting = "d-m-yyyy" Then
      uMachine.Date_format = "d/m/yyyy"

    ElseIf sSetting = "d/m/yyyy" Then
      uMachine.Date_format = "m.d.yyyy"

    ElseIf sSetting = "m.d.yyyy" Then
      uMachine.Date_format = "m-d-yyyy"

    ElseIf sSetting = "m-d-yyyy" Then
      uMachine.Date_format = "m/d/yyyy"

    ElseIf sSetting = "m/d/yyyy" Then
      uMachine.Date_format = "mm.dd.yyyy"

    ElseIf sSetting = "mm.dd.yyyy" Then
      uMachine.Date_format = "mm-dd-yyyy"

    ElseIf sSetting = "mm-dd-yyyy" Then
      uMachine.Date_format = "mm/dd/yyyy"

    ElseIf sSetting = "mm/dd/yyyy" Then
      uMachine.Date_format = "yyyy.mm.dd"

    ElseIf sSetting = "yyyy.mm.dd" Then
      uMachine.Date_format = "yyyy-mm-dd"

    ElseIf sSetting = "yyyy-mm-dd" Then
      uMachine.Date_format = "yyyy/mm/dd"

    ElseIf sSetting = "yyyy/mm/dd" Then
      ' After the last entry, "yyyy/mm/dd", the format becomes "", and the next call then falls
      ' into the Else branch.
      Stop 'a silly try, right? starting from the top, pretty cute
      uMachine.Date_format = ""

    Else
      Stop   'alert the user to the situation
      uMachine.Date_format = ""

    End If
  Else
    ' Maps the known culture patterns to the lower-case format strings used in the list above; an
    ' unknown pattern is stored unchanged.
    Dim sSetting As String = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern

    If sSetting = "dd.MM.yyyy" Then
      uMachine.Date_format = "yyyy.mm.dd"

    ElseIf sSetting = "dd/MM/yyyy" Then
      'forcing it to what I want it to be
      uMachine.Date_format = "yyyy.mm.dd"
      ' This second assignment overrides the one above, so a dd/MM/yyyy culture ends up with
      ' "dd.mm.yyyy".
      uMachine.Date_format = "dd.mm.yyyy"


    ElseIf sSetting = "M/d/yyyy" Then
      uMachine.Date_format = "mm/dd/yyyy"

    Else
      Stop 'bother the user
      uMachine.Date_format = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern

    End If

  End If

  uLocals.Success = udtBoolean_extended.True_

  If uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Then
    uLocals.Status = "Failed"
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Status = "Completion"
  End If

  Log_write(uLocals, 0, False)


  uOp.Subr = ""

End Sub
''' <summary>
''' Copies the shared code files and the template's resource files into every sibling project
''' folder, then writes the common preferences. It runs only on the development machine, only when
''' debugging, and at most once per gOp.Kernel_distributed flag.
''' </summary>
Public Sub Kernel_distribute()
  Dim uAdditional As udtFile
  Dim uLocals As New udtLocals

  uAdditional = New udtFile

  If uMachine.Name <> uMachine.Development_machine_name Then
    uLocals.Success = udtBoolean_extended.True_
    ' The first two guards skip the work but still report success; the debug guard skips without
    ' setting uLocals.Success.
    GoTo Finalisation
  End If

  If gOp.Kernel_distributed = True Then
    uLocals.Success = udtBoolean_extended.True_
    GoTo Finalisation
  End If

  If uApp.Debug = False Then GoTo Finalisation

  uLocals.Subr = "Kernel distribute"


  On Error GoTo Trap_error

  uOp.Subr = uLocals.Subr


  uLocals.Action = "Main start"
  ' During form initialisation, the 154 steps are added to the running progress total; otherwise
  ' the progress bar is shown and restarted with 154 steps.
  If uOp.Form_initialising = True Then
    uApp.Progressbar_steps_total += 154
  Else
    uApp.Progressbar_show = True
    uApp.Progressbar_step = 0
    uApp.Progressbar_steps_total = 154

  End If
  frmMain.Statuslabel1_set("", False)

  uLocals.Action = "Copy common files to other applications"
  uAdditional.File_name = "Declarations_common.vb"
  ' Each call copies one file from the template project to all six destination projects;
  ' uAdditional is reused, so only File_name changes between calls.
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "Kernel_common.vb"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "Database_common.vb"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "Ftp_common.vb"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "Web_common.vb"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "clsEncrypt.vb"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "Crypt_rc4.vb"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "Email_Smtp.vb"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "frmDialogue.Designer.vb"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "frmDialogue.resx"
  Kernel_distribute_sub_01(uAdditional, False)
  uAdditional.File_name = "frmDialogue.vb"
  Kernel_distribute_sub_01(uAdditional, False)

  uLocals.Action = "Resources"
  ' The loop variable is the File_full_name field itself. File_properties_determine_fn must fill
  ' in File_name from it before the copy, and only files for which it returns True are copied.
  For Each uAdditional.File_full_name In My.Computer.FileSystem.GetFiles(uLIS.Development_path & "\Dept 11A-2, Application development\Template\Template\Resources\")
    If Kernel_common.File_properties_determine_fn(uAdditional) = True Then
      Kernel_distribute_sub_01(uAdditional, True)
    End If
  Next


  Database_.Preferences_common_write()

  If uOp.Success = False Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Cancelled"
    uLocals.Success = udtBoolean_extended.False_

  Else
    uOp.Success = False
    ' Marking the kernel as distributed makes later calls return early through the second guard.
    gOp.Kernel_distributed = True
  End If


  If (uOp.Event_ = "") Or (uLocals.Error_count <> 0) Or (uError.Number <> 0) Or (uApp.Terminating > 0) = True Then
    Stop
    uLocals.Success = udtBoolean_extended.False_
    uError.Count += 1

    If (uLocals.Error_count >= udtError.Infinite_loop_limit) Or (uError.Count >= udtError.Infinite_loop_limit) Then Infinite_loop(uLocals)
  End If


' Reached by fall-through too. Error 0 clears the error and resumes the failing statement, error 5
' only sounds an alert, and any other error is shown to the user while the app is not terminating.
Trap_error:
  uLocals.Error_number = Err.Number
  uLocals.Error_description = Err.Description
  uLocals.Error_source = Err.Source

  If Err.Number <> 0 Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Failed"
    uLocals.Success = udtBoolean_extended.False_

    uError.Count += 1
    If (uLocals.Error_count >= udtError.Infinite_loop_limit) Or (uError.Count >= udtError.Infinite_loop_limit) Then Infinite_loop(uLocals)

    If (uApp.Terminating = 0) Then
      Select Case uLocals.Error_number
        Case 0
          Error_clear(uLocals, False)
          Resume
        Case 5
          Sound_alert(False)
        Case Else
          Stop
          Error_display(uLocals)
      End Select
    End If
  End If

  If (uLocals.Status = "Cancelled") Or (uLocals.Status = "Failed") Then
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Status = "Completion"
    uLocals.Action = uLocals.Status
  End If

  'success
  If uOp.Event_ <> "" And uLocals.Error_count = 0 And uError.Number = 0 And uApp.Terminating = 0 Then
    uLocals.Success = udtBoolean_extended.True_
  End If

  Log_write(uLocals, 2, False)
  uOp.Subr = uLocals.Subr


  ' Records when the distribution ran in the main form's text box.
  frmMain.txtKernel_distribute.Text = Date.Today & ", " & TimeOfDay

' Every exit passes through here. The progress bar is reset only outside form initialisation, so
' steps added during initialisation stay in the running total.
Finalisation:
  If uOp.Form_initialising = True Then
  Else
    uApp.Progressbar_show = False
    uApp.Progressbar_step = 0
    uApp.Progressbar_steps_total = 0

  End If
  frmMain.ToolStripProgressBar1_set(True)

  uOp.Subr = ""

  If uLocals.Success = udtBoolean_extended.True_ Then
    uOp.Success = True
  Else
    uOp.Success = False

  End If
End Sub

''' <summary>
''' Builds the copy source (the template folder, or its Resources subfolder when tResources is True)
''' and copies tFile to six projects in a fixed order. Each failure is counted, but copying
''' continues to the remaining destinations.
''' </summary>
Public Sub Kernel_distribute_sub_01(ByRef tFile As udtFile, Optional tResources As Boolean = False)
  '2016.1019
  Dim sDevelopment_root_path As String = ""
  Dim sDevelopment_root_path_2 As String = ""
  Dim uLocals As New udtLocals


  'determine root path for development, where the application is
  sDevelopment_root_path = uLIS.Development_path & "\Dept 11A-2, Application development"
  sDevelopment_root_path_2 = uLIS.Development_path & "\Dept 11A-5, Clients' software\Clients"

  'set destination paths
  Dim iDevelopment_path As String = sDevelopment_root_path & "\Template\Template\"
  Dim iSeer_path As String = sDevelopment_root_path & "\Seer\Windows application\Seer\Seer\"
  Dim iLISserver_path As String = sDevelopment_root_path & "\LIS server\LIS server\LIS server\"
  Dim iFinancier_path As String = sDevelopment_root_path & "\Financier\Financier\Financier\"
  Dim iFinancier_path_commercial_edition As String = sDevelopment_root_path & "\Financier Commercial Edition\Financier Commercial Edition\Financier Commercial Edition\"
  Dim iCharacter_sheet_path As String = sDevelopment_root_path_2 & "\Northgate Games\Northgate r.p.g. character sheet, VB\Northgate\"
  Dim iKernel_contacts_merge_path As String = sDevelopment_root_path & "\Contacts merge\Contacts_merge\"

  tFile.Copy_source = iDevelopment_path & tFile.File_name
  If tResources = True Then
    tFile.Copy_source = iDevelopment_path & "Resources\" & tFile.File_name
  End If

  Kernel_distribute_sub_02(tFile, iLISserver_path, tResources)
  ' uOp.Success is reset to False after every check, so each check reads only the result of the
  ' copy just before it.
  If uOp.Success = False Then
    Stop
    uLocals.Error_count += 1
    ' Only the first destination marks the status as Failed; the later ones mark it Cancelled.
    ' Either status makes the final result False.
    uLocals.Status = "Failed"
    uLocals.Success = udtBoolean_extended.False_
  End If
  uOp.Success = False

  Kernel_distribute_sub_02(tFile, iSeer_path, tResources)
  If uOp.Success = False Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Cancelled"
    uLocals.Success = udtBoolean_extended.False_
  End If
  uOp.Success = False


  Kernel_distribute_sub_02(tFile, iFinancier_path, tResources)
  If uOp.Success = False Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Cancelled"
    uLocals.Success = udtBoolean_extended.False_
  End If
  uOp.Success = False


  Kernel_distribute_sub_02(tFile, iFinancier_path_commercial_edition, tResources)
  If uOp.Success = False Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Cancelled"
    uLocals.Success = udtBoolean_extended.False_
  End If
  uOp.Success = False


  Kernel_distribute_sub_02(tFile, iCharacter_sheet_path, tResources)
  If uOp.Success = False Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Cancelled"
    uLocals.Success = udtBoolean_extended.False_
  End If
  uOp.Success = False


  Kernel_distribute_sub_02(tFile, iKernel_contacts_merge_path, tResources)
  If uOp.Success = False Then
    Stop
    uLocals.Error_count += 1
    uLocals.Status = "Cancelled"
    uLocals.Success = udtBoolean_extended.False_
  End If
  uOp.Success = False


  frmMain.ToolStripProgressBar1_set(True)

  If (uLocals.Error_count > 0) Or (uLocals.Status = "Cancelled") Or (uLocals.Status = "Failed") Or (uOp.Event_ = "") Or (uError.Number <> 0) Or (uApp.Terminating > 0) = True Then
    uLocals.Success = udtBoolean_extended.False_
  Else
    uLocals.Success = udtBoolean_extended.True_
  End If


  If uLocals.Success = udtBoolean_extended.True_ Then
    uOp.Success = True
  Else
    uOp.Success = False

  End If

End Sub


''' <summary>
''' tPath_dest is passed ByVal, so adding the Resources folder here does not change the caller's
''' path for its next destination.
''' </summary>
Public Sub Kernel_distribute_sub_02(ByRef tFile As udtFile, ByVal tPath_dest As String, tResources As Boolean)


  Dim uLocals As New udtLocals


  If tResources = True Then
    tPath_dest = tPath_dest & "Resources\"
  End If


  'determine if destination exists
  If Dir(tPath_dest, FileAttribute.Directory) = "" Then
    Stop

    IO.Directory.CreateDirectory(tPath_dest)
  End If


  'per file
  tFile.Copy_destination = tPath_dest & tFile.File_name
  ' The copy is attempted only if the source file exists; otherwise this destination is reported
  ' as failed and nothing is written.
  If Dir(tFile.Copy_source, FileAttribute.Normal) = "" Then
    Stop
    uLocals.Success = udtBoolean_extended.False_
  Else
    FileCopy(tFile.Copy_source, tFile.Copy_destination)
    uLocals.Success = udtBoolean_extended.True_
  End If
  ' Copy_destination is cleared after each copy, so that the next destination's path cannot reuse
  ' this one.
  tFile.Copy_destination = ""

  frmMain.ToolStripProgressBar1_set(True)

  If uLocals.Success = udtBoolean_extended.True_ Then
    uOp.Success = True
  Else
    uOp.Success = False

  End If
End Sub


''' <summary>
''' Shows the message box, input box and chooser dialogues in turn, each only when no dialogue is
''' still visible or active. It then places a new dialogue form inside the Home tab as a child
''' control.
''' </summary>
Public Sub Dialogue_behaviour_testing()

  Dim dDialogue As frmDialogue
  Dim uLocals As New udtLocals

  uLocals.Subr = "Dialogue behaviour testing"
  Stop

  uLocals.Action = "2019.12.05, dialogue behaviour testing"
  uLocals.Response = Nothing
  uLocals.Response = Msgbox_LIS("Hello world.", udtAlert_types.Information, udtDialogue_types.Okay_only, frmMain.txtHome_description, udtDialogue_position.Top_left)


  If frmDialogue.Visible = True Or uDialogue.Active = True Then
  Else


    Stop
    uLocals.Action = "2019.12.05, dialogue behaviour testing"
    uLocals.Response = Nothing
    uLocals.Response = Inputbox_LIS("Hello world.", "Hello back.", frmMain.txtHome_description, udtDialogue_position.Top_left)


    If frmDialogue.Visible = True Or uDialogue.Active = True Then
    Else


      Stop
      uLocals.Action = "2019.12.05, dialogue behaviour testing"

      uLocals.Response = Nothing

      ' The chooser's choices are added to the shared frmDialogue combo box before
      ' Input_chooser_LIS shows it.
      frmDialogue.cboDialogue_response.Items.Add("1")
      frmDialogue.cboDialogue_response.Items.Add("2")
      uLocals.Response = Input_chooser_LIS("Hello world.", frmMain.txtHome_description, udtDialogue_position.Top_left)

      If frmDialogue.Visible = True Or uDialogue.Active = True Then
      Else

        uLocals.Response = Nothing

        uLocals.Action = "2019.12.05, dialogue behaviour testing"
        If uLocals.Error_count > 0 Or uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Or uLocals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then
          uLocals.Success = udtBoolean_extended.False_
        Else
          uLocals.Success = udtBoolean_extended.True_
        End If
        Log_write(uLocals, 0, False)

      End If
    End If
  End If


  Stop
  uLocals.Action = "Test TopMost = True"

  uDialogue.Alert = udtAlert_types.Information
  uDialogue.Dialogue_type = udtDialogue_types.Okay_only
  uDialogue.Parent = frmMain.tabHome
  uDialogue.Prompt = "Hello world"
  uDialogue.Position = udtDialogue_position.Top_left

  dDialogue = New frmDialogue()
  dDialogue.Enabled = True
  dDialogue.IsMdiContainer = False
  ' A form must have TopLevel set to False before it can be added to another control's Controls
  ' collection, as the following lines do.
  dDialogue.TopLevel = False
  dDialogue.Parent = frmMain.tabHome
  dDialogue.Visible = True
  dDialogue.Parent.Controls.Add(dDialogue)

  uOp.Subr = ""

End Sub


End Module
