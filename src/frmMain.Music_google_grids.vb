' Turns a music file's name into tidy tag values and a destination path, writes the tags, and
' moves the file into a Music\Artist folder tree, with an album subfolder when one is known. The
' shared gMusic record carries names, tags and paths between the methods, while uOp carries the
' running subroutine name and the success flag that each caller reads back. The current row of
' dgvMusic_naming picks the file, and dgvMusic_details shows seven tag values, which
' dgvMusic_details_fill writes from gMusic and Gmusic_conditioning(True) reads back. The save step
' calls Gmusic_conditioning(False), which re-parses gMusic.File_new_name, so that name must
' already be set; between the two calls, File_new_full_name holds only the destination folder.
Option Explicit On
Imports Template.Declarations
Imports Template.Declarations_common
Imports Template.Kernel_common

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Music"

    ''' <summary>
    ''' Builds a web search from the first cell of the current naming row so the user can look up
    ''' the track's details.
    ''' </summary>
    Private Sub btnMusic_Google_it_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMusic_Google_it.Click

        Dim sURI As String
        Dim tGoogle As String

        If dgvMusic_naming.Rows.Count > 0 Then

            tGoogle = dgvMusic_naming.CurrentRow.Cells.Item(0).Value

            sURI = ""
            ' Commas and ampersands are percent-encoded before spaces become "+", and the
            ' extension goes last. "Queen, Bohemian Rhapsody.mp3" becomes
            ' "Queen%2C+Bohemian+Rhapsody".
            tGoogle = Replace(tGoogle, ",", "%2C")
            tGoogle = Replace(tGoogle, "&", "%26")
            tGoogle = Replace(tGoogle, " ", "+")
            tGoogle = Replace(tGoogle, ".mp3", "")

            sURI = "www.google.co.nz/search?q=" & tGoogle

            ' Opened as the hyperlinks are, which also serves Mono.
            Link_clicked(sURI)

        End If

        ' Focus moves to the save button so that a save can follow the search directly.
        btnMusic_save_one.Focus()

    End Sub

    ''' <summary>
    ''' Blanks every name, tag and message field of gMusic. Path_start is not among them, so the
    ''' root folder survives between files.
    ''' </summary>
    Private Sub Gmusic_clear()

        uOp.Subr = "Gmusic clear"

        gMusic.File_extension = ""
        gMusic.File_new_full_name = ""
        gMusic.File_new_name = ""
        gMusic.File_original_full_name = ""
        gMusic.File_original_name = ""
        gMusic.Message = ""
        gMusic.Track_album = ""
        gMusic.Track_artist = ""
        gMusic.Track_comment = ""
        gMusic.Track_genre = ""
        gMusic.Track_number = ""
        gMusic.Track_title = ""
        gMusic.Track_year = ""

        ' Variable_update reads this result.
        uOp.Success = True
        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' With True, the tags are first taken from the details grid. With False, or when the artist or
    ''' title is blank, the artist and title are parsed from File_new_name. Then the artist, title,
    ''' album, comment and genre are normalised, and the destination folder and new file name are
    ''' built.
    ''' </summary>
    Private Sub Gmusic_conditioning(ByVal tBefore_dialogue As Boolean)

        Dim Locals As udtLocals
        Dim File As udtFile

        Debugger.Break()

        Locals.Subr = "Gmusic conditioning"

        If tBefore_dialogue = True Then

            Locals.Action = "Populate gMusic"

            ' Rows 0 to 6 of column 0 hold artist, album, year, number, title, comment and genre,
            ' the same order dgvMusic_details_fill writes.
            gMusic.Track_artist = Trim(dgvMusic_details.Item(0, 0).Value)
            gMusic.Track_album = Trim(dgvMusic_details.Item(0, 1).Value)
            gMusic.Track_year = Trim(dgvMusic_details.Item(0, 2).Value)
            gMusic.Track_number = Trim(dgvMusic_details.Item(0, 3).Value)
            gMusic.Track_title = Trim(dgvMusic_details.Item(0, 4).Value)
            gMusic.Track_comment = Trim(dgvMusic_details.Item(0, 5).Value)
            gMusic.Track_genre = Trim(dgvMusic_details.Item(0, 6).Value)

        End If

        If gMusic.Track_artist = "" Or _
           gMusic.Track_title = "" Or _
           tBefore_dialogue = False Then

            Locals.Action = "Detect track artist, title"

            ' Separators are tried in order: comma, " - ", "- ", then "-". Only the first one
            ' present is used, and only at its first occurrence. If none is found, an empty title
            ' takes the whole name, and otherwise the values are left as they were.
            If InStr(gMusic.File_new_name, ",") > 0 Then

                ' "Kinks, The, Lola" gives artist "Kinks" and title "The, Lola". The check below
                ' then makes them "Kinks, The" and "Lola".
                gMusic.Track_artist = Trim(Strings.Left(gMusic.File_new_name, InStr(gMusic.File_new_name, ",") - 1))
                gMusic.Track_title = Trim(Mid(gMusic.File_new_name, InStr(gMusic.File_new_name, ",") + 1))
                ' An artist in the form made below of "The Kinks", "Kinks, The", keeps its ", The".
                If Strings.Left(gMusic.Track_title, 4) = "The," Then

                    gMusic.Track_artist = gMusic.Track_artist & ", The"
                    gMusic.Track_title = Trim(Mid(gMusic.Track_title, 5))

                End If

            ElseIf InStr(gMusic.File_new_name, " - ") > 0 Then

                gMusic.Track_artist = Trim(Strings.Left(gMusic.File_new_name, InStr(gMusic.File_new_name, " - ") - 1))
                ' Skipping 3 characters passes the whole " - ". "Queen - Bohemian Rhapsody" gives
                ' "Queen" and "Bohemian Rhapsody".
                gMusic.Track_title = Trim(Mid(gMusic.File_new_name, InStr(gMusic.File_new_name, " - ") + 3))

            ElseIf InStr(gMusic.File_new_name, "- ") > 0 Then

                gMusic.Track_artist = Trim(Strings.Left(gMusic.File_new_name, InStr(gMusic.File_new_name, "- ") - 1))
                ' Skipping only 1 character leaves the space, which Trim removes.
                gMusic.Track_title = Trim(Mid(gMusic.File_new_name, InStr(gMusic.File_new_name, "- ") + 1))

            ElseIf InStr(gMusic.File_new_name, "-") > 0 Then

                gMusic.Track_artist = Trim(Strings.Left(gMusic.File_new_name, InStr(gMusic.File_new_name, "-") - 1))
                gMusic.Track_title = Trim(Mid(gMusic.File_new_name, InStr(gMusic.File_new_name, "-") + 1))

            ElseIf gMusic.Track_title = "" Then

                gMusic.Track_title = gMusic.File_new_name

            End If

        End If

        gMusic.Track_artist = Trim(gMusic.Track_artist)

        Locals.Action = "Condition track artist"

        If gMusic.Track_artist = "" Then

            gMusic.Track_artist = "Unknown artist"

        End If

        ' "various" is tested before "unknown", so a name holding both ends as "Unknown artist".
        If InStr(LCase(gMusic.Track_artist), "various") > 0 Then

            gMusic.Track_artist = "Various artists"

        End If
        If InStr(LCase(gMusic.Track_artist), "unknown") > 0 Then

            gMusic.Track_artist = "Unknown artist"

        End If

        ' A leading "The " moves to the end: "The Kinks" becomes "Kinks, The". This is the form
        ' the comma parse above reverses.
        If Strings.Left(gMusic.Track_artist, 4) = "The " Then

            gMusic.Track_artist = Mid(gMusic.Track_artist, 5) & ", The"

        End If

        gMusic.Track_artist = Title_case_fn(Trim(gMusic.Track_artist))

        Locals.Action = "Condiction track title"

        gMusic.Track_title = Replace(gMusic.Track_title, "?", "")
        gMusic.Track_title = Replace(gMusic.Track_title, ".mp3", "")
        gMusic.Track_title = Replace(gMusic.Track_title, ".wma", "")

        If InStr(gMusic.Track_title, "amp") > 0 Then

            Debugger.Break()

        End If

        gMusic.Track_title = Trim(gMusic.Track_title)

        Locals.Action = "Get track album"

        ' An album is taken from the title only when the title ends in ")", is not an extended
        ' version, and no album is known yet. "Lola (Greatest Hits)" gives album "Greatest Hits"
        ' and title "Lola". The text between the first "(" and the first ")" after it is used.
        If InStr(gMusic.Track_title, "(") > 0 Then
            If Strings.Right(gMusic.Track_title, 1) = ")" Then
                If InStr(gMusic.Track_title, "(Extended Version)") = 0 Then
                    If gMusic.Track_album = "" Then

                        gMusic.Track_album = Mid(gMusic.Track_title, InStr(gMusic.Track_title, "(") + 1, 999)
                        gMusic.Track_album = Strings.Left(gMusic.Track_album, InStr(gMusic.Track_album, ")") - 1)
                        gMusic.Track_title = Trim(Strings.Left(gMusic.Track_title, InStr(gMusic.Track_title, "(") - 1))

                    End If

                End If

            End If

        End If

        gMusic.Track_album = Trim(gMusic.Track_album)

        Locals.Action = "Condition track album"

        ' These exact album strings are cleared, so they produce neither an album folder nor a
        ' bracketed album in the new name.
        If gMusic.Track_album = "The Absolute Best Beer Drinkin" Or _
           gMusic.Track_album = "The Best Beer Drinking Songs I" Or _
           gMusic.Track_album = "101 Driving Songs [Disc 5]" Then

            gMusic.Track_album = ""

        End If

        If gMusic.Track_album <> "" Then

            gMusic.Track_album = Title_case_fn(Trim(gMusic.Track_album))

        End If

        Locals.Action = "Separate artist and album from title"

        If gMusic.Track_artist <> "" Then

            If InStr(gMusic.Track_title, gMusic.Track_artist) = 1 Then

                ' A title that starts with the artist name loses as many leading characters as the
                ' name has. Artist "Queen" turns "Queen Bohemian Rhapsody" into "Bohemian Rhapsody".
                gMusic.Track_title = Mid(gMusic.Track_title, Len(gMusic.Track_artist) + 1)
                gMusic.Track_title = Trim(gMusic.Track_title)

            End If

        End If

        ' A title that holds the album in brackets, as in the new name "Artist, (Album) Title",
        ' loses it whether or not the title held the artist.
        If gMusic.Track_album <> "" Then

            If InStr(gMusic.Track_title, "(" & gMusic.Track_album & ")") > 0 Then

                ' This drops as many leading characters as the album plus its two brackets. For
                ' album "Greatest Hits" (13 characters), "(Greatest Hits) Lola" is read from
                ' position 16, giving " Lola", which is trimmed below.
                gMusic.Track_title = Mid(gMusic.Track_title, Len(gMusic.Track_album) + 3)

            End If
            If Strings.Left(gMusic.Track_title, 1) = "," Then

                gMusic.Track_title = Mid(gMusic.Track_title, 2)

            End If

            gMusic.Track_title = Trim(gMusic.Track_title)

        End If

        Locals.Action = "Condition track comment"

        gMusic.Track_comment = Trim(gMusic.Track_comment)

        If gMusic.Track_comment = " " Then

            gMusic.Track_comment = ""

        End If
        If gMusic.Track_comment = vbCr Then

            gMusic.Track_comment = ""

        End If
        If gMusic.Track_comment = vbCr & vbLf Then

            gMusic.Track_comment = ""

        End If
        ' A comment made solely of 28 NUL characters is treated as empty.
        If gMusic.Track_comment = StrDup(28, Chr(0)) Then

            gMusic.Track_comment = ""

        End If

        gMusic.Track_comment = Trim(gMusic.Track_comment)

        Locals.Action = "Condition track genre"

        If gMusic.Track_genre = "None" Then

            gMusic.Track_genre = ""

        End If

        gMusic.Track_genre = Trim(gMusic.Track_genre)

        Locals.Action = "Set file path"

        ' The folder is Path_start\Music\Artist, plus \Soundtrack when the new name contains
        ' "soundtrack". A Path_start of "D:\Media" gives "D:\Media\Music\Kinks, The".
        File.File_path = gMusic.Path_start & "\" & "Music"

        If gMusic.Track_artist = "" Then

            Debugger.Break()

            gMusic.Track_artist = "Various artists"

        End If

        If gMusic.Track_artist <> "" Then

            File.File_path = File.File_path & "\" & gMusic.Track_artist

        End If

        If InStr(gMusic.File_new_name, "soundtrack") > 0 Then

            File.File_path = File.File_path & "\" & "Soundtrack"

        End If

        ' The save step (btnMusic_save_one_Click_part_2) reads the destination folder from here.
        gMusic.File_new_full_name = File.File_path

        Locals.Action = "Condition file extension"

        ' This is the text after the last dot: "lola.mp3" gives "mp3". With no dot, InStrRev
        ' returns 0, so the whole name is kept.
        gMusic.File_extension = Mid(gMusic.File_original_name, InStrRev(gMusic.File_original_name, ".") + 1)

        Locals.Action = "Condition file new name"

        ' The new name is "Artist, (Album) Title", or "Artist, Title" without an album. "Kinks,
        ' The" with "Greatest Hits" and "Lola" gives "Kinks, The, (Greatest Hits) Lola", which a
        ' later call with False parses back to the same three values.
        gMusic.File_new_name = gMusic.Track_artist & ", "
        If gMusic.Track_album <> "" Then

            gMusic.File_new_name = gMusic.File_new_name & "(" & gMusic.Track_album & ") "

        End If
        gMusic.File_new_name = gMusic.File_new_name & gMusic.Track_title

        ' This is set on every path through the method. The caller tests it straight after the
        ' call.
        uOp.Success = True

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Reconditions gMusic from its new name, writes the MP3 tags, copies the source to the built
    ''' path, deletes the source, and removes its row from the naming grid. The outcome ends in
    ''' uOp.Success and the log. An empty File_new_name skips all of this and returns failure.
    ''' </summary>
    Sub btnMusic_save_one_Click_part_2()

        Dim Locals As udtLocals
        Dim File As udtFile

        Debugger.Break()

        Locals.Subr = "btnMusic_save_one_Click_part_2"
        uOp.Subr = Locals.Subr

        Locals.Status = "Initiation"

        If gMusic.File_new_name = "" Then

            Debugger.Break()

            uOp.Subr = ""

        Else

            Locals.Action = "Main start"

            Gmusic_conditioning(False)
            uOp.Subr = Locals.Subr

            If uOp.Success = False Then

                Debugger.Break()

                Locals.Error_count = Locals.Error_count + 1

                uOp.Success = False

            Else

                ' The flag is cleared so that what follows reflects only the tag and copy steps.
                uOp.Success = False


                ' When the source file has gone, the form is refreshed and Locals.Success stays
                ' False, so nothing is copied or removed.
                If Dir(gMusic.File_original_full_name) = "" Then

                    Debugger.Break()

                    Form_refresh(False)


                Else

                    ' Extended must exist before it is read; left empty, the tags are always written.
                    File.Extended = New udtFile_extended_properties
                    If gMusic.Track_artist <> File.Extended.Contributing_artists_13 Then

                        ' The v1 tag is tried first, and v2 only if v1 reports failure. The tag
                        ' written sets Locals.Success, which gates the copy below.
                        Mp3_tag_v1_set()

                        If uOp.Success = True Then

                            Locals.Success = uOp.Success

                        Else

                            Mp3_tag_v2_set()
                            Locals.Success = uOp.Success

                        End If

                    End If

                    uOp.Subr = Locals.Subr
                    ' The flag is cleared again after the tag calls. From here, only
                    ' Locals.Success records the result.
                    uOp.Success = False

                    If Locals.Success = True Then

                        Locals.Action = "Save it"

                        ' The destination folder that Gmusic_conditioning built.
                        File.File_path = gMusic.File_new_full_name
                        ' CreateDirectory also creates any missing parent folders, so Music and
                        ' the artist folder appear together when both are absent.
                        If Dir(File.File_path, vbDirectory) = "" Then


                            System.IO.Directory.CreateDirectory(File.File_path)

                        End If
                        If gMusic.Track_album <> "" Then
                            File.File_path = File.File_path & "\" & gMusic.Track_album

                            If Dir(File.File_path, vbDirectory) = "" Then

                                System.IO.Directory.CreateDirectory(File.File_path)

                            End If

                            gMusic.File_new_full_name = File.File_path & "\" & gMusic.File_new_name & "." & gMusic.File_extension


                        End If

                        ' The full target is the folder, the album subfolder when there is one,
                        ' then the new name and extension, as in ...\Kinks, The\Greatest
                        ' Hits\Kinks, The, (Greatest Hits) Lola.mp3.
                        gMusic.File_new_full_name = File.File_path & "\" & gMusic.File_new_name & "." & gMusic.File_extension

                        File.Copy_source = gMusic.File_original_full_name
                        File.Copy_destination = gMusic.File_new_full_name

                        If Dir(File.Copy_source, vbNormal) = "" Then

                            Debugger.Break()

                            Locals.Error_count = Locals.Error_count + 1

                            Locals.Status = "Failed"
                            Locals.Success = False

                        Else

                            ' An existing destination is never overwritten. The user is told, and
                            ' the source and its row stay for another try.
                            If Dir(File.Copy_destination, vbNormal) = "" Then

                                FileCopy(File.Copy_source, File.Copy_destination)

                                Locals.Success = True

                            Else

                                Locals.Success = False

                                uError.Message = "A file with this name already exists."

                                Msgbox_LIS(uError.Message, udtAlert_types.Information, udtDialogue_types.Okay_only, Me.tabMusic, udtDialogue_position.Bottom_right)

                            End If

                            ' Copy then Kill makes a move. The source is deleted and its grid row
                            ' dropped only after a successful copy.
                            If Locals.Success = True Then

                                Locals.Action = "Delete file " & File.Copy_source

                                Kill(File.Copy_source)
                                Locals.Msg = dgvMusic_naming.CurrentRow.Cells(dgvMusic_naming_New_name.Name).Value
                                dgvMusic_naming.Rows.RemoveAt(dgvMusic_naming.CurrentRow.Index)

                            End If

                            If dgvMusic_naming.Rows.Count >= 1 Then

                                ' When the row that became current has an empty first cell, the
                                ' first row is selected instead.
                                If dgvMusic_naming.CurrentRow.Cells(0).Value = "" Then

                                    dgvMusic_naming.Rows.Item(0).Selected = True

                                End If

                            End If

                            Refresh()

                            Locals.Msg = dgvMusic_naming.Rows.Count

                            ' With no files left, the buttons that act on a current row are
                            ' disabled.
                            If dgvMusic_naming.Rows.Count = 0 Then
                                btnMusic_swap.Enabled = False
                                btnMusic_save_one.Enabled = False
                                btnMusic_Google_it.Enabled = False
                            End If

                        End If

                    Else

                        Debugger.Break()

                        Locals.Error_count = Locals.Error_count + 1

                        Locals.Success = False

                    End If
                End If
            End If

            ' File is passed to File_properties_determine_fn whether or not the save succeeded.
            If Locals.Error_count > 0 Then

                Debugger.Break()

            End If

            If File_properties_determine_fn(File) = False Then

                Debugger.Break()

            End If

            uOp.Subr = Locals.Subr
            btnMusic_save_one.Focus()

            ' Status becomes "Failed" only on the missing-source branch above. Every other path is
            ' logged as "Completion", with the success flag logged alongside.
            If Locals.Status = "Cancelled" Or _
               Locals.Status = "Failed" Then

                Locals.Status = "Failed"
                Locals.Success = False

            Else

                Locals.Status = "Completion"

            End If

            If Locals.Success = True Then

                uOp.Success = True

            Else

                uOp.Success = False

            End If

            Log_write(Locals, 0, False)

        End If

        uOp.Subr = ""

        ' uOp.Success ends as a copy of Locals.Success on every path, including the empty-name
        ' branch, where Locals.Success was never set.
        If Locals.Success = True Then

            uOp.Success = True

        Else

            uOp.Success = False

        End If

    End Sub

#End Region


#Region "Gmusic: DataGridView"

    ''' <summary>
    ''' Empties the naming grid by removing row 0 once for each row in a snapshot of the grid.
    ''' uOp.Called_from is saved and restored around the call, so the caller's value survives.
    ''' </summary>
    Public Sub dgvMusic_naming_clear()

        Dim tRow As DataGridViewRow
        Dim tCalled_from As String

        uOp.Subr = "dgvMusic_naming clear"

        tCalled_from = uOp.Called_from
        uOp.Called_from = uOp.Subr

        If dgvMusic_naming.Rows.Count > 0 Then

            ' Over a copy of the rows, as the loop removes them from the grid.
            For Each tRow In New ArrayList(dgvMusic_naming.Rows)

                dgvMusic_naming.Rows.RemoveAt(0)

            Next

            ' The method calls itself again, so another pass removes any row still present. The
            ' recursion ends when Rows.Count is zero.
            dgvMusic_naming_clear()

        End If

        uOp.Called_from = tCalled_from

        uOp.Subr = ""

    End Sub


#End Region

#Region "Gmusic: DataGridView: dgvMusic_details"

    ''' <summary>
    ''' Ensures the details grid has its seven tag rows and blanks both value columns in every row
    ''' without removing any row.
    ''' </summary>
    Public Sub dgvMusic_details_clear_contents()

        Dim tRow As DataGridViewRow

        While dgvMusic_details.Rows.Count < 7

            dgvMusic_details.Rows.Add()

        End While

        For Each tRow In dgvMusic_details.Rows

            tRow.Cells(Me.dgvMusic_details_gMusic.Name).Value = ""
            tRow.Cells(Me.dgvMusic_details_Mp3_tag.Name).Value = ""

        Next

    End Sub

    ''' <summary>
    ''' Shows gMusic's seven tag values in column 0 of the details grid, in the row order
    ''' Gmusic_conditioning(True) reads back. The step is always logged as completed.
    ''' </summary>
    Public Sub dgvMusic_details_fill()

        Dim Locals As udtLocals

        Debugger.Break()

        Locals.Subr = "dgvMusic_details fill"

        Locals.Action = "Add meta-data to the data grid view"

        While dgvMusic_details.Rows.Count < 7

            dgvMusic_details.Rows.Add()

        End While

        dgvMusic_details.Item(0, 0).Value = gMusic.Track_artist
        dgvMusic_details.Item(0, 1).Value = gMusic.Track_album
        dgvMusic_details.Item(0, 2).Value = gMusic.Track_year
        dgvMusic_details.Item(0, 3).Value = gMusic.Track_number
        dgvMusic_details.Item(0, 4).Value = gMusic.Track_title
        dgvMusic_details.Item(0, 5).Value = gMusic.Track_comment
        dgvMusic_details.Item(0, 6).Value = gMusic.Track_genre

        Refresh()

        Locals.Success = True

        If Locals.Status = "Cancelled" Or _
           Locals.Status = "Failed" Then

            Locals.Status = "Failed"
            Locals.Success = False

        Else

            Locals.Status = "Completion"

        End If

        Log_write(Locals, 0, False)

        uOp.Subr = ""

    End Sub

#End Region

    ''' <summary>
    ''' Holds 35 string properties, each name ending in its position from 0 to 34. In this file,
    ''' only Contributing_artists_13 is read, when deciding whether to write the tags.
    ''' </summary>
    Public Structure udtFile_extended_properties
        Public Name_0 As String
        Public Size_1 As String
        Public Item_type_2 As String
        Public Date_modified_3 As String
        Public Date_created_4 As String
        Public Date_accessed_5 As String
        Public Attributes_6 As String
        Public Offline_status_7 As String
        Public Availability_8 As String
        Public Perceived_type_9 As String
        Public Owner_10 As String
        Public Kind_11 As String
        Public Date_taken_12 As String
        Public Contributing_artists_13 As String
        Public Album_14 As String
        Public Year_15 As String
        Public Genre_16 As String
        Public Conductors_17 As String
        Public Tags_18 As String
        Public Rating_19 As String
        Public Authors_20 As String
        Public Title_21 As String
        Public Subject_22 As String
        Public Categories_23 As String
        Public Comments_24 As String
        Public Copyright_25 As String
        Public Hash_26 As String
        Public Length_27 As String
        Public Bit_rate_28 As String
        Public Protected_29 As String
        Public Camera_model_30 As String
        Public Dimensions_31 As String
        Public Camera_maker_32 As String
        Public Company_33 As String
        Public File_description_34 As String
    End Structure

End Class
