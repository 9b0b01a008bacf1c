' Cleans up text and drives the application's own message, input and chooser dialogues, with a few
' start-up and status helpers alongside. English_convert_fn runs a fixed chain of case-sensitive
' replacements that turn US spellings and abbreviations into British or expanded forms; some rules
' run only when the source flag is set. The dialogue routines all share the global uDialogue
' record: each clears it, fills in prompt, alert and type, then shows frmDialogue, either modally
' or through frmMain. Each clears the record again once the dialogue is no longer active, and
' reports through the global uOp.Success.
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Module Kernel_common

    ''' <summary>
    ''' Both the caller's variable (passed ByRef) and the return value carry the converted text.
    ''' Each rule is case-sensitive. Most match anywhere, including inside longer words, so such a
    ''' rule fires on any occurrence of its exact text; a few match only whole words.
    ''' </summary>
    Function English_convert_fn(ByRef tString As String, Optional ByVal tSilent As Boolean = False, Optional ByVal tSource_is_scn As Boolean = False) As String

        ' The subroutine name and status are logged once at start (level 1) and once at completion
        ' (level 0), bracketing the whole replacement chain.
        Const cSubr As String = "Convert to English"
        Dim uL As New udtLocals : uL.Subr = cSubr : uL.Status = "Initiation"
        Log_write(uL, 1, False)
        uL.Status = "" : uL.Action = "Main start"

        ' The status label is reset before the work and reset again at the end, unless the caller
        ' asked for a silent run.
        If Not tSilent Then frmMain.Statuslabel1_set("", False)

        ' This is a single pass over non-overlapping pairs, so a run of three spaces becomes two
        ' and a run of four becomes two.
        tString = Replace(tString, "  ", " ")
        ' The ampersand is replaced early, so later rules see "and" and never a literal ampersand.
        tString = Replace(tString, "&", "and")

        tString = Replace(tString, "acqua", "aqua")
        tString = Replace(tString, "anti ", "anti-")
        If tSource_is_scn Then tString = Replace(tString, "bklt", "booklet")
        If tSource_is_scn Then tString = Replace(tString, "c/s", "C.S.")
        If tSource_is_scn Then tString = Replace(tString, "cass ", "cassette ")
        If tSource_is_scn Then tString = Replace(tString, "cass)", "cassette)")
        tString = Replace(tString, "center", "centre")
        tString = Replace(tString, "check #", "cheque #")
        tString = Replace(tString, "color", "colour")
        tString = Replace(tString, "counseling", "counselling")
        tString = Replace(tString, "formulas", "formulae")
        If tSource_is_scn Then tString = Replace(tString, "HNDBK", "handbook")
        If tSource_is_scn Then tString = Replace(tString, "Hndbk", "handbook")
        tString = Replace(tString, "honor", "honour")
        If tSource_is_scn Then tString = Replace(tString, "i/c", "I.C.")
        ' The regex works on whole words only at the start: "organize" becomes "organise" and
        ' "realizes" becomes "realises". Words starting with size, prize, seize, maize or baize
        ' are left alone by the lookahead. Concatenating with an empty string turns a Nothing
        ' value into "" before Regex sees it.
        tString = Replace(tString, " ive ", " I've ") : tString = Regex.Replace(tString & "", "\b(?!(?:s|pr|se|ma|ba)ize)(\w+)ize", "$1ise")
        tString = Replace(tString, "jewelry", "jewellery")
        If tSource_is_scn Then tString = Replace(tString, "LATAM", "LatAm")
        tString = Replace(tString, "ltd ", "Ltd. ")
        tString = Replace(tString, "mag ", "magazine ")
        ' The optional "wo" group keeps the prefix, so "mens" becomes "men's" and "womens" becomes
        ' "women's". The word boundaries stop "amens" from matching.
        tString = Regex.Replace(tString & "", "\b(wo)?mens\b", "$1men's") : tString = Replace(tString, "mold", "mould")
        tString = Replace(tString, "non ", "non-")
        tString = Regex.Replace(tString & "", "\bpal\b", "PAL")
        tString = Replace(tString, "pkg", "package")
        If tSource_is_scn Then tString = Replace(tString, "pts/sp", "PTS-SP")
        ' Only "pty" at a word start and followed by a space is matched, so "empty " is not turned
        ' into "emPty. ".
        tString = Regex.Replace(tString & "", "\bpty ", "Pty. ")
        ' The replacement ends in a space, so "p/l," comes out as "Pty. Ltd. ,".
        tString = Replace(tString, "p/l", "Pty. Ltd. ")
        If tSource_is_scn Then tString = Replace(tString, "r/d", "rundown")
        If tSource_is_scn Then tString = Regex.Replace(tString & "", "\brons\b", "Ron's")
        ' In a single-line If, every statement after Then is conditional, so the SCN replacement
        ' also runs only for Scn sources. The misspelling is repaired first so that the later
        ' whole-name rules do not need to cover it.
        If tSource_is_scn Then tString = Replace(tString, "Scientoloy", "Scientology") : tString = Replace(tString, "SCN", "Scientology")
        If tSource_is_scn Then tString = Replace(tString, "Scn", "Scientology")
        tString = Replace(tString, "theater", "theatre")
        If tSource_is_scn Then tString = Replace(tString, "TROUBLESHOOTER", "trouble-shooter")
        ' Both replacements depend on the flag. Because "trs " is handled first, the second rule
        ' only catches "trs" at the end of the text or before punctuation, as in "the trs."
        ' becoming "the TR's.".
        If tSource_is_scn Then tString = Replace(tString, "trs ", "TR's ") : tString = Replace(tString, " trs", " TR's")
        tString = Replace(tString, "vol ", "volume ")
        If tSource_is_scn Then tString = Regex.Replace(tString & "", "\bwth\b", "TWTH")

        ' The status is marked Completion and the run as successful unless something earlier set
        ' it to Failed.
        If uL.Status <> "Failed" Then uL.Success = udtBoolean_extended.True_ : uL.Status = "Completion"
        Log_write(uL, 0, False)
        ' The result is returned and also left in the ByRef argument, so callers can use either.
        English_convert_fn = tString

        If Not tSilent Then frmMain.Statuslabel1_set("", True)
        uOp.Subr = ""

    End Function

    ''' <summary>
    ''' ProperCase capitalises the first letter of each word and lowercases the rest, so "hELLO
    ''' wORLD" becomes "Hello World". The argument itself is not changed.
    ''' </summary>
    Function Title_case_fn(ByRef tString As String) As String

        Return StrConv(tString, VbStrConv.ProperCase)

    End Function

    Sub Clipboard_copy_to(ByVal tText As String)

        ' Empty text is skipped because Clipboard.SetText rejects an empty string. Any other
        ' failure, such as the clipboard being held by another process, ends up in
        ' uError.Description.
        If tText <> "" Then
            Try
                My.Computer.Clipboard.SetText(tText)
            Catch tException As Exception
                Stop
                uError.Description = tException.Message
            End Try
        End If

    End Sub

#Region "Initialization"

    Sub Sound_alert(Optional ByVal tWait_to_complete As Boolean = False)

        ' The application resources folder is tried first. The user's resources folder is the
        ' fallback when the file is missing there.
        Dim tString As String = uLIS.Resources_path & "\Alert.wav"

        If Dir(tString) = "" Then
            Stop
            tString = uUser.Resources_path & "\Alert.wav"
            uError.Source = System.Reflection.MethodBase.GetCurrentMethod().Name
            uError.Message = "Sound alert file not found."
            frmMain.Statuslabel2_set(uError.Message, Color.Red)
            ' When the sound is missing past start-up step 20, First_run is called, on the
            ' assumption that the install needs setting up again.
            If uApp.Startup_sequence > 20 Then First_run()
        End If

        If Dir(tString) <> "" Then
            Try
                ' A version-check dialogue always plays synchronously, so the alert finishes
                ' before that dialogue continues. Otherwise playback is background unless the
                ' caller asks to wait.
                If tWait_to_complete Or uDialogue.Called_from = "Version check" Then
                    My.Computer.Audio.Play(tString, AudioPlayMode.WaitToComplete)
                Else
                    My.Computer.Audio.Play(tString, AudioPlayMode.Background)
                End If
            Catch tException As Exception
                uError.Description = tException.Message
            End Try
        End If

    End Sub

    ''' <summary>
    ''' This sets the main status label to the given text, or to "&lt;App_name&gt;: ready." when
    ''' none is given, and optionally plays Ready.wav.
    ''' </summary>
    Sub Ready(ByVal tPlay_sound As Boolean, Optional ByVal tText As String = "")

        Dim uL As New udtLocals

        ' Any runtime error jumps to L0. Normal flow also falls through into L0, where Err.Number
        ' is zero and nothing happens.
        On Error GoTo L0

        If tText = "" Then tText = uApp.App_name & ": ready."

        frmMain.ToolStripStatusLabel1.Text = tText

        If tPlay_sound Then
            Dim tString As String : tString = uLIS.Resources_path & "\Ready.wav"
            ' The user resources folder is the fallback when Ready.wav is not in the application
            ' folder.
            If Dir(tString) = "" Then Stop : tString = uUser.Resources_path & "\Ready.wav"
            If Dir(tString) = "" Then Stop
            If Dir(tString) <> "" Then My.Computer.Audio.Play(tString, AudioPlayMode.Background)
        End If

L0:     uL.Error_number = Err.Number : uL.Error_description = Err.Description : uL.Error_source = Err.Source

        If Err.Number Then
            Stop : uL.Error_count += 1 : uL.Success = udtBoolean_extended.False_ : uError.Count += 1
            ' The per-call and global error counters both guard against endless error loops;
            ' reaching the limit on either hands over to Infinite_loop.
            If uL.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(uL)
            ' Errors are not displayed while the application is terminating.
            If uApp.Terminating = 0 Then Stop : Error_display(uL)
        End If

        uOp.Subr = ""

    End Sub

    Sub Get_taskbar_location()

        ' The taskbar side is deduced by comparing the primary screen's full bounds with its
        ' working area.
        Dim tPrimScreen_all As Rectangle = Windows.Forms.Screen.PrimaryScreen.Bounds
        Dim tPrimScreen_work As Rectangle = Windows.Forms.Screen.PrimaryScreen.WorkingArea

        ' On a 1920x1080 screen with a 40-pixel taskbar at the bottom, the working area is 1040
        ' high at Y=0, giving Bottom. The same taskbar at the top gives Y=40, so Top. When nothing
        ' is taken from the screen, for example with an auto-hidden taskbar, the result falls
        ' through to Top.
        If tPrimScreen_work.Height < tPrimScreen_all.Height And tPrimScreen_work.Y > 0 Then : uUser.Taskbar_location = Taskbar_Location.Top
        ElseIf tPrimScreen_work.Height < tPrimScreen_all.Height And tPrimScreen_work.Y = 0 Then : uUser.Taskbar_location = Taskbar_Location.Bottom
        ElseIf tPrimScreen_work.Width < tPrimScreen_all.Width And tPrimScreen_work.X > 0 Then : uUser.Taskbar_location = Taskbar_Location.Left
        ElseIf tPrimScreen_work.Width < tPrimScreen_all.Width And tPrimScreen_work.X = 0 Then : uUser.Taskbar_location = Taskbar_Location.Right
        Else : uUser.Taskbar_location = Taskbar_Location.Top
        End If

        uOp.Success = True

    End Sub

#End Region

#Region "Language and country"

    Function Date_format_fn(ByVal tDate As Date, Optional ByVal tLong As Boolean = False) As String

        Const cSubr As String = "Format date"
        Dim uL As New udtLocals : uL.Subr = cSubr

        Date_format_fn = ""

        ' These two debug-only reads just capture the culture date patterns for inspection; the
        ' second overwrites the first, and neither affects the output.
        If uApp.Debug Then uL.Msg = CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern
        If uApp.Debug Then uL.Msg = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern

        ' The output pattern is fixed and ignores the culture's short date pattern: a four-digit
        ' year, two-digit month and two-digit day joined by dots. The long form uses the culture's
        ' full month name and an unpadded day.
        Date_format_fn = Format(tDate, "yyyy.MM.dd") : If tLong Then Date_format_fn = Format(tDate, "yyyy MMMM d")

        Return Date_format_fn

    End Function

#End Region

    Sub Msgbox_LIS_top(ByVal tPrompt As String, ByVal tAlert As udtAlert_types, Optional ByVal tType As udtDialogue_types = udtDialogue_types.Okay_only, Optional ByVal tCalled_from As String = "")

        Dim uL As New udtLocals

        ' The call is refused when another dialogue is active, or when the prompt, alert, type or
        ' caller tag is missing. The caller tag is required because it is how the eventual answer
        ' is routed.
        If uDialogue.Active Or tPrompt = "" Or tAlert = udtAlert_types.Null Or tType = udtDialogue_types.Null Or tCalled_from = "" Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0

        Dialogue_clear(True)
        uDialogue.Alert = tAlert : uDialogue.Called_from = tCalled_from : uDialogue.Dialogue_type = tType : uDialogue.Prompt = tPrompt
        ' The dialogue is shown through the main form rather than modally, so it may still be open
        ' when this returns.
        frmMain.Top_dialogue_preparation()

        If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0
        ' This False is overwritten at the end; the final uOp.Success only reports whether the
        ' guard checks passed.
        uOp.Success = False

        ' The shared state is cleared only once the dialogue has closed. While it is still active,
        ' uDialogue keeps the pending prompt and result for later handling.
        If Not uDialogue.Active Then
            If uDialogue.Dialogue_result = Windows.Forms.DialogResult.None Or uDialogue.Dialogue_result = Windows.Forms.DialogResult.Cancel Then
            Else : Stop
            End If
            Dialogue_clear(False)
        End If

' Any outcome not explicitly marked False_ counts as success, and the result is mirrored into the
' global uOp.Success.
L0:     If uL.Success <> udtBoolean_extended.False_ Then uL.Success = udtBoolean_extended.True_

        If uL.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

    Function Msgbox_LIS(ByVal tPrompt As String, ByVal tAlert As udtAlert_types, ByVal tType As udtDialogue_types, ByVal tParent As Object, ByVal tPosition As udtDialogue_position) As DialogResult

        Dim uL As New udtLocals, tDialogue_result As DialogResult

        ' Unlike the top variant, this needs a parent object and a position instead of a caller
        ' tag. On failure it returns DialogResult.None.
        If uDialogue.Active Or tPrompt = "" Or tAlert = udtAlert_types.Null Or tType = udtDialogue_types.Null Or tParent Is Nothing Or tPosition = udtDialogue_position.Null Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0
        tDialogue_result = DialogResult.None

        Dialogue_clear(True)
        uDialogue.Alert = tAlert : uDialogue.Dialogue_type = tType : uDialogue.Prompt = tPrompt : uDialogue.Parent = tParent : uDialogue.Position = tPosition

        ' The previous TopLevel value is recorded in uL.Msg before the form is forced to top level
        ' for ShowDialog.
        uL.Action = "Set top level" : uL.Msg = frmDialogue.TopLevel : frmDialogue.TopLevel = True
        uL.Action = "Show dialogue"
        frmDialogue.ShowDialog()

        If uOp.Event_ = "" Or uError.Number <> 0 Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0
        uOp.Success = False

        ' If the form is still visible after ShowDialog returns, the dialogue is treated as
        ' ongoing and its state is kept.
        If frmDialogue.Visible Then
            uDialogue.Active = True
        Else
            ' None and Cancel are both reported as None. Any other result, such as OK or Yes, is
            ' returned to the caller.
            If uDialogue.Dialogue_result = Windows.Forms.DialogResult.None Or uDialogue.Dialogue_result = Windows.Forms.DialogResult.Cancel Then
            Else : tDialogue_result = uDialogue.Dialogue_result
            End If
            Dialogue_clear(False)
        End If

L0:     If uL.Success <> udtBoolean_extended.False_ Then uL.Success = udtBoolean_extended.True_

        If uL.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

        Msgbox_LIS = tDialogue_result

    End Function

    Sub Inputbox_LIS_top(ByVal tPrompt As String, Optional ByVal tResponse_suggestion As String = "", Optional ByVal tCalled_from As String = "")

        Dim uL As New udtLocals

        ' Comparing with Nothing in VB also matches "", so an empty caller tag is refused as well.
        If uDialogue.Active Or tPrompt = "" Or tCalled_from = Nothing Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0

        Dialogue_clear(True)
        uDialogue.Alert = udtAlert_types.Information : uDialogue.Called_from = tCalled_from : uDialogue.Dialogue_type = udtDialogue_types.Question
        ' The suggestion is prefilled as the response text, so accepting without editing returns
        ' it unchanged.
        uDialogue.Prompt = tPrompt : uDialogue.Response_str = tResponse_suggestion

        frmMain.Top_dialogue_preparation()

        If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0
        uOp.Success = False

        If Not uDialogue.Active Then
            If uDialogue.Dialogue_result = Windows.Forms.DialogResult.None Or uDialogue.Dialogue_result = Windows.Forms.DialogResult.Cancel Then
            Else : Stop
            End If
            Dialogue_clear(False)
        End If

L0:     If uL.Success <> udtBoolean_extended.False_ Then uL.Success = udtBoolean_extended.True_

        If uL.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

    Function Inputbox_LIS(ByVal tPrompt As String, ByVal tResponse_suggestion As String, ByVal tParent As Object, ByVal tPosition As udtDialogue_position) As String

        Dim uL As New udtLocals

        Inputbox_LIS = ""
        If uDialogue.Active Or tPrompt = "" Or tParent Is Nothing Or tPosition = udtDialogue_position.Null Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0

        Dialogue_clear(True)
        uDialogue.Alert = udtAlert_types.Information : uDialogue.Dialogue_type = udtDialogue_types.Question
        uDialogue.Prompt = tPrompt : uDialogue.Response_str = tResponse_suggestion : uDialogue.Parent = tParent : uDialogue.Position = tPosition

        uL.Action = "Set top level"
        frmDialogue.TopLevel = True

        uL.Action = "Show dialogue"
        frmDialogue.ShowDialog()

        ' This guard also requires uOp.Success to be true after the dialogue closes, which
        ' Msgbox_LIS does not check.
        If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0
        uOp.Success = False

        If frmDialogue.Visible Then
            uDialogue.Active = True
        Else
            ' The typed response is returned only for a result other than None or Cancel;
            ' otherwise the function returns "".
            If uDialogue.Dialogue_result = Windows.Forms.DialogResult.None Or uDialogue.Dialogue_result = Windows.Forms.DialogResult.Cancel Then
            Else : Inputbox_LIS = uDialogue.Response_str
            End If
            Dialogue_clear(False)
        End If

L0:     If uL.Success <> udtBoolean_extended.False_ Then uL.Success = udtBoolean_extended.True_

        If uL.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Function

    Sub Input_chooser_LIS_top(ByVal tPrompt As String, ByVal tCalled_from As String)

        Dim uL As New udtLocals

        Stop : Stop

        ' Unlike the other dialogue routines, this one exits directly on a failed guard instead of
        ' going through L0.
        If uDialogue.Active Or tPrompt = "" Or tCalled_from = "" Then Stop : uL.Error_count += 1 : uL.Success = udtBoolean_extended.False_ : uOp.Success = False : Exit Sub

        Dialogue_clear(True)
        uDialogue.Alert = udtAlert_types.Information : uDialogue.Called_from = tCalled_from : uDialogue.Prompt = tPrompt : uDialogue.Dialogue_type = udtDialogue_types.Chooser

        ' The choices must already be loaded into cboDialogue_response. With none loaded, the
        ' chooser is swapped for an OK-only critical message asking for items.
        If frmDialogue.cboDialogue_response.Items.Count = 0 Then Stop : uDialogue.Prompt = "Please define a set of items to choose from." : uDialogue.Alert = udtAlert_types.Critical : uDialogue.Dialogue_type = udtDialogue_types.Okay_only

        frmMain.Top_dialogue_preparation()

        If Not uDialogue.Active Then
            If uDialogue.Dialogue_result = Windows.Forms.DialogResult.None Or uDialogue.Dialogue_result = Windows.Forms.DialogResult.Cancel Then
            End If
            Dialogue_clear(False)
        End If

    End Sub

    Function Input_chooser_LIS(ByVal tPrompt As String, ByVal tParent As Object, ByVal tPosition As udtDialogue_position) As String

        Dim uL As New udtLocals : Input_chooser_LIS = ""

        If uDialogue.Active Or tPrompt = "" Or tParent Is Nothing Or tPosition = udtDialogue_position.Null Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L0

        Dialogue_clear(True)
        uDialogue.Alert = udtAlert_types.Information : uDialogue.Prompt = tPrompt : uDialogue.Dialogue_type = udtDialogue_types.Chooser
        If uApp.Debug Then uL.Msg = CStr(frmDialogue.cboDialogue_response.Items.Count)

        ' The same empty-list fallback applies here; it is checked before the parent and position
        ' are stored.
        If frmDialogue.cboDialogue_response.Items.Count = 0 Then Stop : uDialogue.Prompt = "Please define a set of items to choose from." : uDialogue.Alert = udtAlert_types.Critical : uDialogue.Dialogue_type = udtDialogue_types.Okay_only

        uDialogue.Parent = tParent : uDialogue.Position = tPosition

        uL.Action = "Set top level"
        frmDialogue.TopLevel = True

        uL.Action = "Show dialogue"
        frmDialogue.ShowDialog()

        ' A failed post-dialogue check jumps to L1, past the success normalisation at L0.
        If uOp.Event_ = "" Or Not uOp.Success Or uError.Number <> 0 Or uApp.Terminating > 0 Then Stop : uL.Success = udtBoolean_extended.False_ : GoTo L1
        ' The shared state is cleared only when a real choice was made. After None or Cancel,
        ' uDialogue keeps its values.
        If uDialogue.Dialogue_result = Windows.Forms.DialogResult.None Or uDialogue.Dialogue_result = Windows.Forms.DialogResult.Cancel Then
        Else
            Input_chooser_LIS = uDialogue.Response_str : Dialogue_clear(False)
        End If

L0:     If uL.Success <> udtBoolean_extended.False_ Then uL.Success = udtBoolean_extended.True_
L1:
    End Function

End Module
