' Loads the .mp3 and .wma files from a start folder and its immediate subfolders into the naming
' grid, then works out a cleaned-up new name for each row. tabMusic_load_files fills the grid only
' when the grid is empty and counts the hits in gMusic.File_count. When it finds any, it calls
' Music_renamer, which fills the New_name column and selects the first row. The swap button
' reorders the current new name around its first comma, and the save button asks for an edited
' name and passes it on as the track title. The routines share gMusic and uOp, and each one writes
' its own name back into uOp.Subr after every nested call.
Imports Microsoft.VisualBasic.FileIO


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows are loaded only while the grid is empty, so a second call keeps the existing rows and
    ''' leaves the button states as they were; it only updates the status and writes the log again.
    ''' </summary>
    Public Sub tabMusic_load_files()
        ' Purpose: populate the table with files and fix naming.
        Diagnostics.Debugger.Break()
        Dim iCol As New Color
        Dim uFile As New udtFile
        Dim uLocals As New udtLocals
        Dim sFile As String
        Dim sFolder As String

        ' This DirectoryInfo is used only to report a file count, and GetFiles on it counts every
        ' top-level file, not just music files and not files in subfolders.
        Dim diMusic As New IO.DirectoryInfo(gMusic.Path_start)

        uLocals.Subr = "Music load files"
        uOp.Subr = uLocals.Subr
        uLocals.Status = "Initiation"
        Log_write(uLocals, 0, False)
        uLocals.Msg = "Searching for music and populating list..."
        ' One progress step is added for the load itself; one step per music file is added before
        ' renaming starts.
        uApp.Progressbar_steps_total += 1
        Statuslabel1_set(uLocals.Msg, False)
        Statuslabel2_set("I am checking " & diMusic.GetFiles().Length & " files.", iCol)

        If dgvMusic_naming.Rows.Count = 0 Then
            uLocals.Action = "Check " & uFile.File_path
            gMusic.File_count = 0

            ' Process the files in this folder.
            For Each sFile In My.Computer.FileSystem.GetFiles(gMusic.Path_start)
                uFile.File_full_name = sFile
                If Not File_properties_determine_fn(uFile) Then Diagnostics.Debugger.Break()

                ' Only these two lower-case extensions are added to the grid; every other file is
                ' skipped.
                If uFile.File_extension = ".mp3" Or uFile.File_extension = ".wma" Then
                    ' A top-level row holds only the file name, with no folder prefix.
                    dgvMusic_naming.Rows.Add(uFile.File_name)
                    uOp.Subr = uLocals.Subr
                    gMusic.File_count += 1
                End If
            Next sFile
            If Not File_properties_determine_fn(uFile) Then Diagnostics.Debugger.Break()

            gMusic.Message = "I found " & gMusic.File_count & " music files."
            Statuslabel2_set(gMusic.Message, iCol)

            uLocals.Action = "Check sub-folders"
            ' For each subfolder. 
            For Each sFolder In My.Computer.FileSystem.GetDirectories(gMusic.Path_start, FileIO.SearchOption.SearchTopLevelOnly)
                uFile.File_path = sFolder
                ' The row holds the path from Path_start, as the selection reads it back: each folder
                ' here is directly under Path_start, so that is the folder's name. For example,
                ' "C:\X\Rock" with Path_start "C:\X" gives "Rock".
                Dim sRelative As String = My.Computer.FileSystem.GetName(uFile.File_path)
                uLocals.Action = "Check " & sRelative

                ' Process the files in this folder.
                For Each sFile In My.Computer.FileSystem.GetFiles(uFile.File_path)
                    uFile.File_full_name = sFile
                    If Not File_properties_determine_fn(uFile) Then Diagnostics.Debugger.Break()

                    If uFile.File_extension = ".mp3" Or uFile.File_extension = ".wma" Then
                        Diagnostics.Debugger.Break()
                        ' An empty folder part stores the bare file name, like a top-level row;
                        ' otherwise the row is "folder\file", e.g. "Rock\song.mp3".
                        If sRelative = "" Then
                            dgvMusic_naming.Rows.Add(uFile.File_name)
                            gMusic.File_count += 1
                        Else
                            dgvMusic_naming.Rows.Add(sRelative & "\" & uFile.File_name)
                            gMusic.File_count += 1
                        End If
                    End If
                Next sFile
            Next sFolder
            If Not File_properties_determine_fn(uFile) Then Diagnostics.Debugger.Break()

            gMusic.Message = "I found " & gMusic.File_count & " music files."
            Statuslabel2_set(gMusic.Message, iCol)
            uOp.Subr = uLocals.Subr

            ' Process music renaming.
            If gMusic.File_count > 0 Then
                ' This gives each row one progress step, which Music_renamer uses up through
                ' ToolStripProgressBar1_set(True).
                uApp.Progressbar_steps_total += gMusic.File_count
                Music_renamer()
                uOp.Subr = uLocals.Subr
                ' The swap, save and search buttons stay usable only when at least one music file
                ' was loaded.
                btnMusic_swap.Enabled = True
                btnMusic_save_one.Enabled = True
                btnMusic_Google_it.Enabled = True
            Else
                btnMusic_swap.Enabled = False
                btnMusic_save_one.Enabled = False
                btnMusic_Google_it.Enabled = False
            End If
        End If

        ' --- Cleanup ---
        btnMusic_save_one.Focus()
        uOp.Success = True
        ' A cancelled or failed status is logged as a failure; any other status is logged as
        ' completion.
        If uLocals.Status = "Cancelled" Or uLocals.Status = "Failed" Then
            uLocals.Status = "Failed"
            uLocals.Success = udtBoolean_extended.False_
        Else
            uLocals.Status = "Completion"
        End If

        Log_write(uLocals, 0, False)
        uOp.Subr = ""
        uOp.Success = True
    End Sub
    ''' <summary>
    ''' For each grid row, this reads the original name and runs it through an ordered chain of
    ''' replacements, lower-casing, English conversion and title casing, then writes the result to
    ''' the New_name column.
    ''' </summary>
    Private Sub Music_renamer()
        ' Purpose: rename all files in the dgvMusic_naming grid.
        Diagnostics.Debugger.Break()
        Dim uFile As New udtFile
        Dim uLocals As New udtLocals
        Dim iCol As New Color
        ' This counter is used only for the "Processed n of m" status text.
        Dim nCount_file As Short = 0
        Dim sFile As String = ""
        Dim iRow As DataGridViewRow

        uLocals.Subr = "Music renamer"
        uOp.Subr = uLocals.Subr
        uLocals.Action = "Fix file naming"

        ' The shared track fields are cleared for each row so no value from the previous file
        ' carries over.
        For Each iRow In dgvMusic_naming.Rows
            ' Clear invariant playlist elements.
            gMusic.Track_album = Nothing
            gMusic.Track_artist = Nothing
            gMusic.Track_number = 0
            gMusic.Track_title = Nothing
            nCount_file += 1

            ' The original-name cell may carry a "folder\" prefix from the loader.
            sFile = iRow.Cells(dgvMusic_naming_Original_name.Name).Value

            ' Exclude the path.
            If InStr(sFile, "\") > 0 Then sFile = Mid(sFile, InStr(sFile, "\") + 1)
            If InStr(sFile, "quot") > 0 Then Diagnostics.Debugger.Break() ' This needs to be manually fixed.

            ' The full path is rebuilt from Path_start plus the cell text, e.g. "C:\X" & "\" &
            ' "Rock\Song.mp3".
            uFile.File_full_name = gMusic.Path_start & "\" & iRow.Cells(dgvMusic_naming_Original_name.Name).Value
            ' When the file properties are found, their short name replaces the stripped name, so
            ' the chain below starts from that value.
            If File_properties_determine_fn(uFile) Then sFile = uFile.File_short_name Else Diagnostics.Debugger.Break()

            ' Fix any problematic language, in general.
            uOp.Subr = uLocals.Subr
            ' The long decorated pattern is removed whole before its single characters are
            ' stripped, since it could no longer match once they are gone.
            sFile = Replace(sFile, "for★๖ۣۣۜL_๖ۣۣۜA_๖ۣۣۜN_๖ۣA★", "")
            sFile = Replace(sFile, "★", "")
            sFile = Replace(sFile, "๖", "")
            sFile = Replace(sFile, "ۣa", "")
            sFile = Replace(sFile, "ۣn", "")
            sFile = Replace(sFile, "ۣ", "")
            sFile = Replace(sFile, "ۜ", "")
            sFile = Replace(sFile, "FORL_A_N_A", "")
            sFile = Replace(sFile, "╺╸", ", ")
            sFile = Replace(sFile, "『Lyrics』", ", ")
            sFile = Replace(sFile, " & ", " and ")
            sFile = Replace(sFile, "@", "at")
            sFile = Replace(sFile, "--", "-")
            ' Underscores become spaces before " - " is turned into a comma, so "Artist_-_Song"
            ' ends as "Artist, Song"; the long and short dashes are also made into hyphens before
            ' that step.
            sFile = Replace(sFile, "_", " ")
            sFile = Replace(sFile, "—", "-")
            sFile = Replace(sFile, "–", "-")
            sFile = Replace(sFile, " - ", ", ")
            sFile = Replace(sFile, "  ", " ")
            sFile = Replace(sFile, "'", "")
            ' Lower-casing comes before tag removal so the lower-case patterns below match
            ' whatever the original case was; e.g. "Band - Song - Official Video" becomes "band,
            ' song, official video" and then "band, song".
            sFile = LCase(sFile)
            sFile = Replace(sFile, ", official video", "")
            ' Execution pauses under a debugger on duplicate-copy markers before they are removed,
            ' so such a name can be looked at by hand.
            If InStr(sFile, "(1)") > 0 Then Diagnostics.Debugger.Break()
            If InStr(sFile, "(2)") > 0 Then Diagnostics.Debugger.Break()

            sFile = Replace(sFile, "(1)", "")
            sFile = Replace(sFile, "(2)", "")
            sFile = Replace(sFile, "(320 kbps)", "")
            sFile = Replace(sFile, "(demo version)", "")
            sFile = Replace(sFile, "(industrial dance video)", "")
            sFile = Replace(sFile, "(lyrics on screen)", "")
            sFile = Replace(sFile, "(lyric video)", "")
            sFile = Replace(sFile, "(original song)", "")
            sFile = Replace(sFile, "(mp3converter.net)", "")
            sFile = Replace(sFile, "(music video)", "")
            sFile = Replace(sFile, "(live session)", "")
            sFile = Replace(sFile, "(lyrics)", "")
            sFile = Replace(sFile, "(official)", "")
            sFile = Replace(sFile, "(official audio)", "")
            sFile = Replace(sFile, "(official music video)", "")
            sFile = Replace(sFile, "(official video)", "")
            sFile = Replace(sFile, "(official video clip)", "")
            sFile = Replace(sFile, "(official video hd)", "")
            sFile = Replace(sFile, "(offizielles video)", "")
            sFile = Replace(sFile, "(official lyric video)", "")
            sFile = Replace(sFile, "(official video lyrics)", "")
            sFile = Replace(sFile, "(performance video)", "")
            sFile = Replace(sFile, "(with live singers)", "")
            sFile = Replace(sFile, "[hd]", "")
            sFile = Replace(sFile, "[hd, lyrics]", "")
            sFile = Replace(sFile, "[mp3converter.net]", "")
            sFile = Replace(sFile, "[official audio]", "")
            sFile = Replace(sFile, "[official music video]", "")
            sFile = Replace(sFile, "[official video]", "")
            If InStr(sFile, "feat") > 0 Then
                ' "feat. " is handled before "feat ", and the resulting "featuring " does not
                ' match either pattern again; e.g. "song feat. x" becomes "song featuring x".
                sFile = Replace(sFile, "feat. ", "featuring ")
                sFile = Replace(sFile, "feat ", "featuring ")
            End If
            sFile = Replace(sFile, " ft. ", " featuring ")
            ' "mt." is replaced before "mt" so "mt. x" becomes "mount x" rather than "mount. x".
            sFile = Replace(sFile, "mt.", "mount")
            sFile = Replace(sFile, "mt", "mount")
            ' Unbracketed phrases are removed after the bracketed ones, and plain "official" comes
            ' last, so the longer phrases are removed whole and no stray words are left behind.
            sFile = Replace(sFile, "music video", "")
            sFile = Replace(sFile, "official audio", "")
            sFile = Replace(sFile, "official music video", "")
            sFile = Replace(sFile, "official video", "")
            sFile = Replace(sFile, "official visual", "")
            sFile = Replace(sFile, "official", "")
            sFile = Replace(sFile, "lyric video", "")
            sFile = Replace(sFile, "napalm records", "")
            sFile = Replace(sFile, "original mix", "")
            sFile = Replace(sFile, "promo video", "")
            sFile = Replace(sFile, "video edit", "")
            sFile = Replace(sFile, "-vubey", "")
            sFile = Replace(sFile, " vubey", "")
            ' Each pass turns a run of n spaces into ceil(n/2), so four passes collapse runs of up
            ' to 16 spaces (16, 8, 4, 2, 1) left by the removals.
            sFile = Replace(sFile, "  ", " ")
            sFile = Replace(sFile, "  ", " ")
            sFile = Replace(sFile, "  ", " ")
            sFile = Replace(sFile, "  ", " ")
            ' This removes the space a removed tag leaves before punctuation, e.g. "song (lyrics),
            ' x" becomes "song , x" and then "song, x".
            sFile = Replace(sFile, " ,", ",")
            sFile = Replace(sFile, " .", ".")
            sFile = English_convert_fn(sFile, True, False)
            sFile = Title_case_fn(sFile)


            ' Fix any problematic language, in general.
            uOp.Subr = uLocals.Subr
            uLocals.Action = "Fix file naming"
            ' Title casing capitalises small words; these put them back in lower case inside the
            ' name, and the space needed on both sides keeps the first word capitalised.
            sFile = Replace(sFile, " And ", " and ")
            sFile = Replace(sFile, " Full Album", " full album")
            sFile = Replace(sFile, " At ", " at ")
            sFile = Replace(sFile, " In ", " in ")
            sFile = Replace(sFile, " Of ", " of ")
            sFile = Replace(sFile, " The ", " the ")
            ' Words right after a comma are capitalised again, e.g. "Band, The Song" goes to
            ' "Band, the Song" at the line above and back to "Band, The Song" here.
            sFile = Replace(sFile, ", in ", ", In ")
            sFile = Replace(sFile, ", the ", ", The ")
            ' Trimming removes the spaces left at either end when a tag was at the start or end.
            sFile = Trim(sFile)

            ' Only the New_name cell is written; the original-name cell is left as loaded.
            iRow.Cells(dgvMusic_naming_New_name.Name).Value = sFile
            ToolStripProgressBar1_set(True)
            Statuslabel2_set("Processed " & nCount_file & " of " & gMusic.File_count & " records.", iCol)
            uOp.Subr = uLocals.Subr
            Me.Refresh()

            sFile = ""
            If Not File_properties_determine_fn(uFile) Then Diagnostics.Debugger.Break()
            uOp.Subr = uLocals.Subr
        Next iRow

        ' ---Cleanup---
        dgvMusic_naming.Rows(0).Selected = True
        ' The calling routine is recorded before the selection handler runs with no sender or
        ' event arguments.
        uOp.Called_from = uOp.Subr
        dgvMusic_naming_SelectionChanged(Nothing, Nothing)
        uOp.Subr = uLocals.Subr
        Me.Refresh()
        uOp.Success = True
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
    ''' Swaps the parts of the current row's new name around its first comma and space; e.g. "Song,
    ''' Band" becomes "Band, Song" and "A, B, C" becomes "B, C, A". A name without a comma and space
    ''' is written back unchanged.
    ''' </summary>
    Private Sub btnMusic_swap_Click(sender As Object, e As EventArgs) Handles btnMusic_swap.Click
        ' Purpose: swap the parts of the new name before and after the comma.
        Diagnostics.Debugger.Break()
        Dim uFile As New udtFile
        Dim uLocals As New udtLocals
        uOp.Subr = "btn_Swap_Click"
        uLocals.Action = "Swap before and after a comma"

        ' Get the before & after comma names.
        uFile.File_short_name = dgvMusic_naming.CurrentRow.Cells(dgvMusic_naming_New_name.Name).Value
        If InStr(uFile.File_short_name, ", ") > 0 Then
            uFile.File_short_name = Mid(uFile.File_short_name, InStr(uFile.File_short_name, ", ") + 2) & ", " & Strings.Left(uFile.File_short_name, InStr(uFile.File_short_name, ",") - 1)
        End If
        dgvMusic_naming.CurrentRow.Cells(dgvMusic_naming_New_name.Name).Value = uFile.File_short_name
        ' The selection handler runs again so that everything tied to the current row reflects the
        ' swapped name.
        dgvMusic_naming_SelectionChanged(Nothing, Nothing)
        btnMusic_save_one.Focus()

        uLocals.Action = ""
        uOp.Subr = ""
    End Sub
    ''' <summary>
    ''' Reads the first column of the current row, prepares the shared music fields, and asks for an
    ''' edited name; only a confirmed dialog passes that name on as the track title to part two.
    ''' </summary>
    Private Sub btnMusic_save_one_Click(sender As Object, e As EventArgs) Handles btnMusic_save_one.Click
        ' Purpose: This is the main driver to identify artist, album, and track number for music renaming.
        Diagnostics.Debugger.Break()
        Dim uFile As New udtFile
        Dim uLocals As New udtLocals
        Dim sMessage As String = ""
        uLocals.Subr = "btnMusic_save_one_Click"
        uOp.Event_ = uLocals.Subr
        uOp.Subr = uLocals.Subr
        uLocals.Action = "Initiation"
        uLocals.Status = "Initiation"
        gMusic.File_new_name = ""

        If Not File_properties_determine_fn(uFile) Then Diagnostics.Debugger.Break()
        uLocals.Action = "Main start"

        If dgvMusic_naming.Rows.Count > 0 Then
            gMusic.File_original_name = dgvMusic_naming.CurrentRow.Cells(0).Value
            Gmusic_conditioning(True)

            ' --- Get the track title ---
            uOp.Subr = uLocals.Subr
            sMessage = "Please edit the file name before saving. The original name was: " & vbNewLine
            sMessage &= gMusic.File_original_name & "." & vbNewLine
            sMessage &= "Use parentheses for the album title."
            ' The input box is prefilled with whatever gMusic.File_new_name holds after
            ' Gmusic_conditioning, since it was cleared at the start of this routine.
            gMusic.File_new_name = Inputbox_LIS(sMessage, gMusic.File_new_name, tabControl_main, udtDialogue_position.Bottom_right)

            ' The result is read from uDialogue after the dialog closes; a closed dialog (None) or
            ' Cancel both mean nothing is saved.
            If uDialogue.Dialogue_result = Windows.Forms.DialogResult.None Or uDialogue.Dialogue_result = Windows.Forms.DialogResult.Cancel Then
                ' Nothing to save.
            Else
                gMusic.Track_title = gMusic.File_new_name
                btnMusic_save_one_Click_part_2()
            End If
            uOp.Subr = uLocals.Subr
        Else
            Diagnostics.Debugger.Break()
        End If
        uOp.Subr = ""
        uOp.Event_ = ""
    End Sub
End Class
