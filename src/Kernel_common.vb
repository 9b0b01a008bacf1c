' Drives application start-up through a resumable series of numbered stages and records what the
' host machine offers. Environment_determine walks stages 7 to 26, each guarded by
' uApp.Startup_sequence, so a call that stops early because a dialogue is open resumes at the
' first unfinished stage on the next call. Each checked stage calls a routine that reports through
' the shared uOp, uError and uApp state; the stage is accepted only if uOp.Success came back True
' with an event name set, and uOp.Success is then cleared for the next stage.
' Operating_system_detect fills uMachine, uUser and uApp layout values from the OS version, and
' Culture_detect records the date format and logs the culture it read.
Imports System.IO.Directory

Partial Module Kernel_common
    ''' <summary>
    ''' Win32 shell function declared with Auto, so the runtime picks the ANSI or Unicode entry
    ''' point; the result comes back as an IntPtr.
    ''' </summary>
    Public Declare Auto Function ShellExecute Lib "Shell32" Alias "ShellExecute" (ByVal hwnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal pParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr
    ''' <summary>
    ''' Version stamp of this module, held as a Date literal rather than a number.
    ''' </summary>
    Public Const cKernel_common_version As Date = #5/23/2021#
    Private mModule As New Collection
    ''' <summary>
    ''' One speech synthesizer shared by the whole program, created when the module initialises so
    ''' callers need not build their own.
    ''' </summary>
    Public mSpeech As New System.Speech.Synthesis.SpeechSynthesizer

    ''' <summary>
    ''' Runs the start-up stages in order and leaves uOp.Success True only when every stage ran
    ''' without error, termination or cancellation. It can be called again: stages already reached
    ''' are skipped and work resumes at the first stage whose number is above Startup_sequence.
    ''' </summary>
    Public Sub Environment_determine()
        ' uL gathers this call's action, status, error count and success, both for logging and for
        ' the final verdict at Finish.
        Dim uL As udtLocals = Nothing
        uL.Subr = "Detect environment"
        ' Marks this routine as the caller so later routines log under it; Finish clears it only
        ' if it still holds this name.
        uOp.Called_from = uL.Subr

        '   Initiation
        uL.Action = "Initiation"
        uL.Status = "Initiation"
        uApp.Initialising = True

        ' From here any run-time error jumps to ErrHandler. The labels below also fall through in
        ' order, so a normal run passes ErrExit and ErrHandler before it reaches Finish.
        On Error GoTo ErrHandler
        '===============================================================================================================================
        '   Kernel pre
        uL.Action = "Set variables"

        ' Stages 7 to 15 initialise shared objects with no success check; raising Startup_sequence
        ' past a stage's number stops it repeating. For example, a value of 12 on entry skips the
        ' uLIS through uCrypt stages and starts at uUser.
        If uApp.Startup_sequence < 7 Then
            uL.Action = "Set uLIS"
            uLIS.Initialise()
            uApp.Startup_sequence = 7
        End If

        If uApp.Startup_sequence < 8 Then
            uL.Action = "Set uMachine"
            uMachine.Initialise()
            uApp.Startup_sequence = 8
        End If

        If uApp.Startup_sequence < 9 Then
            uL.Action = "Kernel local pre"
            Kernel_local_pre()
            ' Kernel_local_pre is not checked, but uOp.Success is cleared so the next checked
            ' stage cannot inherit its result.
            uOp.Success = False
            uApp.Startup_sequence = 9
        End If

        If uApp.Startup_sequence < 10 Then
            uL.Action = "Set uApp"
            uApp.Initialise()
            uApp.Startup_sequence = 10
        End If

        If uApp.Startup_sequence < 11 Then
            uL.Action = "Set table names"
            uTables.Initialise()
            uApp.Startup_sequence = 11
        End If

        If uApp.Startup_sequence < 12 Then
            uL.Action = "Set uCrypt"
            uCrypt.Initialise()
            uApp.Startup_sequence = 12
        End If

        If uApp.Startup_sequence < 13 Then
            uL.Action = "Set uUser"
            uUser.Initialisation(0)
            uApp.Startup_sequence = 13
        End If

        If uApp.Startup_sequence < 14 Then
            uL.Action = "Set uActive"
            uActive.Initialise()
            uApp.Startup_sequence = 14
        End If

        If uApp.Startup_sequence < 15 Then
            uL.Action = "Set uCon_help"
            uCon_help.Initialise()
            uApp.Startup_sequence = 15
        End If

        uL.Action = "Detect environment"
        ' OS detection has to come before the development-path line below, because it is what sets
        ' uUser.My_dox.
        If uApp.Startup_sequence < 16 Then
            uL.Action = "Set operating system version dependants"
            Operating_system_detect()

            uOp.Subr = uL.Subr

            ' With a dialogue open the routine leaves through Finish without advancing
            ' Startup_sequence, so the next call repeats this stage.
            If uDialogue.Active Then GoTo Finish
            ' Standard stage guard, used after each checked stage: the called routine must leave a
            ' non-empty uOp.Event_ and uOp.Success True, with no error number and no termination
            ' request. Otherwise the error count rises, status becomes Failed and control jumps to
            ' ErrExit.
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            ' Clearing uOp.Success after each accepted stage means every following routine has to
            ' set it again to pass its own guard.
            uOp.Success = False
            frmMain.Statuslabel1_set("", False)
            ' On any machine other than the named development machine, the development path is
            ' pointed at the documents folder chosen by Operating_system_detect.
            If uMachine.Name <> "DEVBOX-01" Then uLIS.Development_path = uUser.My_dox

            uApp.Startup_sequence = 16
        End If

        '=============================================================================================================================
        '   First entries in Log and Trace
        '   Some functions, such as "Installed_check" and "Version_check" broke their call level track as they depend on
        '       functions higher in the call stack. So that dependency will need to be factored out of those functions and this
        '       call moved to the Memory check subroutine

        '   Cannot post to person until "person" defined under "Setting variables"
        If uApp.Startup_sequence < 17 Then
            uL.Action = "Start-up sequence begins"
            uL.Success = udtBoolean_extended.True_
            ' The entry is logged as a success; the reset to Null below keeps this value from
            ' reaching the verdict at Finish.
            Log_write(uL, 0, False)

            '   Display result of checks

            If uDialogue.Active Then GoTo Finish
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uL.Success = udtBoolean_extended.Null
            uOp.Success = False
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 17
        End If
        '==============================================================================================================================
        '   Memory check
        '   Action is not logged until memory is created
        '   As the log heavily depends on X tables now, it can't be set up until this point

        If uApp.Startup_sequence < 18 Then
            uL.Action = "Memory instantiate"
            ' Memory_instantiate must succeed before stage 19 writes the first memory log entry,
            ' which is why the two stages run in this order.
            Memory_instantiate()

            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uOp.Success = False
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 18
        End If

        ' Reaching this line means no earlier guard failed, so status is cleared on every such
        ' pass, including passes that skipped the stages above.
        uL.Status = ""
        '==============================================================================================================================
        If uApp.Startup_sequence < 19 Then
            uOp.Called_from = uL.Subr

            '   Normal entries in Log
            uL.Action = "First Memory log entry"
            uL.Success = udtBoolean_extended.True_
            Log_write(uL, 0, False)

            '   Display result of checks

            If uDialogue.Active Then GoTo Finish
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uL.Success = udtBoolean_extended.Null
            uOp.Success = False
            uOp.Subr = uL.Subr
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 19
        End If

        If uApp.Startup_sequence < 20 Then
            '===================================================================================================================================
            '   Installation
            uL.Action = "Installed check"
            Installed_check()
            ' uOp.Subr is set back to this routine's name after the call, so later logging reports
            ' this routine.
            uOp.Subr = uL.Subr

            If uDialogue.Active Then GoTo Finish
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uOp.Success = False
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 20
        End If

        If uApp.Startup_sequence < 21 Then
            uL.Action = "Version check"
            Version_check("")
            If uDialogue.Active Then GoTo Finish
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uOp.Success = False
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 21
        End If

        ';================================================================================================================================
        '       Load preferences from database in to memory
        uL.Action = "Detect user settings and act on them"
        If uApp.Startup_sequence < 22 Then
            uL.Action = "Preferences load"
            ' The first-run date and user name tested below are read only after this load, so it
            ' has to stay ahead of them.
            Preferences_load(False)

            If uDialogue.Active Then GoTo Finish
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uOp.Success = False

            '===============================================================================================================================
            If uApp.First_run_in_progress = True Then
                '   So that any unpredictable Windows settings or restraints don't interfere with the First_run function
                uUser.Start_maximised = True
                uUser.Preferences_changed = True
            End If

            ' First_run runs only while the completed date still equals the null date constant. No
            ' dialogue check follows it, so its result goes straight to the guard.
            If uApp.First_run_completed_date = udtuStandard_texts.Date_null Then
                First_run()

                If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                    Stop
                    uL.Error_count += 1
                    uL.Status = "Failed"
                    uL.Success = udtBoolean_extended.False_
                    GoTo ErrExit 'Forces exit
                End If

                uOp.Success = False
            End If

            uOp.Called_from = uL.Subr

            ' Falls back to the Windows login name from the UserName environment variable; if that
            ' variable is absent, Environ$ returns an empty string and the name stays blank.
            If uUser.First_name = "" Then uUser.First_name = Environ$("UserName")
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 22
        End If

        ';===============================================================================================================================
        If uApp.Startup_sequence < 23 Then
            uL.Action = "Registration"
            ' Registration runs only after preferences and first-run handling, which are both done
            ' at stage 22.
            Registration()

            If uDialogue.Active Then GoTo Finish
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uOp.Success = False
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 23
        End If

        If uApp.Startup_sequence < 24 Then
            uL.Action = "Kernel local post"
            ' Kernel_local_post has no dialogue check, so a dialogue left open here is judged by
            ' the guard alone.
            Kernel_local_post()
            uOp.Subr = uL.Subr
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uOp.Success = False
            uOp.Called_from = uL.Subr
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 24
        End If

        '=================================================================================================================================
        '   Start-up completed. Run now also begins
        If uApp.Startup_sequence < 25 Then
            uL.Action = "Check run count"
            ' Run_count_check is the last checked stage before the session-begin entry is logged.
            Run_count_check()

            If uDialogue.Active Then GoTo Finish
            If uOp.Event_ = "" Or uOp.Success = False Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
                Stop
                uL.Error_count += 1
                uL.Status = "Failed"
                uL.Success = udtBoolean_extended.False_
                GoTo ErrExit 'Forces exit
            End If

            uOp.Success = False
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 25
        End If

        If uApp.Startup_sequence < 26 Then
            '=================================================================================================================================
            uL.Action = uApp.App_name & " session begin"
            uL.Success = udtBoolean_extended.True_  'This is required for the log
            ' The action text is built from the app's name; for example, an App_name of "Demo"
            ' logs the action "Demo session begin".
            Log_write(uL, 0, False)

            uL.Success = udtBoolean_extended.Null
            uOp.Success = False
            frmMain.Statuslabel1_set("", False)
            uApp.Startup_sequence = 26
        End If


        '==================================================================================================================================
ErrExit:

        ' Reached by GoTo from any failed guard or by falling through after stage 26, and an empty
        ' uOp.Event_ alone also counts as failure here. uError.Count is shared state, so failures
        ' on repeated calls add up toward the infinite-loop limit.
        If uL.Error_count <> 0 Or uL.Status = "Cancelled" Or uL.Status = "Failed" Or uOp.Event_ = "" Then
            Stop
            uL.Success = udtBoolean_extended.False_
            uError.Count += 1

            '   Other static variable error checks to avoid infinite errors
            '   Can not call Infinite_loop while uError.Count is incrimenting. It will set it to the value it is examining
            If uL.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                '   Something has gone terribly wrong with this function
                '   This function is embedded somewhere making THIS function never end (ouroboros)
                '   or frmFirst_run is akilter
                Infinite_loop(uL)
            End If
        End If

ErrHandler:

        ' The Err details are copied into uL before the test so that Error_display and
        ' Infinite_loop see them. On a normal fall-through Err.Number is 0, and the block below
        ' runs only if termination was requested.
        uL.Error_number = Err.Number
        uL.Error_description = Err.Description
        uL.Error_source = Err.Source
        If Err.Number <> 0 Or uApp.Terminating <> udtTerminating_levels.none Then
            Stop
            uL.Error_count += 1
            uL.Success = udtBoolean_extended.False_
            uError.Count += 1
            uError.Last_error_sub = uL.Subr

            '   Other static variable error checks to avoid infinite errors
            '   Can not call Infinite_loop while uError.Count is incrimenting. It will set it to the value it is examining
            If uL.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
                '   Something has gone terribly wrong with this function
                '   This function is embedded somewhere making THIS function never end (ouroboros)
                '   or frmFirst_run is akilter
                Infinite_loop(uL)
            End If

            ' Errors are handled by number only while no termination is under way; during
            ' termination the error is counted and the routine continues to Finish.
            If uApp.Terminating = udtTerminating_levels.none Then
                Select Case uL.Error_number
                    Case 0
                        Error_clear(uL, False)
                        Resume
                        Resume Next
                    Case 5
                        ' Error 5 gets special handling only when its description contains the
                        ' form-creation resource message; in that case the main form is closed
                        ' instead of the error being shown.
                        If InStr(Err.Description, "An error occurred creating the form. See Exception.InnerException for details. The error is: Could not find any resources appropriate for the specified culture or the neutral culture.") > 0 Then
                            '   Note that the frmMain may have generated an error and been hidden vice closed. However
                            '       the error originally occured after the first run dialogue completion
                            Stop
                            Sound_alert(False)
                            uL.Error_count += 1
                            uL.Success = udtBoolean_extended.False_
                            frmMain.Close()
                        Else
                            Stop
                            uL.Error_count += 1
                            uL.Success = udtBoolean_extended.False_
                            Error_display(uL)
                        End If
                    Case 75
                        '   Path not found. As this error is permitted, it was causing an infinite error
                        Resume Next
                    ' Any other error number is shown through Error_display, and the routine then
                    ' continues to Finish.
                    Case Else
                        Stop
                        Error_display(uL)
                End Select
            End If
        End If

Finish:

        uL.Action = "Ender full"
        ' Called_from is cleared only if this routine still owns it, so a caller name set by a
        ' nested routine is kept.
        If uOp.Called_from = uL.Subr Then uOp.Called_from = ""
        ' Any recorded failure, including an empty uOp.Event_, a pending error number or a
        ' termination request, turns the final verdict False; otherwise it is True.
        If uL.Error_count > 0 Or uL.Status = "Cancelled" Or uL.Status = "Failed" Or uL.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Or uApp.Terminating > udtTerminating_levels.none Then
            uL.Success = udtBoolean_extended.False_
        Else
            uL.Success = udtBoolean_extended.True_
        End If

        uOp.Subr = ""
        frmMain.Statuslabel1_set("", False)
        ' uOp.Success mirrors the verdict, so a caller can check this routine the same way this
        ' routine checks its stages.
        If uL.Success = udtBoolean_extended.True_ Then
            uOp.Success = True
        Else
            uOp.Success = False
        End If

    End Sub

    ''' <summary>
    ''' Reads the OS version into uMachine and picks folder paths and default window offsets by
    ''' major version, then sets uOp.Success True so the stage guard in Environment_determine
    ''' accepts it. Every major version reaches exactly one Case branch.
    ''' </summary>
    Private Sub Operating_system_detect()
        '//Written: 06-Sep-2016
        '   Based heaviliy on this: http://www.vbforums.com/showthread.php?292433-Visual-Basic-NET-Determining-Windows-version-using-Environment-OSVersion
        Dim u_win As String = Nothing '//Presentation
        Dim uL As udtLocals = Nothing

        uL.Subr = "Detect operating system"
        uOp.Subr = uL.Subr

        '***************************************************************************************
        '   Dynamically detect the environment

        uL.Action = "Set operating system version dependants"
        ' These locals capture the full version breakdown, bitness and descriptive strings; only
        ' the major and minor numbers stored below steer the choices.
        Dim OS_major As Short = System.Environment.OSVersion.Version.Major
        Dim OS_major_revision As Short = System.Environment.OSVersion.Version.MajorRevision
        Dim OS_minor As Short = System.Environment.OSVersion.Version.Minor
        Dim OS_minor_revision As Short = System.Environment.OSVersion.Version.MinorRevision
        Dim OS_build As Short = System.Environment.OSVersion.Version.Build
        Dim OS_revision As Short = System.Environment.OSVersion.Version.Revision
        Dim OS_version_string As String = System.Environment.OSVersion.VersionString
        Dim OS_info As String = My.Computer.Info.OSVersion
        Dim Is64BitOS As Boolean = System.Environment.Is64BitOperatingSystem
        Dim Is64BitProcess As Boolean = System.Environment.Is64BitProcess
        '       The numbers don't overlap: win 8 = 6.2; win7 = 6.1; win6 = 6.0: win5 = 5.1; win4 = 4.0
        uMachine.Os_major = System.Environment.OSVersion.Version.Major
        uMachine.Os_minor = System.Environment.OSVersion.Version.Minor

        ' Os_name starts as the full OSVersion text and is replaced only in the pre-5 and unknown
        ' branches.
        uMachine.Os_name = System.Environment.OSVersion.ToString

        ' Branches test the major version in ascending order, so major 6 reaches the <=6 branch
        ' while 7 through 10 reach the <=10 branch; anything above 10 counts as unknown.
        Select Case uMachine.Os_major
            '   Windows 98
            Case Is < 5
                uError.Message = "GalnoTor Systems " & uApp.App_name & " needs testing on this operating system."
                ' Warns the user in a top-most message box, then carries on with the older profile
                ' layout.
                Msgbox_LIS_top(uError.Message, udtAlert_types.Warning, udtDialogue_types.Okay_only, uL.Subr)
                '//Determine level of backward compatability...
                uMachine.Os_name = "<=Win98"
                '//Write directory paths...
                uUser.Appdata_path = Environ$("windir") & "\Profiles\" & Environment.UserName & "\Application Data"
            Case Is <= 6
                '   Windows Vista, 7, and 8
                Stop
                uMachine.Environment_known = True
                ' Documents under the user profile is the default here, and it may be replaced
                ' further down.
                uUser.My_dox = Environ$("Userprofile") & "\Documents"

                ' Minor 0 gives a default top of 25, and minor 1 or higher gives 40; for example,
                ' version 6.1 sets 40.
                Select Case uMachine.Os_minor
                    '   Windows Vista
                    Case Is = 0
                        '//Determine level of backward compatability...
                        uApp.Default_top = 25
                    Case Is >= 1
                        '   Windows 7 and 8
                        '//Determine level of backward compatability...
                        uApp.Default_top = 40
                    Case Else
                        Stop
                End Select

                '//Write directory paths...
                u_win = Replace(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "\Documents", "")
                ' Replace strips every "\Documents" from the personal folder path, so a path
                ' ending in \Users\a\Documents becomes \Users\a. Dir$ with the Directory attribute
                ' returns non-empty only when that folder exists, and only then does it replace
                ' My_dox.
                If Dir$(u_win, FileAttribute.Directory) <> "" Then uUser.My_dox = u_win
            ' This branch sets a default left of -8 and points My_dox at the OneDrive folder under
            ' the user profile without checking that it exists.
            Case Is <= 10
                '   -8, 10 and Server 2016
                uMachine.Environment_known = True
                '//Determine level of backward compatability...
                uApp.Default_left = -8
                '//-8 neccesitates a different user directories...
                uUser.My_dox = Environ$("Userprofile") & "\OneDrive"
            Case Else
                '   Unknown operating system
                Stop
                uMachine.Environment_known = False
                uMachine.Os_name = "Unknown"

                ' Called_from is set to this routine so Environment_dump reports under it, and
                ' uOp.Subr is restored after each call that follows.
                uOp.Called_from = uOp.Subr
                Environment_dump(True)
                uOp.Subr = uL.Subr

                uError.Message = "Operating system detection failue."
                ' The failure text is stored in uError.Message before Appdata_email is called, so
                ' it is in place for that call.
                Appdata_email()

                uOp.Subr = uL.Subr
        End Select

        uOp.Subr = uL.Subr
        frmMain.Statuslabel1_set("", False)
        ' Set on every branch, including an unknown OS, so an unrecognised version alone does not
        ' fail the stage guard.
        uOp.Success = True

    End Sub

    ''' <summary>
    ''' Reads date, era and calendar settings from the current culture, the UI culture and the
    ''' current region, keeps the current culture's short date pattern in uMachine.Date_format, and
    ''' logs the outcome. With tSet True it also builds a separate en-US date format object.
    ''' </summary>
    Sub Culture_detect(Optional ByVal tSet As Boolean = False)
        Const cProcedure As String = "Culture detect"
        Dim sModule As String
        Dim cSeparator As String
        Dim sLongDateTime As String
        Dim sShortDate As String
        Dim sEraShort As String
        Dim sEraLong As String
        Dim iFirstDayOfWeek As String
        Dim uL As udtLocals = Nothing
        uL.Subr = cProcedure

        ' uL.Msg and sLongDateTime are overwritten by each read in turn, so only the last value of
        ' each survives; uL.Msg ends up holding the two-letter ISO region name, which goes to
        ' Log_write with uL.
        uL.Msg = Globalization.CultureInfo.CurrentCulture.Name
        cSeparator = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
        sLongDateTime = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FullDateTimePattern
        sEraShort = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.GetAbbreviatedEraName(0)
        sEraLong = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.GetEraName(0)
        iFirstDayOfWeek = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.FirstDayOfWeek.ToString
        sLongDateTime = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern
        sLongDateTime = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.NativeCalendarName
        sShortDate = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        sLongDateTime = Globalization.CultureInfo.CurrentCulture.DateTimeFormat.TimeSeparator
        uL.Msg = Globalization.CultureInfo.CurrentUICulture.Name
        sModule = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.DateSeparator
        sLongDateTime = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.FullDateTimePattern
        sEraShort = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.GetAbbreviatedEraName(0)
        sEraLong = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.GetEraName(0)
        sLongDateTime = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.LongDatePattern
        sLongDateTime = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.NativeCalendarName
        sLongDateTime = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern
        sLongDateTime = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.TimeSeparator
        uL.Msg = Globalization.RegionInfo.CurrentRegion.CurrencyEnglishName
        uL.Msg = Globalization.RegionInfo.CurrentRegion.CurrencyNativeName
        uL.Msg = Globalization.RegionInfo.CurrentRegion.CurrencySymbol
        uL.Msg = Globalization.RegionInfo.CurrentRegion.DisplayName
        uL.Msg = Globalization.RegionInfo.CurrentRegion.EnglishName
        ' GeoId and IsMetric are not strings, so they are converted implicitly when stored in
        ' uL.Msg.
        uL.Msg = Globalization.RegionInfo.CurrentRegion.GeoId
        uL.Msg = Globalization.RegionInfo.CurrentRegion.IsMetric
        uL.Msg = Globalization.RegionInfo.CurrentRegion.ISOCurrencySymbol
        uL.Msg = Globalization.RegionInfo.CurrentRegion.Name
        uL.Msg = Globalization.RegionInfo.CurrentRegion.NativeName
        uL.Msg = Globalization.RegionInfo.CurrentRegion.ThreeLetterISORegionName
        uL.Msg = Globalization.RegionInfo.CurrentRegion.ThreeLetterWindowsRegionName
        uL.Msg = Globalization.RegionInfo.CurrentRegion.TwoLetterISORegionName

        ' Only the current culture's short date pattern is kept, not the UI culture's.
        uMachine.Date_format = sShortDate

        If tSet = True Then
            tSet = True
            uL.Action = "Set"

            Const [cDate] As String = "dddd, dd mmmm, yyyy"
            ' CreateSpecificCulture returns a new writable culture, so its format can be edited.
            ' Each pattern assignment replaces the one before, leaving the last pair in place.
            Dim Ari As System.Globalization.DateTimeFormatInfo = System.Globalization.CultureInfo.CreateSpecificCulture("en-US").DateTimeFormat
            Ari = System.Globalization.CultureInfo.CreateSpecificCulture("en-US").DateTimeFormat
            Ari.ShortDatePattern = "dd.mm.yyyy"
            Ari.LongDatePattern = "dddd, dd mmmm, yyyy"
            Ari.ShortDatePattern = "dd-mm-yyyy"
            Ari.LongDatePattern = "dddd, dd mmmm, yyyy"
            Ari.ShortDatePattern = "dd/mm/yyyy"
            Ari.LongDatePattern = "dddd, dd mmmm, yyyy"
            Ari.ShortDatePattern = "mm/dd/yyyy"
            Ari.LongDatePattern = "dddd, MMMM d, yyyy"
            Ari.ShortDatePattern = "yyyy.mm.dd"
            Ari.LongDatePattern = "yyyy MMMM dd, dddd"
        End If

        ' uL.Status starts empty in this routine, so it normally becomes Completion before
        ' logging.
        If uL.Status = "Cancelled" Or uL.Status = "Failed" Then
            uL.Status = "Failed"
            uL.Success = udtBoolean_extended.False_
        Else
            uL.Status = "Completion" '   This has to come before Log_writer call
        End If

        ' The verdict also fails when uOp.Event_ is empty or uError.Number is set, and both of
        ' those reflect shared state left by earlier routines rather than by this one.
        If uL.Error_count > 0 Or uL.Status = "Cancelled" Or uL.Status = "Failed" Or uL.Success = udtBoolean_extended.False_ Or uOp.Event_ = "" Or uError.Number <> 0 Then
            uL.Success = udtBoolean_extended.False_
        Else
            uL.Success = udtBoolean_extended.True_
        End If
        Log_write(uL, 0, False)
        uOp.Subr = ""
    End Sub

End Module
