' Stand-in for two Windows COM libraries that can't be had here:
'  * SHDocVw ("Microsoft Internet Controls", ieframe.dll): InternetExplorer, the scriptable
'    browser, as used by Web_.Instantiate_IE (Web_.vb:116-175) and, late bound, by
'    Web_.Facebook_page_likes_crawler. A browser is not rebuilt here: this plain stand-in keeps the
'    address it was sent to and offers an empty page that has finished loading.
'  * Shell32 ("Microsoft Shell Controls And Automation"): Shell, Folder and FolderItem, as used by
'    frmMain.Determine_file_properties_get_extended_properties (frmMain.Music_tags.vb:17-74). The details
'    come from the file system.

Imports System.Globalization
Imports System.IO

Namespace Global.SHDocVw

    ''' <summary>
    ''' A browser without a window or a network: after Navigate, Document is an empty page. The
    ''' window settings are kept but show nothing.
    ''' </summary>
    Public Class InternetExplorer
        Public Property AddressBar As Boolean = True
        Public Property StatusBar As Boolean = True
        Public Property MenuBar As Boolean = True
        Public Property ToolBar As Integer = 1
        Public Property Visible As Boolean
        Public ReadOnly Property Busy As Boolean
        Public ReadOnly Property Document As Object

        Public Sub Navigate(URL As String)
            _Document = New mshtml.HTMLDocument()
        End Sub

        Public Sub Quit()
            _Document = Nothing
        End Sub
    End Class

End Namespace

Namespace Global.mshtml

    ''' <summary>
    ''' An empty page: ReadyState "complete", and All, which holds no elements.
    ''' </summary>
    Public Class HTMLDocument
        Public ReadOnly Property ReadyState As String = "complete"
        Public ReadOnly Property All As New HTMLElementCollection()
    End Class

    ''' <summary>
    ''' The elements of a page, as document.all and its tags(name) give them.
    ''' </summary>
    Public Class HTMLElementCollection
        Inherits List(Of Object)

        Public Function Tags(tagName As String) As HTMLElementCollection
            Return New HTMLElementCollection()
        End Function
    End Class

End Namespace

Namespace Global.Shell32

    ''' <summary>
    ''' The shell: opens folders of the file system.
    ''' </summary>
    Public Class Shell

        ''' <summary>
        ''' The folder at that path, or Nothing when there is no such folder.
        ''' </summary>
        Public Function [NameSpace](vDir As String) As Folder
            If String.IsNullOrEmpty(vDir) OrElse Not Directory.Exists(vDir) Then Return Nothing
            Return New Folder(Path.GetFullPath(vDir))
        End Function

    End Class

    ''' <summary>
    ''' A folder of the file system and the details of its items.
    ''' </summary>
    Public Class Folder

        Private ReadOnly mPath As String

        Friend Sub New(tPath As String)
            mPath = tPath
        End Sub

        ''' <summary>
        ''' The file or folder of that name in this folder, or Nothing when there is none.
        ''' </summary>
        Public Function ParseName(bName As String) As FolderItem
            If String.IsNullOrEmpty(bName) Then Return Nothing
            Dim tPath As String = Path.Combine(mPath, bName)
            If File.Exists(tPath) OrElse Directory.Exists(tPath) Then Return New FolderItem(tPath)
            Return Nothing
        End Function

        ''' <summary>
        ''' One detail of the item, in the shell's column order: 0 name, 1 size, 2 item type,
        ''' 3 date modified, 4 date created, 5 date accessed, read from the file system now. The
        ''' other columns (attributes, media tags, and so on) come from Windows' property
        ''' handlers, which this machine has not: "".
        ''' </summary>
        Public Function GetDetailsOf(vItem As FolderItem, iColumn As Integer) As String
            If vItem Is Nothing Then Throw New ArgumentNullException(NameOf(vItem))
            Dim tInfo As FileSystemInfo
            If Directory.Exists(vItem.Path) Then
                tInfo = New DirectoryInfo(vItem.Path)
            Else
                tInfo = New FileInfo(vItem.Path)
            End If
            If Not tInfo.Exists Then Return ""

            Dim tFile As FileInfo = TryCast(tInfo, FileInfo)
            Select Case iColumn
                Case 0
                    Return tInfo.Name
                Case 1
                    If tFile Is Nothing Then Return ""
                    Return Byte_size(tFile.Length)
                Case 2
                    If tFile Is Nothing Then Return "File folder"
                    If tFile.Extension.Length <= 1 Then Return "File"
                    Return tFile.Extension.Substring(1).ToUpperInvariant() & " File"
                Case 3
                    Return Date_time(tInfo.LastWriteTime)
                Case 4
                    Return Date_time(tInfo.CreationTime)
                Case 5
                    Return Date_time(tInfo.LastAccessTime)
                Case Else
                    Return ""
            End Select
        End Function

        ' The short date and short time of the user's culture, as the shell shows them.
        Private Shared Function Date_time(tWhen As Date) As String
            Return tWhen.ToString("g", CultureInfo.CurrentCulture)
        End Function

        ' A size as the shell writes it: bytes below 1 KB, else three significant figures, cut
        ' (not rounded), in KB, MB, GB or TB: "532 bytes", "1.50 KB", "15.2 MB", "152 GB".
        Private Shared Function Byte_size(tBytes As Long) As String
            If tBytes < 1024 Then Return tBytes.ToString("N0", CultureInfo.CurrentCulture) & " bytes"
            Dim tUnits As String() = {"KB", "MB", "GB", "TB", "PB", "EB"}
            Dim tValue As Double = tBytes / 1024.0
            Dim tUnit As Integer = 0
            While tValue >= 1000 AndAlso tUnit < tUnits.Length - 1
                tValue /= 1024.0
                tUnit += 1
            End While
            Dim tText As String
            If tValue < 10 Then
                tText = (Math.Floor(tValue * 100) / 100).ToString("0.00", CultureInfo.CurrentCulture)
            ElseIf tValue < 100 Then
                tText = (Math.Floor(tValue * 10) / 10).ToString("0.0", CultureInfo.CurrentCulture)
            Else
                tText = Math.Floor(tValue).ToString("0", CultureInfo.CurrentCulture)
            End If
            Return tText & " " & tUnits(tUnit)
        End Function

    End Class

    ''' <summary>
    ''' A file or folder inside a Folder.
    ''' </summary>
    Public Class FolderItem

        Friend Sub New(tPath As String)
            Path = tPath
        End Sub

        Friend ReadOnly Property Path As String

    End Class

End Namespace
