' Reads and writes MP3 tag data for the music renamer on the main form and links it to two grids.
' Selecting a row in dgvMusic_naming parses that row's new file name into the gMusic track fields,
' checks that the file exists, fills dgvMusic_details and calls Mp3_tag_v1_get to put the file's
' ID3v1 values in column 1. Ending a cell edit copies the grid values back into gMusic.
' Mp3_tag_v1_set and Mp3_tag_v2_set write those fields into the file. Each routine reports through
' the shared uOp: Subr names the running routine and Success holds the outcome, while Event_ and
' Called_from let a handler skip work during initialisation or clears.
Imports System.IO
Imports System.Timers
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Devart.Data.SQLite
Imports Microsoft.VisualBasic.FileIO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the Shell's detail columns 0 to 34 of one file into tFile.Extended as display
    ''' strings. ByRef makes the filled values reach the caller's variable. If ParseName finds no
    ''' file named File_name in File_path, Extended is left as it was.
    ''' </summary>
    Private Sub Determine_file_properties_get_extended_properties(ByRef tFile As udtFile)

        Dim App_shell As Shell32.Shell
        Dim objShellFolder As Shell32.Folder
        Dim objShellItem As Shell32.FolderItem

        Dim uLocal As udtLocals = Nothing

        Stop

        uOp.Subr = "Determine file properties get extended properties"

        App_shell = New Shell32.Shell

        ' NameSpace opens the folder and ParseName looks the file up inside it by bare name, so
        ' File_path must be the folder alone and File_name the name alone.
        objShellFolder = App_shell.NameSpace(tFile.File_path)
        objShellItem = objShellFolder.ParseName(tFile.File_name)

        If objShellItem IsNot Nothing Then

            With tFile.Extended

                ' Each field gets GetDetailsOf with the column index that ends its name. The
                ' results are the text the Shell shows, such as a formatted size or date, not raw
                ' numbers, so callers must parse them before doing arithmetic.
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

        ' Dropping the references lets the COM objects be released once the garbage collector
        ' runs. It does not release them at once.
        objShellItem = Nothing
        objShellFolder = Nothing
        App_shell = Nothing

        ' Clears the routine name set at entry, so later log lines are not tied to this routine.
        uOp.Subr = ""

    End Sub

    Private Sub Determine_file_properties_mp3_properties()

    End Sub

#Region "Mp3 tags"

    ''' <summary>
    ''' The 80 standard ID3v1 genres; a genre's number is its place in this list, from 0. A number
    ''' outside the list is shown and written as the number itself.
    ''' </summary>
    Private Const cId3v1_genres As String = "Blues|Classic Rock|Country|Dance|Disco|Funk|Grunge|Hip-Hop|Jazz|Metal|New Age|Oldies|Other|Pop|R&B|Rap|Reggae|Rock|Techno|Industrial|" &
        "Alternative|Ska|Death Metal|Pranks|Soundtrack|Euro-Techno|Ambient|Trip-Hop|Vocal|Jazz+Funk|Fusion|Trance|Classical|Instrumental|Acid|House|Game|Sound Clip|Gospel|Noise|" &
        "AlternRock|Bass|Soul|Punk|Space|Meditative|Instrumental Pop|Instrumental Rock|Ethnic|Gothic|Darkwave|Techno-Industrial|Electronic|Pop-Folk|Eurodance|Dream|Southern Rock|Comedy|Cult|Gangsta|" &
        "Top 40|Christian Rap|Pop/Funk|Jungle|Native American|Cabaret|New Wave|Psychadelic|Rave|Showtunes|Trailer|Lo-Fi|Tribal|Acid Punk|Acid Jazz|Polka|Retro|Musical|Rock & Roll|Hard Rock"

    ''' <summary>
    ''' Fills column 1 ("Mp3 Tag") of dgvMusic_details, rows 0 to 6 (artist, album, year, track
    ''' number, title, comment, genre), from the ID3v1 tag of gMusic.File_original_full_name: the
    ''' last 128 bytes, starting "TAG". A zero byte 125 followed by a nonzero byte 126 is the ID3v1.1
    ''' track number, and the comment is then 28 bytes instead of 30. Text is ISO-8859-1, cut at the
    ''' first zero byte, with trailing spaces trimmed. A file without the tag leaves the column
    ''' blank and still succeeds. The outcome is in uOp.Success.
    ''' </summary>
    Public Sub Mp3_tag_v1_get()

        Dim uLocal As udtLocals = Nothing
        Dim tStream As System.IO.FileStream = Nothing
        ' The buffer starts as 128 zero bytes. A file shorter than 128 bytes leaves it that way,
        ' so the "TAG" test below fails and the column comes out blank.
        Dim tTag(127) As Byte
        ' The index is the dgvMusic_details row, so the decode below fills it out of byte order:
        ' byte 3 (title) goes to index 4, and byte 33 (artist) goes to index 0.
        Dim tValue(6) As String
        ' Split gives the genre names indexed from 0, and UBound(tGenres) is the highest number
        ' that has a name.
        Dim tGenres() As String = Split(cId3v1_genres, "|")
        Dim n As Integer
        ' tLength bytes of tBytes from tStart, cut at the first zero byte, with trailing spaces
        ' trimmed. It captures no variable, which On Error would not allow.
        Dim Field_read = Function(tBytes() As Byte, tStart As Integer, tLength As Integer) As String
                             ' Example: a 30-byte title holding "Song" and 26 zero bytes gives
                             ' "Song", and "Song" padded with spaces also gives "Song". A field
                             ' whose first byte is zero gives "".
                             Dim tString As String = System.Text.Encoding.GetEncoding(28591).GetString(tBytes, tStart, tLength)
                             ' InStr is 1-based, so Left with position minus 1 keeps only the
                             ' characters before the first zero.
                             If InStr(tString, vbNullChar) > 0 Then tString = Microsoft.VisualBasic.Left(tString, InStr(tString, vbNullChar) - 1)
                             Return RTrim(tString)
                         End Function

        uLocal.Subr = "Mp3 tag v1 get"
        uOp.Subr = uLocal.Subr
        uLocal.Status = "Initiation"

        On Error GoTo Error_handler

        ' Every row gets a string even when the file has no tag, so stale values from the last
        ' file are overwritten with blanks.
        For n = 0 To 6 : tValue(n) = "" : Next

        uLocal.Action = "Read tag"
        ' A missing or locked file raises an error here. Error_handler takes over and uOp.Success
        ' ends False.
        tStream = New System.IO.FileStream(gMusic.File_original_full_name, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
        If tStream.Length >= 128 Then
            tStream.Seek(-128, System.IO.SeekOrigin.End)
            ' The length check guarantees 128 bytes after the seek, so ReadByte never returns -1
            ' here and CByte cannot overflow.
            For n = 0 To 127 : tTag(n) = CByte(tStream.ReadByte()) : Next
        End If
        ' The file is closed before decoding, so it is not held open while the grid is updated.
        tStream.Close() : tStream = Nothing

        If tTag(0) = Asc("T") And tTag(1) = Asc("A") And tTag(2) = Asc("G") Then

            uLocal.Action = "Decode tag"
            ' Fixed ID3v1 offsets: title 3-32, artist 33-62, album 63-92, year 93-96, comment from
            ' 97, genre at 127.
            tValue(4) = Field_read(tTag, 3, 30)
            tValue(0) = Field_read(tTag, 33, 30)
            tValue(1) = Field_read(tTag, 63, 30)
            tValue(2) = Field_read(tTag, 93, 4)
            ' Example: byte 125 = 0 and byte 126 = 7 give track "7" and a 28-byte comment
            ' (97-124). A nonzero byte 125 means the comment runs to byte 126.
            If tTag(125) = 0 And tTag(126) <> 0 Then
                tValue(5) = Field_read(tTag, 97, 28)
                tValue(3) = CStr(tTag(126))
            Else
                tValue(5) = Field_read(tTag, 97, 30)
            End If
            ' 255 means no genre.
            If tTag(127) <= UBound(tGenres) Then
                tValue(6) = tGenres(tTag(127))
            ElseIf tTag(127) <> 255 Then
                tValue(6) = CStr(tTag(127))
            End If

        Else

            uLocal.Action = "No ID3v1 tag"

        End If

        ' The action text is extended instead of replaced, so the log keeps whether a tag was
        ' found.
        uLocal.Action = uLocal.Action & ", fill column Mp3 Tag"
        ' Item(1, n) for rows 0 to 6 would fail on a shorter grid, so missing rows are added
        ' first.
        While dgvMusic_details.Rows.Count < 7
            dgvMusic_details.Rows.Add()
        End While
        For n = 0 To 6
            dgvMusic_details.Item(1, n).Value = tValue(n)
        Next

        ' Success is set only here, after the grid is filled. The GoTo skips the handler.
        uLocal.Success = udtBoolean_extended.True_
        GoTo Exit_point

Error_handler:
        ' Err is copied first because Resume clears it.
        uLocal.Error_number = Err.Number : uLocal.Error_description = Err.Description : uLocal.Error_source = Err.Source
        uLocal.Action = uLocal.Action & ": error " & Err.Number & ", " & Err.Description
        Stop
        uLocal.Error_count += 1 : uLocal.Status = "Failed" : uLocal.Success = udtBoolean_extended.False_
        ' Closes the stream if the failure came between opening and closing, so the file is not
        ' left open. Setting it to Nothing stops a second close.
        If tStream IsNot Nothing Then tStream.Close() : tStream = Nothing
        ' Resume leaves error-handling mode, so a later error in Exit_point is not treated as an
        ' error inside the handler.
        Resume Exit_point

Exit_point:
        ' Only Failed or Cancelled count as failure. Any other status, including the blank initial
        ' one, becomes Completion.
        If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then uLocal.Status = "Failed" : uLocal.Success = udtBoolean_extended.False_ Else uLocal.Status = "Completion"
        Log_write(uLocal, 0, False)
        uOp.Subr = ""
        ' Maps the three-valued udtBoolean_extended onto uOp.Success. Anything other than True_,
        ' including an unset value, reads as False.
        If uLocal.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

    ''' <summary>
    ''' Writes gMusic.Track_* into the ID3v1 tag of gMusic.File_original_full_name, over the tag
    ''' already there or appended when there is none. With a track number (1 to 255; "3/12" counts
    ''' as 3) the tag is ID3v1.1 and the comment holds 28 bytes, otherwise 30. The genre is a name
    ''' from cId3v1_genres in any letter case, a number 0 to 255, or blank.
    ''' Values that do not fit ID3v1 (text over 30 bytes, a year over 4 characters, characters
    ''' outside ISO-8859-1, an unknown genre) are not cut: nothing is written and uOp.Success is
    ''' False, and the caller then writes an ID3v2 tag with Mp3_tag_v2_set.
    ''' </summary>
    Public Sub Mp3_tag_v1_set()

        Dim uLocal As udtLocals = Nothing
        Dim tStream As System.IO.FileStream = Nothing
        Dim tTag(127) As Byte
        Dim tGenres() As String = Split(cId3v1_genres, "|")
        ' Zero means no track number, which keeps the tag ID3v1.0 and the comment at 30 bytes.
        Dim tTrack As Integer = 0
        ' 255 is written when the genre is blank, the same value Mp3_tag_v1_get reads as no genre.
        Dim tGenre As Integer = 255
        Dim tComment_length As Integer = 30
        Dim tString As String
        Dim tHas_tag As Boolean
        Dim n As Integer
        ' Puts tText into tInto at tStart, padded with zero bytes to tLength; False when it does not
        ' fit. It captures no variable, which On Error would not allow.
        Dim Field_write = Function(tInto() As Byte, tText As String, tStart As Integer, tLength As Integer) As Boolean
                              ' The field is not padded here. It relies on tTag being a new
                              ' all-zero array in which each field is written only once.
                              Dim tEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
                              ' Appending "" turns a Nothing value into an empty string, which
                              ' writes an all-zero field.
                              Dim tBytes() As Byte = tEncoding.GetBytes(tText & "")
                              ' The round trip catches characters the encoding cannot hold: they
                              ' are replaced when encoded, so decoding gives different text and
                              ' the field is refused rather than altered.
                              If tBytes.Length > tLength Or tEncoding.GetString(tBytes) <> tText & "" Then Return False
                              Array.Copy(tBytes, 0, tInto, tStart, tBytes.Length)
                              Return True
                          End Function

        uLocal.Subr = "Mp3 tag v1 set"
        uOp.Subr = uLocal.Subr
        uLocal.Status = "Initiation"

        On Error GoTo Error_handler

        uLocal.Action = "Track number"
        ' Example: " 03 / 12 " trims to "03 / 12", the part before "/" trims to "03", and tTrack
        ' becomes 3.
        tString = Trim(gMusic.Track_number & "")
        If InStr(tString, "/") > 0 Then tString = Trim(Microsoft.VisualBasic.Left(tString, InStr(tString, "/") - 1))
        If tString <> "" Then
            ' The Like pattern matches any non-digit, so "-1", "3a" and "1.5" are refused. The
            ' length test refuses "0007" before CInt sees it.
            If tString Like "*[!0-9]*" Or Len(tString) > 3 Then uLocal.Msg = "The track number" : GoTo Does_not_fit
            tTrack = CInt(tString)
            If tTrack > 255 Then uLocal.Msg = "The track number" : GoTo Does_not_fit
            ' "0" or "000" parse to zero and so count as no track. The comment keeps 30 bytes.
            If tTrack > 0 Then tComment_length = 28
        End If

        uLocal.Action = "Genre"
        tString = Trim(gMusic.Track_genre & "")
        If tString <> "" Then
            tGenre = -1
            ' One to three digits is read as a number: "256" leaves tGenre at -1 and is refused.
            ' Anything else, including "1000", is looked up by name.
            If Not (tString Like "*[!0-9]*") And Len(tString) <= 3 Then
                If CInt(tString) <= 255 Then tGenre = CInt(tString)
            Else
                For n = 0 To UBound(tGenres)
                    ' CompareMethod.Text ignores letter case, so "rock" and "ROCK" both give 17.
                    If StrComp(tGenres(n), tString, CompareMethod.Text) = 0 Then tGenre = n : Exit For
                Next
            End If
            If tGenre < 0 Then uLocal.Msg = "The genre" : GoTo Does_not_fit
        End If

        uLocal.Action = "Build tag"
        ' The whole tag is built before the file is opened, so any value that does not fit leaves
        ' the file untouched.
        tTag(0) = Asc("T") : tTag(1) = Asc("A") : tTag(2) = Asc("G")
        ' Fields are checked in tag order. The first that fails sets Msg, and the rest are not
        ' checked.
        If Not Field_write(tTag, Trim(gMusic.Track_title & ""), 3, 30) Then uLocal.Msg = "The title" : GoTo Does_not_fit
        If Not Field_write(tTag, Trim(gMusic.Track_artist & ""), 33, 30) Then uLocal.Msg = "The artist" : GoTo Does_not_fit
        If Not Field_write(tTag, Trim(gMusic.Track_album & ""), 63, 30) Then uLocal.Msg = "The album" : GoTo Does_not_fit
        If Not Field_write(tTag, Trim(gMusic.Track_year & ""), 93, 4) Then uLocal.Msg = "The year" : GoTo Does_not_fit
        If Not Field_write(tTag, Trim(gMusic.Track_comment & ""), 97, tComment_length) Then uLocal.Msg = "The comment" : GoTo Does_not_fit
        ' ID3v1.1: a zero byte, then the track number, in the comment's last two bytes.
        If tTrack > 0 Then tTag(125) = 0 : tTag(126) = CByte(tTrack)
        ' CByte cannot overflow: by now tGenre is 0 to 255, or the default 255.
        tTag(127) = CByte(tGenre)

        uLocal.Action = "Write tag"
        ' ReadWrite is needed to test for an old tag and then write. FileShare.None keeps other
        ' readers out while the tag changes.
        tStream = New System.IO.FileStream(gMusic.File_original_full_name, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None)
        If tStream.Length >= 128 Then
            tStream.Seek(-128, System.IO.SeekOrigin.End)
            ' AndAlso stops reading at the first mismatch. The position after the test does not
            ' matter because both branches below seek again.
            tHas_tag = tStream.ReadByte() = Asc("T") AndAlso tStream.ReadByte() = Asc("A") AndAlso tStream.ReadByte() = Asc("G")
        End If
        ' Example: a 5,000,128-byte file with a tag is overwritten from byte 5,000,000 and keeps
        ' its length. The same file without a tag grows to 5,000,256 bytes.
        If tHas_tag Then
            uLocal.Action = "Replace tag"
            tStream.Seek(-128, System.IO.SeekOrigin.End)
        Else
            uLocal.Action = "Append tag"
            tStream.Seek(0, System.IO.SeekOrigin.End)
        End If
        tStream.Write(tTag, 0, 128)
        tStream.Close() : tStream = Nothing

        uLocal.Success = udtBoolean_extended.True_
        GoTo Exit_point

Does_not_fit:
        ' Not an error: the values are for an ID3v2 tag.
        uLocal.Action = uLocal.Msg & " does not fit an ID3v1 tag"
        ' Error_count is left alone, so the log tells a value that does not fit apart from an I/O
        ' error. Status Failed makes Exit_point log a failure.
        uLocal.Status = "Failed" : uLocal.Success = udtBoolean_extended.False_
        GoTo Exit_point

Error_handler:
        uLocal.Error_number = Err.Number : uLocal.Error_description = Err.Description : uLocal.Error_source = Err.Source
        uLocal.Action = uLocal.Action & ": error " & Err.Number & ", " & Err.Description
        Stop
        uLocal.Error_count += 1 : uLocal.Status = "Failed" : uLocal.Success = udtBoolean_extended.False_
        ' Releases the file if the error came after it was opened. A failure while writing can
        ' leave a partly written last 128 bytes.
        If tStream IsNot Nothing Then tStream.Close() : tStream = Nothing
        Resume Exit_point

Exit_point:
        If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then uLocal.Status = "Failed" : uLocal.Success = udtBoolean_extended.False_ Else uLocal.Status = "Completion"
        Log_write(uLocal, 0, False)
        uOp.Subr = ""
        If uLocal.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

    ''' <summary>
    ''' Writes gMusic.Track_* as an ID3v2.3 tag at the front of gMusic.File_original_full_name:
    ''' TPE1 artist, TALB album, TYER year, TRCK track number, TIT2 title, COMM comment (language
    ''' "eng", empty description) and TCON genre, leaving out blank values. An ID3v2 tag already
    ''' there is replaced; the audio and an ID3v1 tag at the end are kept. Text is ISO-8859-1.
    ''' The new file is written beside the old one as "*.tag.tmp" and then takes its place. The
    ''' outcome is in uOp.Success.
    ''' </summary>
    Public Sub Mp3_tag_v2_set()

        Dim uLocal As udtLocals = Nothing
        ' The whole file is held in memory, because the new tag goes in front and every later byte
        ' moves.
        Dim tFile_bytes() As Byte
        ' Zero means no old tag, so the copy below starts at byte 0.
        Dim tOld_tag_length As Integer = 0
        Dim tFrames As New System.IO.MemoryStream
        Dim tOutput As System.IO.FileStream = Nothing
        Dim tTemp_file As String = ""
        Dim tSize As Integer
        ' One frame: the 4-character id, the size (plain big-endian in v2.3, unlike the tag size),
        ' two zero flag bytes, then the text encoding byte (0, ISO-8859-1) and the text. COMM has
        ' the language and an empty, terminated description before its text. The frame goes on
        ' the end of tInto. It captures no variable, which On Error would not allow.
        Dim Frame_add = Sub(tInto As System.IO.MemoryStream, tId As String, tText As String)
                            Dim tLatin_1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
                            Dim tBody As New System.IO.MemoryStream
                            Dim tBytes() As Byte
                            ' A blank or Nothing value adds no frame at all, not an empty one.
                            tText = Trim(tText & "")
                            If tText <> "" Then
                                tBody.WriteByte(0)
                                ' Four bytes: the three-letter language and a zero that ends the
                                ' empty description.
                                If tId = "COMM" Then tBody.Write(tLatin_1.GetBytes("eng" & ChrW(0)), 0, 4)
                                tBytes = tLatin_1.GetBytes(tText)
                                tBody.Write(tBytes, 0, tBytes.Length)
                                ' Every id passed here is four ASCII characters, so exactly four
                                ' bytes are written.
                                tInto.Write(tLatin_1.GetBytes(tId), 0, 4)
                                ' Example: TCON with "Rock" has a 5-byte body (encoding byte plus
                                ' 4), so the size bytes are 00 00 00 05. COMM with "Hi" has 1 + 4
                                ' + 2 = 7.
                                tInto.Write(New Byte() {CByte((tBody.Length >> 24) And &HFF), CByte((tBody.Length >> 16) And &HFF), CByte((tBody.Length >> 8) And &HFF), CByte(tBody.Length And &HFF), 0, 0}, 0, 6)
                                tInto.Write(tBody.ToArray(), 0, CInt(tBody.Length))
                            End If
                        End Sub

        uLocal.Subr = "Mp3 tag v2 set"
        uOp.Subr = uLocal.Subr
        uLocal.Status = "Initiation"

        On Error GoTo Error_handler

        uLocal.Action = "Read file"
        ' A missing or locked file raises an error here, before anything is written.
        tFile_bytes = System.IO.File.ReadAllBytes(gMusic.File_original_full_name)

        uLocal.Action = "Find ID3v2 tag"
        ' "ID3", version, revision, flags, then the size as four 7-bit bytes, not counting the
        ' 10-byte header.
        If tFile_bytes.Length >= 10 Then
            ' A header whose size bytes have the high bit set is not treated as a tag. Its bytes
            ' are kept as audio.
            If tFile_bytes(0) = Asc("I") And tFile_bytes(1) = Asc("D") And tFile_bytes(2) = Asc("3") And
               tFile_bytes(6) < &H80 And tFile_bytes(7) < &H80 And tFile_bytes(8) < &H80 And tFile_bytes(9) < &H80 Then
                ' Example: size bytes 00 00 02 01 give (2 << 7) Or 1 = 257, so the old tag takes
                ' 267 bytes from the start.
                tOld_tag_length = 10 + ((CInt(tFile_bytes(6)) << 21) Or (CInt(tFile_bytes(7)) << 14) Or (CInt(tFile_bytes(8)) << 7) Or CInt(tFile_bytes(9)))
            End If
        End If

        uLocal.Action = "Build tag"
        ' Frames appear in the file in this call order. Readers find frames by id, so the order
        ' matters only to the byte layout.
        Frame_add(tFrames, "TPE1", gMusic.Track_artist)
        Frame_add(tFrames, "TALB", gMusic.Track_album)
        Frame_add(tFrames, "TYER", gMusic.Track_year)
        Frame_add(tFrames, "TRCK", gMusic.Track_number)
        Frame_add(tFrames, "TIT2", gMusic.Track_title)
        Frame_add(tFrames, "COMM", gMusic.Track_comment)
        Frame_add(tFrames, "TCON", gMusic.Track_genre)
        tSize = CInt(tFrames.Length)

        uLocal.Action = "Write file"
        ' Example: "Song.mp3" gets "Song.mp3.tag.tmp" in the same folder, so the Move below stays
        ' within one folder.
        tTemp_file = gMusic.File_original_full_name & ".tag.tmp"
        ' FileMode.Create truncates a temporary file left by an earlier failed run.
        tOutput = New System.IO.FileStream(tTemp_file, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None)
        ' With every value blank there is no frame, and no tag is written; an old one still goes.
        If tSize > 0 Then
            ' Version 3, revision 0, no flags. The size is split into 7-bit groups: 300 gives 300
            ' >> 7 = 2 and 300 And &H7F = 44, so the bytes are 00 00 02 2C.
            tOutput.Write(New Byte() {Asc("I"), Asc("D"), Asc("3"), 3, 0, 0,
                                      CByte((tSize >> 21) And &H7F), CByte((tSize >> 14) And &H7F), CByte((tSize >> 7) And &H7F), CByte(tSize And &H7F)}, 0, 10)
            tOutput.Write(tFrames.ToArray(), 0, tSize)
        End If
        ' Copies everything after the old tag, including the audio and any ID3v1 tag at the end.
        ' An old size larger than the file makes the count negative, which raises an error before
        ' the original is touched.
        tOutput.Write(tFile_bytes, tOld_tag_length, tFile_bytes.Length - tOld_tag_length)
        tOutput.Close() : tOutput = Nothing

        uLocal.Action = "Replace file"
        ' Between the Delete and the Move the original name does not exist, and the temporary file
        ' holds the only copy.
        System.IO.File.Delete(gMusic.File_original_full_name)
        System.IO.File.Move(tTemp_file, gMusic.File_original_full_name)
        ' Cleared once the move is done, so the name no longer refers to a file.
        tTemp_file = ""

        uLocal.Success = udtBoolean_extended.True_
        GoTo Exit_point

Error_handler:
        uLocal.Error_number = Err.Number : uLocal.Error_description = Err.Description : uLocal.Error_source = Err.Source
        uLocal.Action = uLocal.Action & ": error " & Err.Number & ", " & Err.Description
        Stop
        uLocal.Error_count += 1 : uLocal.Status = "Failed" : uLocal.Success = udtBoolean_extended.False_
        If tOutput IsNot Nothing Then tOutput.Close() : tOutput = Nothing
        ' The temporary file goes only while the original is still there.
        If tTemp_file <> "" Then
            ' After the original has been deleted, the temporary file is the only copy of the data
            ' and is kept.
            If System.IO.File.Exists(gMusic.File_original_full_name) And System.IO.File.Exists(tTemp_file) Then System.IO.File.Delete(tTemp_file)
        End If
        Resume Exit_point

Exit_point:
        If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then uLocal.Status = "Failed" : uLocal.Success = udtBoolean_extended.False_ Else uLocal.Status = "Completion"
        Log_write(uLocal, 0, False)
        uOp.Subr = ""
        If uLocal.Success = udtBoolean_extended.True_ Then uOp.Success = True Else uOp.Success = False

    End Sub

#End Region

    ''' <summary>
    ''' Rebuilds gMusic and the details grid each time a whole row of the naming grid becomes
    ''' selected. The new name is split into artist, title and album, the file is checked, and its
    ''' ID3v1 tag is read into column 1.
    ''' </summary>
    Private Sub dgvMusic_naming_SelectionChanged(sender As Object, e As EventArgs) Handles dgvMusic_naming.SelectionChanged

        Dim Name_segment As String
        Dim uLocal As udtLocals = Nothing

        Stop

        uLocal.Subr = "dgvMusic_naming_SelectionChanged"

        With uOp

            ' During initialisation, only a call from "Music renamer" gets through. Other calls
            ' fall to Exit_point without doing anything.
            If .Form_initialising = True And .Called_from <> "Music renamer" Then

            Else

                ' Selection changes from a tab switch or from clearing this grid are ignored.
                ' Exit_point still clears uOp.Subr, and nothing is logged.
                If .Called_from = "tabControl_main_SelectedIndexChanged" Then GoTo Exit_point
                If .Called_from = "dgvMusic_naming clear" Then GoTo Exit_point

                ' Event_ is taken only when no outer event has claimed it. Exit_point clears it
                ' only if this handler set it, so nested handlers leave the outer event name in
                ' place.
                If .Event_ = "" Then .Event_ = uLocal.Subr

                ' The called routines run with uOp.Subr set to the event name. It is restored to
                ' this handler's name after each call, because a called routine may change it.
                .Subr = .Event_

                ' The album branches below set Track_album only while it is blank, so the parsing
                ' relies on the state this call leaves in gMusic.
                Gmusic_clear()

                .Subr = uLocal.Subr

                dgvMusic_details_clear_contents()

                .Subr = uLocal.Subr

                Statuslabel2_set("", Nothing)

                Refresh()

                uLocal.Action = "Main start"

                '-----------------------------------

                ' Mono raises SelectionChanged also part-way through a change, before the whole row
                ' is selected; the cells are read by column below.
                If dgvMusic_naming.SelectedCells.Count >= dgvMusic_naming.ColumnCount Then

                    uLocal.Action = "Determine file basic meta-data"

                    If uApp.Debug = True Then uLocal.Msg = dgvMusic_details.Rows.Count

                    ' Any selected cell leads to the row. Columns are found by their Index, so
                    ' reordering the columns does not change what is read.
                    gMusic.File_original_name = dgvMusic_naming.SelectedCells(0).OwningRow.Cells(dgvMusic_naming_Original_name.Index).Value
                    gMusic.File_new_name = Trim(dgvMusic_naming.SelectedCells(0).OwningRow.Cells(dgvMusic_naming_New_name.Index).Value)

                    ' A row without a new name parses nothing, reads no tag and reports failure,
                    ' but is still logged.
                    If gMusic.File_new_name = "" Then

                        uOp.Success = False

                    Else

                        uLocal.Action = "Populate gMusic"

                        Name_segment = gMusic.File_new_name

                        ' Without a comma the name is split at its first "-". A comma, if present,
                        ' takes precedence even when a "-" also appears.
                        If InStr(gMusic.File_new_name, ",") = 0 Then 'A - B (C)

                            ' A name with neither a comma nor a "-" sets no track fields.
                            If InStr(gMusic.File_new_name, "-") = 0 Then 'A (B)

                            Else

                                ' Example: "Abba - Waterloo (Gold)" gives artist "Abba " with its
                                ' space kept, and segment " Waterloo (Gold)".
                                gMusic.Track_artist = Microsoft.VisualBasic.Left(gMusic.File_new_name, InStr(gMusic.File_new_name, "-") - 1)

                                Name_segment = Mid(gMusic.File_new_name, InStr(gMusic.File_new_name, "-") + 1)

                                If InStr(Name_segment, "(") = 0 Then 'A

                                    ' The title keeps any spaces around it, unlike the bracket
                                    ' branch, which trims it.
                                    gMusic.Track_title = Name_segment

                                ElseIf gMusic.Track_album = "" Then

                                    ' The 999 length takes the rest of the segment. The next line
                                    ' cuts the album at its ")", or keeps the rest when the bracket
                                    ' is left open. " Title (Album)" gives album "Album" and title
                                    ' "Title".
                                    gMusic.Track_album = Mid(Name_segment, InStr(Name_segment, "(") + 1, 999)
                                    gMusic.Track_album = Microsoft.VisualBasic.Left(gMusic.Track_album, InStr(gMusic.Track_album & ")", ")") - 1)

                                    gMusic.Track_title = Trim(Microsoft.VisualBasic.Left(Name_segment, InStr(Name_segment, "(") - 1))

                                Else 'A (B)

                                    Stop

                                End If

                            End If

                        Else

                            ' Example: "Smith, Jones - Song" splits at the comma only, giving
                            ' artist "Smith" and title " Jones - Song".
                            gMusic.Track_artist = Microsoft.VisualBasic.Left(gMusic.File_new_name, InStr(gMusic.File_new_name, ",") - 1)

                            Name_segment = Mid(gMusic.File_new_name, InStr(gMusic.File_new_name, ",") + 1)

                            If InStr(Name_segment, "(") = 0 Then 'A

                                gMusic.Track_title = Name_segment

                            ElseIf gMusic.Track_album = "" Then

                                gMusic.Track_album = Mid(Name_segment, InStr(Name_segment, "(") + 1, 999)
                                gMusic.Track_album = Microsoft.VisualBasic.Left(gMusic.Track_album, InStr(gMusic.Track_album & ")", ")") - 1)

                                gMusic.Track_title = Trim(Microsoft.VisualBasic.Left(Name_segment, InStr(Name_segment, "(") - 1))

                            Else 'A (B)

                                Stop

                            End If

                        End If


                        Gmusic_conditioning(True)

                        ' Restores this handler's name, since the called routine may have changed
                        ' uOp.Subr.
                        uOp.Subr = uLocal.Subr

                        uLocal.Action = "Check integrity"

                        ' The full name is rebuilt from Path_start and the grid's original name.
                        ' The Mp3 tag routines read and write this path.
                        gMusic.File_original_full_name = gMusic.Path_start & "\" & gMusic.File_original_name

                        ' Dir returns "" when nothing matches. The form is then refreshed and the
                        ' handler exits without reading a tag or logging.
                        If Dir(gMusic.File_original_full_name) = "" Then

                            Form_refresh(False)

                            GoTo Exit_point

                        End If

                        ' Column 1 is written next by Mp3_tag_v1_get, which adds rows if fewer
                        ' than seven exist.
                        dgvMusic_details_fill()

                        uOp.Subr = uLocal.Subr

                        uLocal.Action = "Check for existing mp3 meta-data"

                        ' Reports through uOp.Success. A file without an ID3v1 tag still counts as
                        ' success.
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

                    ' A selection that does not yet cover the whole row counts as success with
                    ' nothing done.
                    uOp.Success = True

                End If

                If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then

                    uLocal.Status = "Failed"
                    uLocal.Success = udtBoolean_extended.False_

                Else

                    uLocal.Status = "Completion"

                End If

                Log_write(uLocal, 0, False)

                uOp.Subr = ""

                ' Focus goes back to the naming grid, so the keyboard keeps moving through its
                ' rows.
                dgvMusic_naming.Focus()

            End If

' All exits pass here, including the early ones that skip logging.
Exit_point:

            uOp.Subr = ""

            If .Event_ = uLocal.Subr Then .Event_ = ""

        End With

    End Sub

    ''' <summary>
    ''' Runs after any cell edit and rescans rows 0 to 6, not just the edited cell. For each row, a
    ''' value in column 0 wins. A blank column 0 takes the trimmed column 1 value, copies it into
    ''' column 0 and stores it in gMusic. Rows map to artist, album, year, track number, title,
    ''' comment and genre.
    ''' </summary>
    Private Sub MusicdgvDetails_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvMusic_details.CellEndEdit

        Dim bColumn_1_is_blank As Boolean

        uOp.Subr = "MusicdgvDetails_CellEndEdit"

        ' Tests column 0 of row 0. The flag is reused for each row below.
        bColumn_1_is_blank = dgvMusic_details.Item(0, 0).Value = ""

        With gMusic

            If bColumn_1_is_blank = True Then

                .Track_artist = Trim(dgvMusic_details.Item(1, 0).Value)
                ' Copying the column 1 value into column 0 means a later edit of column 1 no
                ' longer reaches gMusic, because column 0 is no longer blank.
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

            ' Widens each column to at least 200 pixels after the values change. A wider column is
            ' left as it is.
            If dgvMusic_details.Columns(0).Width < 200 Then dgvMusic_details.Columns(0).Width = 200
            If dgvMusic_details.Columns(1).Width < 200 Then dgvMusic_details.Columns(1).Width = 200

        End With

        uOp.Subr = ""

    End Sub

    ''' <summary>
    ''' Moves the album into the title and empties the album. Example: title "Waterloo" and album
    ''' "Gold" give title "Waterloo, Gold". A blank album still appends ", ".
    ''' </summary>
    Private Sub btnMusic_gmusic_clear_album_Click(sender As Object, e As EventArgs) Handles btnMusic_gmusic_clear_album.Click

        Dim uLocal As udtLocals = Nothing

        Stop

        uOp.Event_ = "btnMusic_gmusic_clear_album_Click"

        uLocal.Subr = uOp.Event_

        gMusic.Track_title = gMusic.Track_title & ", " & gMusic.Track_album
        gMusic.Track_album = ""

        ' The grid is refilled from gMusic, so it shows the changed title and album.
        dgvMusic_details_fill()

        ' There is no failure path, so success is set unconditionally and Completion is logged.
        uLocal.Success = udtBoolean_extended.True_

        ' Focus moves to the save button, so the next key press can save the change.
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

    ''' <summary>
    ''' Blanks the artist row of column 1 in the details grid. gMusic is not changed here.
    ''' </summary>
    Private Sub btnMusic_mp3_tag_clear_artist_Click(sender As Object, e As EventArgs) Handles btnMusic_mp3_tag_clear_artist.Click

        Dim uLocal As udtLocals = Nothing

        Stop

        uLocal.Subr = "btnMusic_mp3_tag_clear_artist_Click"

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

    ''' <summary>
    ''' Blanks the album row of column 1 in the details grid. gMusic is left as it was.
    ''' </summary>
    Private Sub btnMusic_mp3_tag_clear_album_Click(sender As Object, e As EventArgs) Handles btnMusic_mp3_tag_clear_album.Click

        Dim uLocal As udtLocals = Nothing

        Stop

        uLocal.Subr = "btnMusic_mp3_tag_clear_album_Click"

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
