' Works out country and currency settings for the running system, and runs the one-time setup
' checks needed before first use. Country_detect starts from .NET's current region, replaces
' currency names and codes from a table of six region codes, then tries a database lookup and a
' web scrape while values are still missing, and optionally stores the result in uActive.
' First_run runs only while uApp.First_run_completed_date holds the null date: it makes folders,
' ensures the memory databases exist, checks resources, runs local setup, and re-runs itself if
' any step reports a change. Both routines report through the shared uOp: callees set Success,
' which the caller reads and then resets to False, while an empty Event_ or a nonzero
' uError.Number marks failure.
Imports System.IO
Imports Template.Declarations_common

Partial Module Kernel_common

#Region "Country"
    ''' <summary>
    ''' Attempts to detect the system's country and set the country details if possible
    ''' </summary>
    ''' <param name="tCountry">String. The country to set the system to ( default = "").&lt;br/&gt;
    ''' When empty, the country is taken from the system's current region.</param>
    ''' <param name="tSet_active">Boolean. Optional. Set to true to persist the settings (<see cref="uActive"/> country and currency fields)</param>
    Public Sub Country_detect(ByVal tCountry As String, Optional ByVal tSet_active As Boolean = False)

        ' Locals carries the subroutine name, current action, status, error count and success flag
        ' that Log_write records at the end.
        Dim Locals As New udtLocals

        Dim Currency_english_name As String
        ' Currency_format starts empty and nothing fills it before the test below, so that test is
        ' always true and the region-code table is always consulted.
        Dim Currency_format As String = vbNullString
        Dim Currency_native_name As String
        Dim Currency_symbol As String
        Dim Currency_tla As String
        Dim Display_name As String
        Dim English_name As String
        Dim Name As String
        Dim Native_name As String
        ' Telephone_code and Note exist only to be passed to
        ' Country_detect_from_uMemory_ProgFiles.
        Dim Telephone_code As String = vbNullString
        Dim Note As String = ""

        Locals.Subr = "Detect country"
        ' uOp.Subr names the running subroutine in shared state; it is set again after each call
        ' out, because callees put their own name there, and cleared to "" on exit.
        uOp.Subr = Locals.Subr

        Locals.Action = "Detect system values"

        Currency_english_name = System.Globalization.RegionInfo.CurrentRegion.CurrencyEnglishName      ' E.g. "US Dollar"
        Currency_native_name = System.Globalization.RegionInfo.CurrentRegion.CurrencyNativeName        ' E.g. "US Dollar"
        Currency_tla = System.Globalization.RegionInfo.CurrentRegion.ISOCurrencySymbol                 ' E.g. "USD"
        Currency_symbol = System.Globalization.RegionInfo.CurrentRegion.CurrencySymbol                 ' E.g. "$"
        Display_name = System.Globalization.RegionInfo.CurrentRegion.DisplayName                       ' E.g. "United States"
        English_name = System.Globalization.RegionInfo.CurrentRegion.EnglishName                       ' E.g. "United States"
        Name = System.Globalization.RegionInfo.CurrentRegion.Name                                      ' E.g. "US"
        Native_name = System.Globalization.RegionInfo.CurrentRegion.NativeName                          ' E.g. "United States"
        ' A country other than the system region's takes none of the region's values; the lookups
        ' below are left to find its own.
        If tCountry <> "" And tCountry <> Display_name And tCountry <> English_name Then Name = "" : English_name = "" : Currency_tla = "" : Currency_symbol = ""

        If tCountry = "" Or Currency_tla = "" Or Currency_format = "" Or Currency_symbol = "" Then
            ' Name is the current region's two-letter code, or "" for a country passed in that is
            ' not the region's.
            Select Case Name

                ' Each listed code replaces the region's currency names and three-letter code with
                ' the program's own spellings, but keeps the region's currency symbol; tCountry
                ' and English_name are filled only when empty. For example, on a US system with
                ' tCountry "", tCountry becomes "United States", Currency_tla becomes "USd", the
                ' symbol stays "$" and the format takes two decimals.
                Case "AU"

                    If tCountry = "" Then _
                        tCountry = "Australia"

                    If English_name = "" Then _
                        English_name = tCountry

                    Currency_english_name = "Au dollar"
                    Currency_native_name = Currency_english_name
                    Currency_tla = "AUd"

                    If Currency_format = "" Then _
                        Currency_format = "##,###,###,##0.00"

                Case "GB"

                    If tCountry = "" Then _
                        tCountry = "United Kingdom of Great Britain and Northern Ireland"

                    If English_name = "" Then _
                        English_name = tCountry

                    Currency_english_name = "G.B. pound"
                    Currency_native_name = Currency_english_name
                    Currency_tla = "GBp"

                    If Currency_format = "" Then _
                        Currency_format = "##,###,###,##0.00"

                Case "IE"

                    If tCountry = "" Then _
                        tCountry = "Ireland"

                    If English_name = "" Then _
                        English_name = tCountry

                    Currency_english_name = "Euro"
                    Currency_native_name = Currency_english_name
                    Currency_tla = "EUR"

                    If Currency_format = "" Then _
                        Currency_format = "##,###,###,##0.00"

                Case "JP"

                    If tCountry = "" Then _
                        tCountry = "Japan"

                    If English_name = "" Then _
                        English_name = tCountry

                    Currency_english_name = "Japanese yen"
                    Currency_native_name = Currency_english_name
                    Currency_tla = "Jpy"

                    ' Yen amounts are formatted with no decimal places, unlike the other
                    ' currencies.
                    If Currency_format = "" Then _
                        Currency_format = "##,###,###,##0"

                Case "NZ"

                    If tCountry = "" Then _
                        tCountry = "New Zealand"

                    If English_name = "" Then _
                        English_name = tCountry

                    Currency_english_name = "N.Z. dollar"
                    Currency_native_name = Currency_english_name
                    Currency_tla = "NZd"

                    If Currency_format = "" Then _
                        Currency_format = "##,###,###,##0.00"

                Case "US"

                    If tCountry = "" Then _
                        tCountry = "United States"

                    If English_name = "" Then _
                        English_name = tCountry

                    Currency_english_name = "U.S. dollar"
                    Currency_native_name = Currency_english_name
                    Currency_tla = "USd"

                    If Currency_format = "" Then _
                        Currency_format = "##,###,###,##0.00"

                ' Reached for any region code not listed, and for any tCountry that is not the
                ' region's own, because Name was cleared. For example, with tCountry "France" on a
                ' US system, English_name becomes "France" and the format gets the two-decimal
                ' default, but Currency_tla and Currency_symbol stay "", so the lookups below run.
                Case Else

                    Stop
                    Locals.Action = "Set default values"

                    If tCountry = "" Then _
                        tCountry = System.Globalization.RegionInfo.CurrentRegion.DisplayName

                    If English_name = "" Then _
                        English_name = tCountry

                    If Currency_format = "" Then _
                        Currency_format = "##,###,###,##0.00"

            End Select
        End If

        ' Fallbacks run only while the country, currency code or symbol is still missing: first
        ' the program-files database, then a web scrape, each tried only if the earlier one left a
        ' gap.
        If tCountry = "" Or Currency_tla = "" Or Currency_symbol = "" Then

            Stop

            ' The database lookup is skipped when the program-files database name is empty or set
            ' to "Off".
            If Not uMemory_ProgFiles.Database = "" And Not uMemory_ProgFiles.Database = "Off" Then

                Call Country_detect_from_uMemory_ProgFiles(tCountry, Name, Currency_tla, Currency_format, Currency_symbol, Telephone_code, Note)
                ' Restored because the called routine sets its own name in uOp.Subr.
                uOp.Subr = Locals.Subr

            End If

            If tCountry = "" Or Currency_tla = "" Or Currency_symbol = "" Then

                Web_common.Country_settings_scrape()
                uOp.Subr = Locals.Subr

            End If

            ' A value still missing after both fallbacks counts as a failure, and the jump to
            ' GetOut skips the final check and the save.
            If tCountry = "" Or Currency_tla = "" Or Currency_symbol = "" Then
                Stop
                Locals.Error_count = Locals.Error_count + 1
                Locals.Status = "Failed"
                Locals.Success = udtBoolean_extended.False_
                GoTo GetOut
            End If

        End If

        ' Final gate: every value the save uses, including the format, must be set, or nothing is
        ' stored.
        If tCountry = "" Or English_name = "" Or Currency_tla = "" Or Currency_symbol = "" Or Currency_format = "" Or Currency_symbol = "" Then
            Stop
            Locals.Error_count = Locals.Error_count + 1
            Locals.Status = "Failed"
            Locals.Success = udtBoolean_extended.False_
        Else
            ' Runs only when asked to persist. Each uActive field is written only when it differs,
            ' and any write flags the user preferences as changed; equal values leave the flag
            ' untouched.
            If tSet_active Then

                ' The stored country is the English name: the region's own, or tCountry when that
                ' is another country.
                If uActive.Country <> English_name Then
                    uActive.Country = English_name
                    uUser.Preferences_changed = True
                End If

                If uActive.Currency_tla <> Currency_tla Then
                    uActive.Currency_tla = Currency_tla
                    uUser.Preferences_changed = True
                End If

                If uActive.Currency_format <> Currency_format Then
                    uActive.Currency_format = Currency_format
                    uUser.Preferences_changed = True
                End If

                If uActive.Currency_symbol <> Currency_symbol Then
                    uActive.Currency_symbol = Currency_symbol
                    uUser.Preferences_changed = True
                End If

            End If
        End If

GetOut:
        ' An empty uOp.Event_ or a nonzero uError.Number from anywhere before this point marks the
        ' call as failed, even if every value was found.
        If uOp.Event_ = "" Or uError.Number <> 0 Then
            Stop
            Locals.Success = udtBoolean_extended.False_
        End If
        ' Cancelled is folded into Failed; any other status becomes Completion for the log.
        If Locals.Status = "Cancelled" Or Locals.Status = "Failed" Then
            Locals.Status = "Failed"
            Locals.Success = udtBoolean_extended.False_
        Else
            Locals.Status = "Completion"
        End If
        If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Then
            Locals.Success = udtBoolean_extended.False_
        Else
            Locals.Success = udtBoolean_extended.True_
        End If
        ' The outcome is logged, then uOp.Subr is cleared and the result is copied into
        ' uOp.Success, which is how callers read it.
        Call Log_write(Locals, 0, False)

        uOp.Subr = ""

        If Locals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub
#End Region

#Region "First run"
    ''' <summary>
    ''' Carries out a number of checks and tasks that are required before the software is first used.
    ''' </summary>
    ''' <remarks>
    ''' Checks progress against uApp.First_run_completed_date.
    ''' </remarks>
    Sub First_run()

        Dim Locals As New udtLocals

        Dim TargetFile As New udtFile

        Dim Database_needs_creating As Boolean = False

        Dim PreviousCalledFrom As String

        Locals.Subr = "First run"
        Locals.Status = "Initiation"

        With uApp

            ' Date_null (#1/1/1904#) means first run not yet completed. Any other date skips all
            ' checks and returns success at once.
            If .First_run_completed_date = udtuStandard_texts.Date_null Then

                ' There are four counted steps: make folders, the memory database check, resources
                ' and the local run; the development-machine file check adds a fifth. The
                ' completion date is written only when Steps_completed reaches this total.
                Locals.Steps_to_complete = 4

                PreviousCalledFrom = uOp.Called_from
                uOp.Subr = Locals.Subr
                uOp.Called_from = Locals.Subr

                ' When the app-data folder exists, a log entry is written first and its
                ' uOp.Success is checked; the flag is then reset to False so the next callee's
                ' result is not mistaken for this one.
                If Not Dir(.Appdata_path, vbDirectory) = "" Then

                    Log_write(Locals, 0, False)
                    If Not uOp.Success Then
                        Stop
                        Locals.Error_count = Locals.Error_count + 1
                        Locals.Status = "Failed"
                        Locals.Success = udtBoolean_extended.False_
                        GoTo GetOut
                    Else
                        uOp.Success = False
                    End If

                End If

                ' From here on, any run-time error jumps to ErrorTrap, which records the Err
                ' details.
                On Error GoTo ErrorTrap

                Call frmMain.Statuslabel1_set(Locals.Subr & " check.", False)
                Call frmMain.txtDiagnostic_result_append(Locals.Subr & " check initiation." & vbNewLine)

                uApp.First_run_in_progress = True

                ' Widens the progress bar by five fixed steps, plus one per resource and one more.
                ' For example, 3 resources add 5 + 3 + 1 = 9 steps.
                .Progressbar_steps_total = .Progressbar_steps_total + 5

                If Not IsNothing(.Resources) Then _
                .Progressbar_steps_total = .Progressbar_steps_total + .Resources.Length + 1

                Locals.Status = ""

                Locals.Action = "Main start"

                .Email_udt.Smtp_working = True

                Locals.Action = "Call First run make folders"
                uOp.Called_from = Locals.Subr
                Call First_run_make_folders(Locals.Changed)
                If Not uOp.Success Then
                    Stop
                    Locals.Error_count = Locals.Error_count + 1
                    Locals.Status = "Failed"
                    Locals.Success = udtBoolean_extended.False_
                    GoTo GetOut
                Else
                    uOp.Success = False
                End If
                ' A dialogue left open by the step ends the run early through GetOutOut, bypassing
                ' the GetOut error tally; with steps still short, the completion date is not
                ' written.
                If uDialogue.Active Then GoTo GetOutOut

                Locals.Steps_completed = Locals.Steps_completed + 1

                If Not File_properties_determine_fn(TargetFile) Then Stop

                uOp.Subr = Locals.Subr

                Call frmMain.Statuslabel1_set(Locals.Subr & " check.", False)

                Locals.Action = "Check Memory"

                Call frmMain.txtDiagnostic_result_append(Locals.Subr & ": check memory exists.")

                Database_needs_creating = False

                ' With no working database name yet, Memory_instantiate supplies one; failure
                ' there, or termination under way, ends the run.
                If uMemory.Database = "" Then

                    Locals.Action = "Call Memory instantiate to get the database name"

                    Call Memory_instantiate()

                    If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then
                        Stop
                        Locals.Error_count = Locals.Error_count + 1
                        Locals.Status = "Failed"
                        Locals.Success = udtBoolean_extended.False_
                        GoTo GetOut
                    Else
                        uOp.Success = False
                    End If

                End If

                ' A missing working database file, or a program-files database that is named but
                ' does not exist, both lead to Memory_create.
                If Not File.Exists(uMemory.Database) Then
                    ' Working database not found. Enable a working database to be created. 
                    Database_needs_creating = True
                End If

                If uMemory_ProgFiles.Database <> "" AndAlso Not File.Exists(uMemory_ProgFiles.Database) Then
                    ' Working database not found. Enable a working database to be created. 
                    Database_needs_creating = True
                End If

                If Database_needs_creating Then

                    Call frmMain.txtDiagnostic_result_append(vbNewLine)
                    uOp.Called_from = uOp.Subr
                    Call Memory_create(Locals.Changed)
                    uOp.Subr = Locals.Subr

                    ' On a testing machine early in startup with no My_dox path, Memory_create's
                    ' result is not checked. The step is not counted and Continue_ is set, so
                    ' GetOut does not treat the run as failed; the step total is not reached, so
                    ' the completion date stays unset.
                    If uMachine.Testing_machine And uUser.My_dox = "" And uApp.Startup_sequence < 10 Then
                        Locals.Action = "Memory_create tried to copy a uMemory database from OneDrive, but failed because I don't know where OneDrive is yet."
                        Locals.Continue_ = True
                    Else

                        If Not uOp.Success Then
                            Stop
                            Locals.Error_count = Locals.Error_count + 1
                            Locals.Status = "Failed"
                            Locals.Success = udtBoolean_extended.False_
                            GoTo GetOut
                        Else
                            uOp.Success = False
                        End If

                        Locals.Steps_completed = Locals.Steps_completed + 1

                        Call frmMain.Statuslabel1_set("", False)
                        Call frmMain.txtDiagnostic_result_append(" Passed." & vbNewLine)

                    End If

                Else

                    Locals.Steps_completed = Locals.Steps_completed + 1

                End If

                ' Reset after either branch so the resource check starts from False.
                uOp.Success = False

                Call frmMain.Statuslabel1_set("", False)

                Locals.Action = "Check resources"
                uOp.Called_from = Locals.Subr
                Call First_run_check_resources(Locals.Changed)
                uOp.Subr = Locals.Subr
                ' The resource check must both set uOp.Success and leave uOp.Event_ non-empty.
                If uOp.Event_ = "" Or Not uOp.Success Then
                    Stop
                    Locals.Error_count = Locals.Error_count + 1
                    Locals.Success = udtBoolean_extended.False_
                    GoTo GetOut
                End If
                If uDialogue.Active Then GoTo GetOutOut

                Locals.Steps_completed = Locals.Steps_completed + 1

                uOp.Success = False

                ' Development machines also check that LIS_memory_common.mdb exists under
                ' uLIS.Resources_path. A missing file sets Changed, which triggers the re-check
                ' below, and the step still counts.
                If uMachine.Development_machine Then

                    Locals.Steps_to_complete = Locals.Steps_to_complete + 1

                    TargetFile.File_name = "LIS_memory_common.mdb"
                    Locals.Action = "Check " & TargetFile.File_name

                    Call frmMain.txtDiagnostic_result_append(Locals.Subr & ": check memory: " & TargetFile.File_name & ".")

                    TargetFile.File_full_name = uLIS.Resources_path & "\" & TargetFile.File_name

                    If Dir(TargetFile.File_full_name, vbNormal) = "" Then
                        Stop

                        Locals.Changed = True
                    End If

                    Locals.Steps_completed = Locals.Steps_completed + 1

                    Call frmMain.txtDiagnostic_result_append(" Passed." & vbNewLine)

                End If

                Locals.Action = "Call First run local"

                Call First_run_local(Locals.Changed)
                uOp.Subr = Locals.Subr

                If Not uOp.Success Then
                    Stop
                    Locals.Error_count = Locals.Error_count + 1
                    Locals.Success = udtBoolean_extended.False_
                    GoTo GetOut
                End If

                Locals.Steps_completed = Locals.Steps_completed + 1

                uOp.Success = False

                ' Any step that reported a change makes First_run call itself. The completion date
                ' is still the null date here, so the inner call repeats every check; this call
                ' then goes on to its own GetOut.
                If Locals.Changed Then

                    Locals.Action = "Re-check all."
                    uOp.Success = False

                    Call frmMain.txtDiagnostic_result_append(Locals.Action & vbNewLine)

                    Call First_run()

                End If

' Reached by a jump on failure or by falling through on success; it then falls into ErrorTrap,
' where Err.Number is 0 unless an error was raised.
GetOut:

                ' And binds tighter than Or, so Continue_ suppresses the failure branch for error
                ' count, status and success, but an empty uOp.Event_ still counts as failure.
                If Not Locals.Continue_ And (Locals.Error_count <> 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_) Or uOp.Event_ = "" Then

                    Stop

                    Locals.Success = udtBoolean_extended.False_

                    ' uError.Count is shared across calls, so failures repeated across recursive
                    ' re-checks build toward Infinite_loop_limit, where Infinite_loop is called.
                    uError.Count = uError.Count + 1

                    If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Locals)

                End If

                '##########
ErrorTrap:
                '##########

                Locals.Error_number = Err.Number
                Locals.Error_description = Err.Description
                Locals.Error_source = Err.Source

                If Err.Number <> 0 Then
                    Stop
                    Locals.Error_count = Locals.Error_count + 1
                    Locals.Success = udtBoolean_extended.False_
                    If Locals.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Call Infinite_loop(Locals)
                    ' The error is shown only when the app is not terminating.
                    If uApp.Terminating = 0 Then
                        Select Case Locals.Error_number
                            Case Else
                                Stop
                                Call Error_display(Locals)
                                GoTo GetOutOut
                        End Select
                    End If
                End If

GetOutOut:

                ' Credentials held in uCrypt are blanked on every path that reaches here, success
                ' or failure.
                uCrypt.User_name = ""
                uCrypt.Password = ""

                ' During initialisation, a speech setting of 0 is raised to 1.
                If uApp.Initialising And uUser.Speech = 0 Then uUser.Speech = 1

                ' Status is set to Completion before the test, so the outcome rests on the error
                ' count, Locals.Success, the event, the error number and termination.
                Locals.Status = "Completion"

                If Locals.Error_count > 0 Or Locals.Status = "Cancelled" Or Locals.Status = "Failed" Or Locals.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > 0 Then

                    Locals.Success = udtBoolean_extended.False_

                Else

                    Locals.Success = udtBoolean_extended.True_

                    ' For example, 4 of 4 steps completed records today's date and flags
                    ' preferences for saving; 3 of 4 can still report success but leaves the date
                    ' null, so the checks run again next time.
                    If Locals.Steps_completed = Locals.Steps_to_complete Then

                        uApp.First_run_completed_date = Date.Today

                        uUser.Preferences_changed = True

                    End If
                End If

                Call Log_write(Locals, 0, False)
                uOp.Subr = Locals.Subr

                Call frmMain.ToolStripProgressBar1_set(True)

                Call frmMain.txtDiagnostic_result_append(Locals.Subr & " check completion." & vbNewLine & vbNewLine)

            Else

                ' First run is already completed, so none of the checks run.
                uOp.Success = True

            End If
        End With

        ' uOp.Success is finally taken from Locals.Success, overriding the value set in either
        ' branch above.
        uOp.Subr = ""

        If Locals.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub
#End Region

End Module
