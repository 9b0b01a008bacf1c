Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The Music renamer tab. Its folder is gMusic.Path_start, "\Users\pat_q\OneDrive\New stuff
''' and to do's", which is Music_folder here; each test makes its own uniquely named MP3 files there
''' and removes them, and what it saved, at the end.
''' </summary>
Public Class MusicTests
    Private Const Music_folder As String = "/Users/pat_q/OneDrive/New stuff and to do's"

    ' The tab lists the MP3 files, a sub-folder's too, with their suggested names; a row
    ' shows its parsed name beside the file's tag; the clear buttons, Swap and Google it.
    <Fact>
    Public Sub Music_tab_lists_shows_swaps_and_googles()
        Dim u = Unique()
        Try
            Mp3_make(u & "a - first song (first album).mp3", "Old one", "Old artist", "Old album")
            Mp3_make(u & "b - second song.mp3", "Old two", "Old artist", "")
            Mp3_make(u & "sub/" & u & "c - third song.mp3", "Old three", "Old artist", "")
            Using machine As New Machine()
                Dim program = Music_tab(machine)
                Dim v = StrConv(u, VbStrConv.ProperCase)
                Assert.Equal({u & "a - first song (first album).mp3 | " & v & "a, First Song (First Album)",
                              u & "b - second song.mp3 | " & v & "b, Second Song",
                              u & "sub\" & u & "c - third song.mp3 | " & v & "c, Third Song"}, Rows(program, u))

                ' View > Refresh, right after the tab was chosen, lists the files
                ' again with the files added meanwhile, and ends at "ready". Words that hold a
                ' spelling rule's letters, as "empty", "palace" and "size" do, are kept whole.
                Mp3_make(u & "d - fourth song.mp3", "", "", "")
                Mp3_make(u & "e - empty palace size.mp3", "", "", "")
                program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.RefreshToolStripMenuItem.PerformClick())
                Assert.Equal({u & "a - first song (first album).mp3 | " & v & "a, First Song (First Album)",
                              u & "b - second song.mp3 | " & v & "b, Second Song",
                              u & "d - fourth song.mp3 | " & v & "d, Fourth Song",
                              u & "e - empty palace size.mp3 | " & v & "e, Empty Palace Size",
                              u & "sub\" & u & "c - third song.mp3 | " & v & "c, Third Song"}, Rows(program, u))
                Assert.Equal("Template: ready.", CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.ToolStripStatusLabel1.Text)))

                Select_row(program, u & "sub\")
                Assert.Equal({v & "c | Old artist", " | ", " | 1999", " | ", "Third Song | Old three", " | ", " | Pop"}, Details(program))
                Click(program, "btnMusic_swap")
                Assert.Contains(u & "sub\" & u & "c - third song.mp3 | Third Song, " & v & "c", Rows(program, u))
                Assert.Equal({"Third Song | Old artist", " | ", " | 1999", " | ", v & "c | Old three", " | ", " | Pop"}, Details(program))

                Select_row(program, u & "a - ")
                Assert.Equal({v & "a | Old artist", "First Album | Old album", " | 1999", " | ", "First Song | Old one", " | ", " | Pop"}, Details(program))

                Click(program, "btnMusic_mp3_tag_clear_artist")
                Click(program, "btnMusic_gmusic_clear_album")
                Assert.Equal({v & "a | ", " | Old album", " | 1999", " | ", "First Song, First Album | Old one", " | ", " | Pop"}, Details(program))

                Click(program, "btnMusic_Google_it")
                Dim log = Path.Combine(machine.Profile, "browser.log")
                For i = 1 To 50
                    If File.Exists(log) Then Exit For
                    Threading.Thread.Sleep(100)
                Next
                Assert.Equal("www.google.co.nz/search?q=" & u & "a+-+first+song+(first+album)", File.ReadAllText(log).Trim())
            End Using
        Finally
            Clean(u)
        End Try
    End Sub

    ' Save One asks for the name, writes the tag, moves the file (here from a sub-folder)
    ' to Music\<Artist>\<Album>\<new name>.mp3 and removes its row. Its buttons work on a
    ' return visit to the tab, and a "The ..." artist's proposal is saved as it stands.
    <Fact>
    Public Sub Save_one_moves_the_file_under_artist_and_album_with_its_new_tag()
        Dim u = Unique()
        Try
            Mp3_make(u & "sub/" & u & "c - third song (the album).mp3", "Old three", "Old artist", "")
            Mp3_make(u & "sub/the " & u & "k - lola ceo (lola versus powerman).mp3", "Lola", "The " & u & "k", "Lola Versus Powerman")
            Using machine As New Machine()
                Dim program = Music_tab(machine)
                Dim v = StrConv(u, VbStrConv.ProperCase)
                program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedTab = Global.Template.My.MyProject.Forms.frmMain.tabHome)
                program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedTab = Global.Template.My.MyProject.Forms.frmMain.tabMusic)
                Assert.True(CBool(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.btnMusic_save_one.Enabled)))
                Select_row(program, u & "sub\" & u)
                Assert.Equal(v & "c, (The Album) Third Song", Save_one(program, Nothing))

                Dim saved = Path.Combine(Music_folder, "Music", v & "c", "The Album", v & "c, (The Album) Third Song.mp3")
                Assert.True(File.Exists(saved), String.Join(vbLf, Directory.GetFiles(Music_folder, "*", SearchOption.AllDirectories)))
                Assert.False(File.Exists(Path.Combine(Music_folder, u & "sub", u & "c - third song (the album).mp3")))
                Dim tag = File.ReadAllBytes(saved).Skip(1000).ToArray()
                Assert.Equal("TAG" & Field("Third Song") & Field(v & "c") & Field("The Album"), Text.Encoding.ASCII.GetString(tag, 0, 93))
                Assert.Equal(1128, File.ReadAllBytes(saved).Length)

                Select_row(program, u & "sub\the ")
                Assert.Equal(v & "k, The, (Lola Versus Powerman) Lola Ceo", Save_one(program, Nothing))
                saved = Path.Combine(Music_folder, "Music", v & "k, The", "Lola Versus Powerman", v & "k, The, (Lola Versus Powerman) Lola Ceo.mp3")
                tag = File.ReadAllBytes(saved).Skip(1000).ToArray()
                Assert.Equal("TAG" & Field("Lola Ceo") & Field(v & "k, The"), Text.Encoding.ASCII.GetString(tag, 0, 63))
                Assert.Empty(Rows(program, u))
            End Using
        Finally
            Clean(u)
        End Try
    End Sub

    ' The rules under Save One: Cancel saves nothing; a name whose file is already there is not
    ' overwritten (the user is told, and the original stays); a title too long for ID3v1 is written
    ' as an ID3v2 tag, and the file is still moved.
    <Fact>
    Public Sub Save_one_cancelled_or_onto_an_existing_name_keeps_the_original_and_a_long_title_gets_ID3v2()
        Dim u = Unique()
        Try
            Mp3_make(u & "a - first song.mp3", "", "", "")
            Mp3_make(u & "b - first song.mp3", "", "", "")
            Using machine As New Machine()
                Dim program = Music_tab(machine)
                Dim v = StrConv(u, VbStrConv.ProperCase)
                Dim first = Path.Combine(Music_folder, u & "a - first song.mp3")

                Select_row(program, u & "a - ")
                Assert.Equal(v & "a, First Song", Save_one(program, Nothing, okay:=False))
                Assert.True(File.Exists(first))
                Assert.Equal(2, Rows(program, u).Length)

                Save_one(program, v & "x, First Song")
                Select_row(program, u & "b - ")
                Save_one(program, v & "x, First Song")
                Assert.Contains("A file with this name already exists.", CStr(program.Eval(Function() uDialogue.Prompt)))
                Click(program, "btnDialogue_okay_button")
                Assert.True(File.Exists(Path.Combine(Music_folder, u & "b - first song.mp3")))
                Assert.Single(Rows(program, u))

                Dim title = "A Title Far Too Long For An Id3v1 Tag"
                Save_one(program, v & "y, " & title)
                Dim saved = File.ReadAllBytes(Path.Combine(Music_folder, "Music", v & "y", v & "y, " & title & ".mp3"))
                Assert.Equal("ID3", Text.Encoding.ASCII.GetString(saved, 0, 3))
                Assert.Contains("TIT2", Text.Encoding.ASCII.GetString(saved, 0, 100))
                Assert.Contains(title, Text.Encoding.ASCII.GetString(saved))
                Assert.Empty(Rows(program, u))
            End Using
        Finally
            Clean(u)
        End Try
    End Sub

    ' A new name is read as it stands: a bracket left open after a comma or a hyphen, an artist
    ' whose name ends the title, and " - " typed in place of the comma.
    <Fact>
    Public Sub Open_bracket_artist_in_the_title_and_a_typed_dash_are_read_as_they_stand()
        Dim u = Unique()
        Try
            Mp3_make(u & "a - song (live.mp3", "", "", "")
            Mp3_make(u & "b-song (live.mp3", "", "", "")
            Mp3_make(u & "c - killer " & u & "c.mp3", "", "", "")
            Using machine As New Machine()
                Dim program = Music_tab(machine)
                Dim v = StrConv(u, VbStrConv.ProperCase)
                Select_row(program, u & "a - ")
                Assert.Equal({v & "a | ", " | ", " | 1999", " | ", "Song (Live | ", " | ", " | Pop"}, Details(program))
                Select_row(program, u & "b-")
                Assert.Equal({v & "b | ", " | ", " | 1999", " | ", "Song (Live | ", " | ", " | Pop"}, Details(program))
                Select_row(program, u & "c - ")
                Assert.Equal({v & "c | ", " | ", " | 1999", " | ", "Killer " & v & "c | ", " | ", " | Pop"}, Details(program))
                Save_one(program, v & "d - Third Song")
                Assert.True(File.Exists(Path.Combine(Music_folder, "Music", v & "d", v & "d, Third Song.mp3")), String.Join(vbLf, Directory.GetFiles(Path.Combine(Music_folder, "Music"), "*", SearchOption.AllDirectories)))
            End Using
        Finally
            Clean(u)
        End Try
    End Sub

    ' ---- What the tests share ----

    Private Shared Function Unique() As String
        Return "zq" & Guid.NewGuid().ToString("N").Substring(0, 6)
    End Function

    ''' <summary>An MP3 file of 1000 audio bytes and an ID3v1 tag (year 1999, genre Pop).</summary>
    Private Shared Sub Mp3_make(name As String, title As String, artist As String, album As String)
        Dim full = Path.Combine(Music_folder, name)
        Directory.CreateDirectory(Path.GetDirectoryName(full))
        Dim tag = Text.Encoding.ASCII.GetBytes("TAG" & Field(title) & Field(artist) & Field(album) & "1999" & New String(ChrW(0), 30) & ChrW(13))
        File.WriteAllBytes(full, New Byte(999) {}.Concat(tag).ToArray())
    End Sub

    ''' <summary>A 30-byte ID3v1 text field.</summary>
    Private Shared Function Field(text As String) As String
        Return text.PadRight(30, ChrW(0))
    End Function

    ''' <summary>Removes the test's files and folders, in the music folder and under its Music.</summary>
    Private Shared Sub Clean(u As String)
        For Each root In {Music_folder, Path.Combine(Music_folder, "Music")}
            If Not Directory.Exists(root) Then Continue For
            For Each f In Directory.GetFiles(root, u & "*") : File.Delete(f) : Next
            For Each d In Directory.GetDirectories(root, StrConv(u, VbStrConv.ProperCase) & "*").Concat(Directory.GetDirectories(root, u & "*"))
                Directory.Delete(d, True)
            Next
        Next
    End Sub

    ''' <summary>A new user's start, then a click on the Music tab.</summary>
    Private Shared Function Music_tab(machine As Machine) As Driver
        Dim program = Start_new_user(machine)
        program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.tabControl_main.SelectedTab = Global.Template.My.MyProject.Forms.frmMain.tabMusic)
        Return program
    End Function

    ''' <summary>The rows "original name | new name" of the test's own files, in name order.</summary>
    Private Shared Function Rows(program As Driver, u As String) As String()
        Return CType(program.Eval(Function(p) Global.Template.My.MyProject.Forms.frmMain.dgvMusic_naming.Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) CStr(r.Cells(0).Value) & " | " & CStr(r.Cells(1).Value)).Where(Function(r) r.StartsWith(CStr(p))).OrderBy(Function(r) r).ToArray(), u), String())
    End Function

    ''' <summary>The details grid: "gMusic | Mp3 tag" for artist, album, year, track, title, comment, genre.</summary>
    Private Shared Function Details(program As Driver) As String()
        Return CType(program.Eval(Function() Global.Template.My.MyProject.Forms.frmMain.dgvMusic_details.Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) CStr(r.Cells(0).Value) & " | " & CStr(r.Cells(1).Value)).ToArray()), String())
    End Function

    ''' <summary>Clicks the row whose original name starts with the text (the grid's own mouse handling).</summary>
    Private Shared Sub Select_row(program As Driver, start As String)
        program.Eval(Function(s)
                         Dim grid = Global.Template.My.MyProject.Forms.frmMain.dgvMusic_naming
                         Dim cell = grid.GetCellDisplayRectangle(0, grid.Rows.Cast(Of DataGridViewRow)().First(Function(r) CStr(r.Cells(0).Value).StartsWith(CStr(s))).Index, False)
                         Dim click As New MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + 5, 0)
                         For Each handler In {"OnMouseDown", "OnMouseUp", "OnMouseClick"}
                             GetType(DataGridView).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {click})
                         Next
                         Return Nothing
                     End Function, start)
    End Sub

    ''' <summary>Clicks a button of the main form, or of the dialogue (btnDialogue_*).</summary>
    Private Shared Sub Click(program As Driver, name As String)
        program.Eval(Function(n)
                         Dim form As Form = If(CStr(n).StartsWith("btnDialogue"), CType(Global.Template.My.MyProject.Forms.frmDialogue, Form), Global.Template.My.MyProject.Forms.frmMain)
                         CType(form.Controls.Find(CStr(n), True)(0), Button).PerformClick()
                         Return Nothing
                     End Function, name)
    End Sub

    ''' <summary>Clicks Save One; when the dialogue asks for the name, types the answer (Nothing
    ''' keeps the suggestion) and clicks Okay, or Cancel. Returns the suggestion.</summary>
    Private Shared Function Save_one(program As Driver, answer As String, Optional okay As Boolean = True) As String
        program.Run(Sub() Global.Template.My.MyProject.Forms.frmMain.BeginInvoke(New MethodInvoker(AddressOf Global.Template.My.MyProject.Forms.frmMain.btnMusic_save_one.PerformClick)))
        Dim until = Now.AddSeconds(20)
        While Not CBool(program.Eval(Function() Global.Template.My.MyProject.Forms.frmDialogue.Visible))
            If Now > until Then Throw New TimeoutException("No dialogue. " & program.Report())
            Threading.Thread.Sleep(50)
        End While
        Dim suggestion = CStr(program.Eval(Function() Global.Template.My.MyProject.Forms.frmDialogue.txtDialogue_response.Text))
        If answer IsNot Nothing Then
            program.Eval(Function(a)
                             Global.Template.My.MyProject.Forms.frmDialogue.txtDialogue_response.Text = CStr(a)
                             Return Nothing
                         End Function, answer)
        End If
        Click(program, If(okay, "btnDialogue_okay_button", "btnDialogue_cancel_button"))
        ' The save goes on after the dialogue closes, in the click that opened it: once the dialogue
        ' is hidden, the next call waits for that click to end.
        Dim closing = Now.AddSeconds(5)
        While CBool(program.Eval(Function() Global.Template.My.MyProject.Forms.frmDialogue.Visible)) AndAlso Now < closing
            Threading.Thread.Sleep(50)
        End While
        program.Eval(Function() Nothing)
        Return suggestion
    End Function
End Class
