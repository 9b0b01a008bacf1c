Imports System.IO
Imports System.Timers
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Devart.Data.SQLite
Imports Microsoft.VisualBasic.FileIO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads shell detail columns 0 to 34 of one file into tFile.Extended; each field name ends in
    ''' the column index it is read from, so keep the two in step. Column meanings come from the
    ''' shell, and Windows versions can order them differently.
    ''' </summary>
    Private Sub Determine_file_properties_get_extended_properties(ByRef tFile As udtFile)

        Dim App_shell As Shell32.Shell
        Dim objShellFolder As Shell32.Folder
        Dim objShellItem As Shell32.FolderItem

        Dim uLocal As udtLocals = Nothing

        Stop

        uOp.Subr = "Determine file properties get extended properties"

        App_shell = New Shell32.Shell

        ' NameSpace takes the folder, and ParseName takes the bare file name inside it, so
        ' File_path must not include the file name.
        objShellFolder = App_shell.NameSpace(tFile.File_path)
        ' ParseName gives Nothing when the file is not in that folder. Extended is then left as it
        ' was.
        objShellItem = objShellFolder.ParseName(tFile.File_name)

        If objShellItem IsNot Nothing Then

            With tFile.Extended

                .Name_0 = objShellFolder.GetDetailsOf(objShellItem, 0)
                .Size_1 = objShellFolder.GetDetailsOf(objShellItem, 1)
                .Item_type_2 = objShellFolder.GetDetailsOf(objShellItem, 2)
                .Date_modified_3 = objShellFolder.GetDetailsOf(objShellItem, 3)
                .Date_created_4 = objShellFolder.GetDetailsOf(objShellItem, 4)
                .Date_accessed_5 = objShellFolder.GetDetailsOf(objShellItem, 5)
                .Attributes_6 = objShellFolder.GetDetailsOf(objShellItem, 6)
                .Offline_status_7 = objShellFolder.GetDetailsOf(objShellItem, 7)
                .Availability_8 = objShellFolder.GetDetailsOf(objShellItem, 8)
                .Perceived_type_9 = objShellFolder.GetDetailsOf(objShellItem, 9)
                .Owner_10 = objShellFolder.GetDetailsOf(objShellItem, 10)
                .Kind_11 = objShellFolder.GetDetailsOf(objShellItem, 11)
                .Date_taken_12 = objShellFolder.GetDetailsOf(objShellItem, 12)
                .Contributing_artists_13 = objShellFolder.GetDetailsOf(objShellItem, 13)
                .Album_14 = objShellFolder.GetDetailsOf(objShellItem, 14)
                .Year_15 = objShellFolder.GetDetailsOf(objShellItem, 15)
                .Genre_16 = objShellFolder.GetDetailsOf(objShellItem, 16)
                .Conductors_17 = objShellFolder.GetDetailsOf(objShellItem, 17)
                .Tags_18 = objShellFolder.GetDetailsOf(objShellItem, 18)
                .Rating_19 = objShellFolder.GetDetailsOf(objShellItem, 19)
                .Authors_20 = objShellFolder.GetDetailsOf(objShellItem, 20)
                .Title_21 = objShellFolder.GetDetailsOf(objShellItem, 21)
                .Subject_22 = objShellFolder.GetDetailsOf(objShellItem, 22)
                .Categories_23 = objShellFolder.GetDetailsOf(objShellItem, 23)
                .Comments_24 = objShellFolder.GetDetailsOf(objShellItem, 24)
                .Copyright_25 = objShellFolder.GetDetailsOf(objShellItem, 25)
                .Hash_26 = objShellFolder.GetDetailsOf(objShellItem, 26)
                .Length_27 = objShellFolder.GetDetailsOf(objShellItem, 27)
                .Bit_rate_28 = objShellFolder.GetDetailsOf(objShellItem, 28)
                .Protected_29 = objShellFolder.GetDetailsOf(objShellItem, 29)
                .Camera_model_30 = objShellFolder.GetDetailsOf(objShellItem, 30)
                .Dimensions_31 = objShellFolder.GetDetailsOf(objShellItem, 31)
                .Camera_maker_32 = objShellFolder.GetDetailsOf(objShellItem, 32)
                .Company_33 = objShellFolder.GetDetailsOf(objShellItem, 33)
                .File_description_34 = objShellFolder.GetDetailsOf(objShellItem, 34)

            End With

        End If

        ' References are dropped so the COM objects can be released.
        objShellItem = Nothing
        objShellFolder = Nothing
        App_shell = Nothing

        uOp.Subr = ""

    End Sub

    Private Sub Determine_file_properties_mp3_properties()

    End Sub

    ''' <summary>
    ''' Parses the selected row's new name into artist, title and album, checks that the original
    ''' file exists, then reads its MP3 tags.
    ''' </summary>
    Private Sub dgvMusic_naming_SelectionChanged(sender As Object, e As EventArgs) Handles dgvMusic_naming.SelectionChanged

        Dim Name_segment As String
        Dim uLocal As udtLocals = Nothing

        Stop

        uLocal.Subr = "dgvMusic_naming_SelectionChanged"

        With uOp

            ' This does nothing during form initialisation unless the call comes from "Music
            ' renamer".
            If .Form_initialising = True And .Called_from <> "Music renamer" Then

            Else

                If .Called_from = "tabControl_main_SelectedIndexChanged" Then GoTo Exit_point
                If .Called_from = "dgvMusic_naming clear" Then GoTo Exit_point

                ' The first handler to find Event_ empty claims it. Only that handler clears it at
                ' Exit_point, so nested calls keep the outer event name.
                If .Event_ = "" Then .Event_ = uLocal.Subr

                .Subr = .Event_

                ' Subr is set to the event name for this call and restored afterwards, so later
                ' log lines name this handler.
                Gmusic_clear()

                .Subr = uLocal.Subr

                dgvMusic_details_clear_contents()

                .Subr = uLocal.Subr

                Statuslabel2_set("", Nothing)

                Refresh()

                uLocal.Action = "Main start"

                '-----------------------------------

                If dgvMusic_naming.Rows.Count >= 1 Then

                    uLocal.Action = "Determine file basic meta-data"

                    If uApp.Debug = True Then uLocal.Msg = dgvMusic_details.Rows.Count

                    gMusic.File_original_name = dgvMusic_naming.SelectedCells(dgvMusic_naming_Original_name.Index).Value
                    gMusic.File_new_name = Trim(dgvMusic_naming.SelectedCells(dgvMusic_naming_New_name.Index).Value)

                    ' A blank new name skips parsing and reports failure.
                    If gMusic.File_new_name = "" Then

                        uOp.Success = False

                    Else

                        uLocal.Action = "Populate gMusic"

                        Name_segment = gMusic.File_new_name

                        ' A comma takes precedence over a hyphen as the artist separator. With
                        ' neither, no fields are parsed.
                        If InStr(gMusic.File_new_name, ",") = 0 Then 'A - B (C)

                            If InStr(gMusic.File_new_name, "-") = 0 Then 'A (B)

                            Else

                                ' The split is at the first hyphen, with no trim. "A-B - Song"
                                ' gives artist "A" and segment "B - Song". "Artist - Title
                                ' (Album)" gives "Artist " with a trailing space.
                                gMusic.Track_artist = Microsoft.VisualBasic.Left(gMusic.File_new_name, InStr(gMusic.File_new_name, "-") - 1)

                                Name_segment = Mid(gMusic.File_new_name, InStr(gMusic.File_new_name, "-") + 1)

                                If InStr(Name_segment, "(") = 0 Then 'A

                                    gMusic.Track_title = Name_segment

                                ElseIf gMusic.Track_album = "" Then

                                    ' The 999 length takes the rest of the segment. The next line
                                    ' needs a ")" after the "(" to cut the album out. " Title
                                    ' (Album)" gives album "Album" and title "Title".
                                    gMusic.Track_album = Mid(Name_segment, InStr(Name_segment, "(") + 1, 999)
                                    gMusic.Track_album = Microsoft.VisualBasic.Left(gMusic.Track_album, InStr(gMusic.Track_album, ")") - 1)

                                    gMusic.Track_title = Trim(Microsoft.VisualBasic.Left(Name_segment, InStr(Name_segment, "(") - 1))

                                Else 'A (B)

                                    Stop

                                End If

                            End If

                        Else

                            ' "Artist, Title (Album)" gives artist "Artist", album "Album" and
                            ' title "Title". A plain "Artist, Title" keeps the leading space in
                            ' the title.
                            gMusic.Track_artist = Microsoft.VisualBasic.Left(gMusic.File_new_name, InStr(gMusic.File_new_name, ",") - 1)

                            Name_segment = Mid(gMusic.File_new_name, InStr(gMusic.File_new_name, ",") + 1)

                            If InStr(Name_segment, "(") = 0 Then 'A

                                gMusic.Track_title = Name_segment

                            ElseIf gMusic.Track_album = "" Then

                                gMusic.Track_album = Mid(Name_segment, InStr(Name_segment, "(") + 1, 999)
                                gMusic.Track_album = Microsoft.VisualBasic.Left(gMusic.Track_album, InStr(gMusic.Track_album, ")") - 1)

                                gMusic.Track_title = Trim(Microsoft.VisualBasic.Left(Name_segment, InStr(Name_segment, "(") - 1))

                            Else 'A (B)

                                Stop

                            End If

                        End If


                        Gmusic_conditioning(True)

                        uOp.Subr = uLocal.Subr

                        uLocal.Action = "Check integrity"

                        gMusic.File_original_full_name = gMusic.Path_start & "\" & gMusic.File_original_name

                        ' Dir returns "" when the file is missing. The form is refreshed and no
                        ' tags are read.
                        If Dir(gMusic.File_original_full_name) = "" Then

                            Form_refresh(False)

                            GoTo Exit_point

                        End If

                        dgvMusic_details_fill()

                        uOp.Subr = uLocal.Subr

                        uLocal.Action = "Check for existing mp3 meta-data"

                        ' Mp3_tag_v1_get reports its result through uOp.Success, which is checked
                        ' next.
                        Mp3_tag_v1_get()

                        uOp.Subr = uLocal.Subr

                        If uOp.Success = True Then

                        Else

                            Stop

                            uLocal.Error_count += 1

                            uOp.Success = False
                            GoTo Exit_point

                        End If

                        uOp.Success = True

                    End If

                    Refresh()

                Else

                    uOp.Success = True

                End If

                ' A cancelled or failed status is logged as Failed. Anything else is logged as
                ' Completion.
                If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then

                    uLocal.Status = "Failed"
                    uLocal.Success = udtBoolean_extended.False_

                Else

                    uLocal.Status = "Completion"

                End If

                Log_write(uLocal, 0, False)

                uOp.Subr = ""

                dgvMusic_naming.Focus()

            End If

Exit_point:

            uOp.Subr = ""

            If .Event_ = uLocal.Subr Then .Event_ = ""

        End With

    End Sub

    ''' <summary>
    ''' Rows 0 to 6 hold artist, album, year, track number, title, comment and genre. Column 0 wins
    ''' when it is not blank. Otherwise column 1 is used and copied into column 0, so after any edit
    ''' column 0 holds every value written to gMusic.
    ''' </summary>
    Private Sub MusicdgvDetails_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvMusic_details.CellEndEdit

        Dim bColumn_1_is_blank As Boolean

        uOp.Subr = "MusicdgvDetails_CellEndEdit"

        ' Item takes (column, row). A cell whose Value is Nothing also compares equal to "".
        bColumn_1_is_blank = dgvMusic_details.Item(0, 0).Value = ""

        With gMusic

            If bColumn_1_is_blank = True Then

                .Track_artist = Trim(dgvMusic_details.Item(1, 0).Value)
                dgvMusic_details.Item(0, 0).Value = Trim(dgvMusic_details.Item(1, 0).Value)

            Else

                .Track_artist = Trim(dgvMusic_details.Item(0, 0).Value)

            End If

            bColumn_1_is_blank = dgvMusic_details.Item(0, 1).Value = ""

            If bColumn_1_is_blank = True Then

                .Track_album = Trim(dgvMusic_details.Item(1, 1).Value)
                dgvMusic_details.Item(0, 1).Value = Trim(dgvMusic_details.Item(1, 1).Value)

            Else

                .Track_album = Trim(dgvMusic_details.Item(0, 1).Value)

            End If

            bColumn_1_is_blank = dgvMusic_details.Item(0, 2).Value = ""

            If bColumn_1_is_blank = True Then

                .Track_year = Trim(dgvMusic_details.Item(1, 2).Value)
                dgvMusic_details.Item(0, 2).Value = Trim(dgvMusic_details.Item(1, 2).Value)

            Else

                .Track_year = Trim(dgvMusic_details.Item(0, 2).Value)


            End If

            bColumn_1_is_blank = dgvMusic_details.Item(0, 3).Value = ""

            If bColumn_1_is_blank = True Then

                .Track_number = Trim(dgvMusic_details.Item(1, 3).Value)
                dgvMusic_details.Item(0, 3).Value = Trim(dgvMusic_details.Item(1, 3).Value)

            Else

                .Track_number = Trim(dgvMusic_details.Item(0, 3).Value)


            End If

            bColumn_1_is_blank = dgvMusic_details.Item(0, 4).Value = ""

            If bColumn_1_is_blank = True Then

                .Track_title = Trim(dgvMusic_details.Item(1, 4).Value)
                dgvMusic_details.Item(0, 4).Value = Trim(dgvMusic_details.Item(1, 4).Value)

            Else

                .Track_title = Trim(dgvMusic_details.Item(0, 4).Value)


            End If

            bColumn_1_is_blank = dgvMusic_details.Item(0, 5).Value = ""

            If bColumn_1_is_blank = True Then

                .Track_comment = Trim(dgvMusic_details.Item(1, 5).Value)
                dgvMusic_details.Item(0, 5).Value = Trim(dgvMusic_details.Item(1, 5).Value)

            Else

                .Track_comment = Trim(dgvMusic_details.Item(0, 5).Value)


            End If

            If dgvMusic_details.Item(0, 6).Value = "" And dgvMusic_details.Item(1, 6).Value = "" Then

            Else

                Stop

            End If

            bColumn_1_is_blank = dgvMusic_details.Item(0, 6).Value = ""

            If bColumn_1_is_blank = True Then

                .Track_genre = Trim(dgvMusic_details.Item(1, 6).Value)
                dgvMusic_details.Item(0, 6).Value = Trim(dgvMusic_details.Item(1, 6).Value)

            Else

                .Track_genre = Trim(dgvMusic_details.Item(0, 6).Value)

            End If

            ' Both columns are kept at least 200 pixels wide after each edit.
            If dgvMusic_details.Columns(0).Width < 200 Then dgvMusic_details.Columns(0).Width = 200
            If dgvMusic_details.Columns(1).Width < 200 Then dgvMusic_details.Columns(1).Width = 200

        End With

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Folds the album into the title, for example "Title" and "Live" give "Title, Live", then
    ''' clears the album and redraws the grid. An empty album leaves a trailing ", ".
    ''' </summary>
    Private Sub btnMusic_gmusic_clear_album_Click(sender As Object, e As EventArgs) Handles btnMusic_gmusic_clear_album.Click

        Dim uLocal As udtLocals = Nothing

        Stop

        uOp.Event_ = "btnMusic_gmusic_clear_album_Click"

        uLocal.Subr = uOp.Event_

        gMusic.Track_title = gMusic.Track_title & ", " & gMusic.Track_album
        gMusic.Track_album = ""

        dgvMusic_details_fill()

        uLocal.Success = udtBoolean_extended.True_

        btnMusic_save_one.Focus()

        If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then

            uLocal.Status = "Failed"
            uLocal.Success = udtBoolean_extended.False_

        Else

            uLocal.Status = "Completion"

        End If

        Log_write(uLocal, 0, False)

        uOp.Subr = ""
        uOp.Event_ = ""

    End Sub

    Private Sub btnMusic_mp3_tag_clear_artist_Click(sender As Object, e As EventArgs) Handles btnMusic_mp3_tag_clear_artist.Click

        Dim uLocal As udtLocals = Nothing

        Stop

        uLocal.Subr = "btnMusic_mp3_tag_clear_artist_Click"

        ' Setting Value in code does not raise CellEndEdit, so gMusic changes only after the next
        ' cell edit. Even then it changes only if column 0 of this row is blank.
        dgvMusic_details.Item(1, 0).Value = ""

        Refresh()

        btnMusic_save_one.Focus()

        uLocal.Success = udtBoolean_extended.True_

        If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then

            uLocal.Status = "Failed"
            uLocal.Success = udtBoolean_extended.False_

        Else

            uLocal.Status = "Completion"

        End If

        Log_write(uLocal, 0, False)

        uOp.Subr = ""

    End Sub

    Private Sub btnMusic_mp3_tag_clear_album_Click(sender As Object, e As EventArgs) Handles btnMusic_mp3_tag_clear_album.Click

        Dim uLocal As udtLocals = Nothing

        Stop

        uLocal.Subr = "btnMusic_mp3_tag_clear_album_Click"

        ' This clears the column 1 album cell. Like the artist button, it reaches gMusic only
        ' through a later CellEndEdit, and only when column 0 is blank.
        dgvMusic_details.Item(1, 1).Value = ""

        Refresh()

        btnMusic_save_one.Focus()

        uLocal.Success = udtBoolean_extended.True_

        If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then

            uLocal.Status = "Failed"
            uLocal.Success = udtBoolean_extended.False_

        Else

            uLocal.Status = "Completion"

        End If

        Log_write(uLocal, 0, False)

        uOp.Subr = ""

    End Sub

End Class
