#Region " Options "

'Understand that Option Strict On requires conversions to be explicit.
'Variables must now be declared with a specific type.
'
'Strict					When On, the compiler does not allow implicit type conversions.
'Infer					When On, the compiler allows initialized, local variables to not have a specific type declaration.

Option Strict On
Option Explicit On
Option Infer Off

#End Region
#Region " Imports "

Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports Template.Declarations_configuration
Imports Template.Declarations_common
Imports Template.Kernel_common


#End Region

Module Web_common

#Region " Web Version "

Public Const cWeb_common_version As Date = #5/23/2021#

#End Region
#Region " Variables "

''' <summary>
''' This is module-level, so one value is shared by every caller and keeps its cached server address
''' between calls.
''' </summary>
Public mInternet As udtInternet

#End Region
#Region " Subroutines and Functions "

Public Sub Internet_connection_check(Optional ByVal tUrl As String = Nothing)

  '-------------------------------------------------------------------------------
  ' Purpose:  Checks for a valid and active internet connection. Three different methods
  '           are used. Also used as a generic ping function.
  '         
  ' Note:     For private network testing, enter a host name or an IP address,
  '           e.g. "192.168.1.70".
  '           I assume that I could use an external domain, e.g. microsoft.com,
  '           but my concern would be that DNS is also required to do that.
  '     
  ' Passed:   N.A.
  ' Returns:  N.A.
  '-------------------------------------------------------------------------------

  Dim Success_net As Boolean = False
  Dim Address_ As String = ""
  Dim L As New udtLocals

  L.Subr = "Internet connection check"
  ' An error its caller is still handling (Email_smtp_send_fn calls this from its Catch) is not
  ' this check's own: left in Err, it is reported below and mailed, and that mail fails again.
  Err.Clear()


  '++++++++++++++++++++++++++++++++++++++++++++++++( Variables )=================================
  '                   --------------------                              ===============================


  '-----------------------------------------------------( Main code )=================================
  '                   ---------                                      ===============================

  If uMachine.Development_machine = True _
  Or uMachine.Testing_machine = True Then 'Testing.

    uOp.Subr = L.Subr
    L.Action = "Main start"
    ' Adds one step to the progress total for each check, so the progress bar accounts for it.
    uApp.Progressbar_steps_total = uApp.Progressbar_steps_total + 1
    frmMain.Statuslabel1_set("Checking internet connection...", False)


    '---------------------------------------------------------------------------------------------
    L.Action = "Method 3, using My.Computer.Network.Ping"
    'This is the simplest and ought to work for most purposes, provided it is not used for high volume use.
    '-----------------------------------------
    If My.Computer.Network.IsAvailable Then
      Address_ = "www.google.com" 'Unverified as to validity.

      ' When tUrl is given, all three attempts ping that same host, so a caller's host gets up to
      ' three tries of 500 ms each.
      If tUrl <> "" Then Address_ = tUrl

      Try
        Success_net = My.Computer.Network.Ping(Address_, 500) 'Milliseconds timeout.

      Catch e As Exception
        uError.Description = e.Message
        Stop 'No network or no google.
        L.Error_count += 1
        L.Status = "Failed"
        L.Success = udtBoolean_extended.False_
      End Try

      If Success_net = False Then
        Address_ = "www.google.co.nz" 'Unverified as to validity.

        If tUrl <> "" Then Address_ = tUrl

        Try
          Success_net = My.Computer.Network.Ping(Address_, 500) 'Milliseconds timeout.

        Catch e As Exception
          uError.Description = e.Message
          Stop 'No network or no google.
          L.Error_count += 1
          L.Status = "Failed"
          L.Success = udtBoolean_extended.False_
        End Try

        If Success_net = False Then
          Address_ = "www.vendor-site.example" 'Unverified as to validity.

          If tUrl <> "" Then Address_ = tUrl

          Try
            Success_net = My.Computer.Network.Ping(Address_, 500) 'Milliseconds timeout.

          Catch e As Exception
            uError.Description = e.Message
            Stop 'No network or no google.
            L.Error_count += 1
            L.Status = "Failed"
            L.Success = udtBoolean_extended.False_
          End Try
        End If
      End If


      '---------------------------------------------------------------------------------------------
    Else
      Stop
      L.Error_count += 1
      L.Status = "Failed"
      L.Success = udtBoolean_extended.False_
    End If


    '-----------------------------------------------------------------------------------------------
    If Not Success_net Then
      Speak_it(L.Subr, "I cannot detect the internet.", 2)
      L.Status = "Failed"
    End If
    uOp.Subr = L.Subr

  End If

  ' The Catch blocks above also set the VB Err object, so a ping exception that was already
  ' handled is still seen by this Select.
  L.Error_number = Err.Number
  L.Error_description = Err.Description
  L.Error_source = Err.Source

  Select Case Err.Number
    Case 0 'No error.

    Case Else
      Stop
      L.Error_count += 1
      L.Status = "Failed"
      L.Success = udtBoolean_extended.False_
      uError.Count += 1
      ' Either 20 local errors or 20 counted in uError.Count hands control to Infinite_loop.
      If L.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(L) 'Temp.
      If uApp.Terminating = 0 Then

        Select Case L.Error_number
          Case 0 'No error.

          Case 5 'An exception occurred during a Ping request.

            Stop

            ' The exception message text is compared literally. Only these two texts skip
            ' Error_display, and a message in another UI language falls to Case Else.
            Select Case uError.Description
              Case "An exception occurred during a Ping request."
              Case "The operation has timed out."
              Case Else
                Stop
                Error_display(L)
            End Select
            '--------------------------

          Case Else
            Stop
            Error_display(L)

        End Select
        'Successfully get here after running project from VS after internet connection is turned off.
      End If
    End Select

  '-----------------------------------------------------------------------------------------------
  If L.Status = "Cancelled" _
  Or L.Status = "Failed" Then
    L.Success = udtBoolean_extended.False_
  Else
    L.Status = "Completion"
  End If

  '-----------------------------------------------------------------------------------------------
  If L.Action = "" _
  And L.Status <> "Cancelled" _
  And L.Status <> "Failed" Then L.Action = L.Status

  '-----------------------------------------------------------------------------------------------
  If L.Error_count > 0 _
  Or L.Status = "Cancelled" _
  Or L.Status = "Failed" _
  Or uOp.Event_ = "" _
  Or uError.Number <> 0 _
  Or uApp.Terminating > 0 Then L.Success = udtBoolean_extended.False_ Else L.Success = udtBoolean_extended.True_ 'Write to log.

  ' L.Success is True only when no error was counted, uOp.Event_ is set, uError.Number is zero and
  ' the app is not terminating. That is the outcome that gets logged.
  Log_write(L, 0, False)
  uOp.Subr = ""

  ' This Sub returns nothing, so callers read the result from uOp.Success.
  If L.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False


End Sub 'Internet_connection_check()
Public Function Get_default_browser_fn() As String

  '-------------------------------------------------------------------------------
  ' Purpose:  Retrieves the default browser executable file path, e.g.:
  '             C:\\Program Files\Google\Chrome\Application\chrome.exe
  '
  ' Passed:   <none>
  ' Returns:  Type string.
  '-------------------------------------------------------------------------------

  Dim RegVal As String  'registry value
  Dim SubKey As String

  Get_default_browser_fn = String.Empty  'Return value.


  '++++++++++++++++++++++++++++++++++++++++++++++++( Variables )=================================
  '                   --------------------                              ===============================

  ' retrieve current user's default browser
  Using RegKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Clients\StartmenuInternet")

    ' If the key or its default value is missing, the function returns the empty string set above.
    If RegKey IsNot Nothing AndAlso RegKey.GetValue("") IsNot Nothing Then
      ' GetValue("") reads the key's unnamed default value, which names the browser's client
      ' subkey under StartMenuInternet.
      RegVal = RegKey.GetValue("").ToString  ' value of empty string returns default value

      ' Locate executable path from registry
      SubKey = ""
      ' PROCESSOR_ARCHITECTURE reports this process's architecture, not that of Windows. A 32-bit
      ' process on 64-bit Windows sees "x86" here, and registry redirection then maps its plain
      ' path to Wow6432Node. Example: a default value of "X" in a 64-bit process gives
      ' "SOFTWARE\Wow6432Node\Clients\StartMenuInternet\X".
      If System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE") = "AMD64" Then SubKey = "Wow6432Node\" ' 64-Bit Operating System
      SubKey = "SOFTWARE\" & SubKey & "Clients\StartMenuInternet\" & RegVal

      Using RegKey_machine As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(SubKey)
        If RegKey_machine IsNot Nothing AndAlso RegKey_machine.GetValue("") IsNot Nothing Then
          Get_default_browser_fn = RegKey_machine.GetValue("").ToString
        End If
      End Using

      ' If not found above, look in the 64-bit registry view of a 64-bit operating system.
      If Get_default_browser_fn = "" AndAlso System.Environment.Is64BitOperatingSystem Then
        Using RegKey_base As Microsoft.Win32.RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
          Using RegKey_64 As Microsoft.Win32.RegistryKey = RegKey_base.OpenSubKey("SOFTWARE\Clients\StartMenuInternet\" & RegVal)
            If RegKey_64 IsNot Nothing AndAlso RegKey_64.GetValue("") IsNot Nothing Then
              Get_default_browser_fn = RegKey_64.GetValue("").ToString
            End If
          End Using
        End Using
      End If
    End If
  End Using


End Function 'Get_default_browser_fn()
Public Function Url_validate_fn(ByVal tUrl As String,
                                ByVal tText As Boolean) As Boolean

  '-------------------------------------------------------------------------------
  ' Purpose:  Return True if tUrl appears to be a valid web address.
  '-------------------------------------------------------------------------------

  Dim L As New udtLocals

  Stop
  L.Subr = "Url validate"
  L.Action = "Main start"

  '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++( Main code )=========================
  '            -------------------------                                 =========================

  Url_validate_fn = True

  If Left(tUrl, 7) = "http://" _
  Or Left(tUrl, 8) = "https://" _
  Or Left(tUrl, 4) = "www." _
  Or Left(tUrl, 5) = "www2." Then
    'Good.
  Else
    Url_validate_fn = False
  End If

  ' Each test can only clear the result and never restore it, so any single failure makes the
  ' whole address invalid.
  If InStr(1, tUrl, "\") <> 0 Then Url_validate_fn = False

  If InStr(1, tUrl, "@") <> 0 Then Url_validate_fn = False

  If InStr(1, tUrl, ".") = 0 Then Url_validate_fn = False

  If tText And Not Url_validate_fn Then
    uError.Message = "Invalid web address (url)." & vbCr & vbCr &
                     "It must begin with either 'http' or 'www'."
    uDialogue.Dialogue_result = Msgbox_LIS(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, frmMain.tabControl_main, udtDialogue_position.Top_right)
    Stop 'Test - the message should have been displayed.
  End If

  'if we get here, call everything good to proceed.
  uDialogue.Dialogue_result = DialogResult.None
  uOp.Subr = ""


End Function 'Url_validate_fn(tUrl as String) as Boolean
Public Function Email_validate_fn(ByVal tEmail As String) As Boolean

  '-------------------------------------------------------------------------------
  ' Purpose:  Return True if tEmail appears valid.
  '-------------------------------------------------------------------------------

  Dim L As New udtLocals

  Stop
  uOp.Subr = "Email validate"

  'Main code
  If tEmail = "" Then
    L.Msg = "Please enter your email address."
    Stop
    Inputbox_LIS_top(L.Msg, "", uOp.Subr)
    If tEmail = "" _
    Or uDialogue.Dialogue_result = DialogResult.Cancel Then Stop
  End If

  If tEmail <> "" _
  And InStr(1, tEmail, "@") > 0 _
  And InStr(1, tEmail, ".") > 0 Then 'Typical email address has both.
    Email_validate_fn = True
  Else
    L.Msg = "The submitted email was determined to be invalid."
    Stop
    Msgbox_LIS_top(L.Msg, udtAlert_types.Exclamation, udtDialogue_types.Okay_only, uOp.Subr)
  End If

  uOp.Result = Nothing
  uOp.Subr = ""


End Function 'Email_validate_fn()
Public Sub Me_web_update()

  '--------------------------------------------------------------------------------
  ' Purpose:  Checks for updates to Me and, if avaiable, returns the update version.
  '
  ' Passed:   N.A.
  ' Returns:  N.A.
  '--------------------------------------------------------------------------------

  Dim L As New udtLocals


  Stop 'Under development.
  L.Subr = "Me web update"
  L.Status = "Initiation"
  Log_write(L, 0, False)

  Stop

  ' The resolved address is cached in the module-level mInternet, so the lookup only runs on a
  ' call that finds no address stored yet.
  If mInternet.Server_address Is Nothing Then

    Try
      mInternet.Remote_host = Dns.GetHostEntry("127.0.0.1")

      If Not mInternet.Remote_host Is Nothing AndAlso _
      mInternet.Remote_host.AddressList.Length > 0 Then

        For Each Ip As IPAddress In mInternet.Remote_host.AddressList
          ' Only an IPv4 address is kept. If the host resolves to IPv6 addresses only,
          ' Server_address stays Nothing and the message below is shown.
          If Ip.AddressFamily = Sockets.AddressFamily.InterNetwork Then mInternet.Server_address = Ip : Exit For
        Next
      End If

    Catch e As Exception

      Stop
      L.Error_description = e.Message
      L.Error_count += 1
      L.Success = udtBoolean_extended.False_
      ' GoTo Finish skips the send step but still logs the failure.
      GoTo Finish
    End Try
  End If

  If mInternet.Server_address Is Nothing Then
    L.Error_description = "Invalid server name or address."
    L.Error_count += 1
    MessageBox.Show(L.Error_description, "Cannot connect to server.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

  Else
    Try
      L.Action = "Send message"
      L.Msg = "Request " & uApp.App_name & ".version."

    Catch e As Exception
      Stop
      L.Error_description = e.Message
      L.Error_count += 1
      L.Success = udtBoolean_extended.False_
      GoTo Finish
    End Try
  End If

  Stop
  L.Action = "Close connection"

Finish:
  '---------------------------------------------------------------------------------
  If L.Error_count <> 0 _
  Or L.Status = "Cancelled" _
  Or L.Status = "Failed" _
  Or L.Success = udtBoolean_extended.False_ _
  Or L.Steps_completed < L.Steps_to_complete _
  Or uOp.Event_ = "" _
  Then
    ' Unfinished steps (Steps_completed below Steps_to_complete) or an empty uOp.Event_ also count
    ' as a failure here.
    Stop
    L.Success = udtBoolean_extended.False_
    uError.Count += 1
    If L.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then Infinite_loop(L) 'Temp.
  End If

  If L.Status = "Cancelled" _
  Or L.Status = "Failed" Then
    L.Status = "Failed"
    L.Success = udtBoolean_extended.False_
  Else
    L.Status = "Completion"
  End If
  uOp.Success = (L.Success <> udtBoolean_extended.False_)
  Log_write(L, 1, False)

End Sub 'Me_web_update()
Public Sub Country_settings_scrape()

  '--------------------------------------------------------------------------------
  ' Purpose:  Scrapes timezone data from web to update country_settings table.
  ' Passed:   N.A.
  ' Returns:  N.A.
  '--------------------------------------------------------------------------------

  Dim L As New udtLocals
  Dim Search As New udtSearch

  Stop
  L.Subr = "Country settings scrape" : L.Status = "Initiation" : L.Action = "Main start"

  L.Action = "Sql build insert"
  '-----------------------------------------------------------------------------

  L.Action = "Sql build insert"
  '----------------------------

  If L.Status = "Cancelled" _
  Or L.Status = "Failed" Then
    L.Status = "Failed"
    L.Success = udtBoolean_extended.False_
  Else
    L.Status = "Completion"
  End If

End Sub 'Country_settings_scrape()

#End Region

End Module
