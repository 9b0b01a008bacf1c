' Shuts the application down in a fixed order: log the start, refuse to go on if an earlier step
' left an error, flag shutdown, run End_game_local, save preferences, log the session end, show a
' farewell and exit. Called routines read the caller and results through the shared uOp, uApp,
' uUser, uDialogue and uError records.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports System.DirectoryServices.AccountManagement
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Web.HttpUtility
Imports Devart.Data.SQLite
Imports Microsoft.Win32
Imports Template.Declarations_common
Imports SHDocVw.ShellWindows

Partial Module Kernel_common

#Region "private Subs"

  Public Sub End_game()

    ' Keeps the caller as it was on entry, so it can be restored below and checked again before
    ' End.
    Dim Called_from As String
    Dim udtLocal As udtLocals

    udtLocal = Nothing

    Called_from = uOp.Called_from
    udtLocal.Subr = "End game"
    If uOp.Called_from = "" Then uOp.Called_from = udtLocal.Subr

    udtLocal.Status = "Initiation"

    Log_write(udtLocal)
    uOp.Subr = udtLocal.Subr

    ' A leftover error or a failed previous operation stops shutdown before any flag changes.
    If udtLocal.Error_count > 0 Or
       uOp.Event_ = "" Or
       Not uOp.Success Or
       uError.Number <> 0 Then
      System.Diagnostics.Debugger.Break()

      udtLocal.Error_count = udtLocal.Error_count + 1
      udtLocal.Status = "Failed"
      udtLocal.Success = udtBoolean_extended.False_
      Exit Sub
    End If

    ' Cleared so the check after Preferences_write does not see an older success.
    uOp.Success = False

    uApp.Shutdown = True

    uOp.Called_from = Called_from

    frmMain.ToolStripProgressBar1_set(True)

    uApp.End_game = True

    ' If the form's closing events are already running, the progress counters are left alone;
    ' otherwise the bar restarts at zero with 11 more steps.
    If uOp.Called_from = "frmMain_FormClosing" Or
       uOp.Called_from = "frmMain_FormClosed" Then
      'Arrrgh!  End game while inside frmMain_FormClosing or FormClosed.  Do nothing here.

    Else
      uApp.Progressbar_step = 0
      uApp.Progressbar_steps_total = uApp.Progressbar_steps_total + 11

    End If
    uApp.Progressbar_show = True
    frmMain.ToolStripProgressBar1_set(True)

    udtLocal.Action = "End game local"
    End_game_local()

    ' An open dialogue other than the version check ends here, skipping the save, log and
    ' farewell.
    If uDialogue.Active = True And
       uDialogue.Called_from <> "Version check" Then
      'Exit without saving. Race condition may exist that could result in errors elsewhere.
      Exit Sub

    End If
    frmMain.ToolStripProgressBar1_set(True)

    If uDialogue.Called_from <> "Version check" Then
      udtLocal.Action = "Preferences write"

      uUser.Preferences_changed = True
      Preferences_write()
      uOp.Subr = udtLocal.Subr

      ' Any failure here, or Terminating above 1, jumps to Terminate and skips the farewell and
      ' exit.
      If uOp.Event_ = "" Or
         udtLocal.Error_count > 0 Or
         Not uOp.Success Or
         uError.Number <> 0 Or
         uApp.Terminating > 1 Then

        System.Diagnostics.Debugger.Break()

        udtLocal.Error_count = udtLocal.Error_count + 1
        udtLocal.Status = "Failed"
        udtLocal.Success = udtBoolean_extended.False_

        'Error in Preferences write or Db open failure
        GoTo Terminate

      End If

      uOp.Success = False

    End If
    frmMain.ToolStripProgressBar1_set(True)

    udtLocal.Success = udtBoolean_extended.True_
    udtLocal.Action = uApp.App_name & " session end"
    If uApp.Terminating <= 3 Then
      Log_write(udtLocal)

    End If
    uOp.Subr = udtLocal.Subr
    frmMain.ToolStripProgressBar1_set(True)

    udtLocal.Action = "Salutation"
    ' TimeString begins with the hour, compared as text: "18" sorts before "19" and gives Good
    ' bye, while "19" to "23" give Good night.
    Select Case Left(TimeString, 2)
      Case Is < "19"
        udtLocal.Msg = "Good bye, "
      Case Else
        udtLocal.Msg = "Good night, "
    End Select
    udtLocal.Msg = udtLocal.Msg & uUser.First_name & "."
    frmMain.Statuslabel1_set(udtLocal.Msg)
    If uApp.Terminating <= 3 Then
      Speak_it(udtLocal.Subr, udtLocal.Msg, 2)
    End If
    uOp.Success = False
    frmMain.ToolStripProgressBar1_set(True)

    uOp.Called_from = udtLocal.Subr
    Application.Exit()

    ' A call from FormClosed skips End and falls through to Terminate.
    If Not Called_from = "frmMain_FormClosed" Then
      On Error Resume Next
      End
    End If

Terminate:

    If uOp.Event_ = "" Or
       udtLocal.Error_count > 0 Or
       Not uOp.Success Or
       uError.Number <> 0 Or
       uApp.Terminating > 1 Then

      System.Diagnostics.Debugger.Break()

      udtLocal.Success = udtBoolean_extended.False_
    End If

  End Sub

#End Region

End Module
