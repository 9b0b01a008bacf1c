' Stand-in for two Windows COM libraries that can't be had here:
'  * SHDocVw ("Microsoft Internet Controls", ieframe.dll): InternetExplorer, the scriptable
'    browser, as used by Web_.Instantiate_IE (Web_.vb:116-175) and, late bound, by
'    Web_.Facebook_page_likes_crawler. This browser has no window: it loads the page itself and
'    offers its elements by tag name, as the page's mshtml document (namespace mshtml here).
'  * Shell32 ("Microsoft Shell Controls And Automation"): Shell, Folder and FolderItem, as used by
'    frmMain.Determine_file_properties_get_extended_properties (frmMain.12.vb:17-74). The details
'    come from the file system.

Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Global.SHDocVw

    ''' <summary>
    ''' A browser without a window. Navigate loads the page (http, https, ftp or file) and waits
    ''' for it, so Busy is False again when it returns; Document is then the loaded page. A page
    ''' that can't be loaded at all gives an error page, as Internet Explorer shows one. The window
    ''' settings (AddressBar, StatusBar, MenuBar, ToolBar, Visible) are kept but show nothing.
    ''' </summary>
    Public Class InternetExplorer

        ''' <summary>
        ''' How long Navigate waits for a page.
        ''' </summary>
        Private Const Timeout_ms As Integer = 30000

        Public Property AddressBar As Boolean = True
        Public Property StatusBar As Boolean = True
        Public Property MenuBar As Boolean = True
        Public Property ToolBar As Integer = 1
        Public Property Visible As Boolean

        ''' <summary>
        ''' True while Navigate is loading a page.
        ''' </summary>
        Public ReadOnly Property Busy As Boolean

        ''' <summary>
        ''' The page last loaded (an mshtml.HTMLDocument), or Nothing before the first Navigate.
        ''' </summary>
        Public ReadOnly Property Document As Object

        ''' <summary>
        ''' Loads URL. An address without a scheme ("www.…") is taken as http, as the browser does.
        ''' </summary>
        Public Sub Navigate(URL As String)
            If URL Is Nothing Then Throw New ArgumentNullException(NameOf(URL))
            _Busy = True
            Try
                Dim tHtml As String
                Try
                    tHtml = Load(Address_of(URL))
                Catch tEx As Exception When TypeOf tEx Is WebException OrElse TypeOf tEx Is IOException OrElse
                                             TypeOf tEx Is UriFormatException OrElse TypeOf tEx Is NotSupportedException OrElse
                                             TypeOf tEx Is UnauthorizedAccessException
                    tHtml = "<html><head><title>This page can't be displayed</title></head><body>" &
                            "<h1>This page can't be displayed</h1><p>" & WebUtility.HtmlEncode(URL) & "</p><p>" &
                            WebUtility.HtmlEncode(tEx.Message) & "</p></body></html>"
                End Try
                _Document = New mshtml.HTMLDocument(tHtml)
            Finally
                _Busy = False
            End Try
        End Sub

        ''' <summary>
        ''' Closes the browser: the page is dropped.
        ''' </summary>
        Public Sub Quit()
            _Document = Nothing
        End Sub

        Private Shared Function Address_of(tUrl As String) As Uri
            Dim tAddress As Uri = Nothing
            If Uri.TryCreate(tUrl, UriKind.Absolute, tAddress) Then Return tAddress
            Return New Uri("http://" & tUrl.Trim())
        End Function

        ''' <summary>
        ''' The page at tAddress; for an HTTP error (404 and the like) the page the server sent
        ''' with it.
        ''' </summary>
        Private Shared Function Load(tAddress As Uri) As String
            Dim tRequest As WebRequest = WebRequest.Create(tAddress)
            tRequest.Timeout = Timeout_ms
            Dim tResponse As WebResponse
            Try
                tResponse = tRequest.GetResponse()
            Catch tEx As WebException When tEx.Response IsNot Nothing
                tResponse = tEx.Response
            End Try
            Using tResponse
                Dim tEncoding As Encoding = Encoding.UTF8
                Dim tHttp As HttpWebResponse = TryCast(tResponse, HttpWebResponse)
                If tHttp IsNot Nothing AndAlso Not String.IsNullOrEmpty(tHttp.CharacterSet) Then
                    Try
                        tEncoding = Encoding.GetEncoding(tHttp.CharacterSet)
                    Catch tEx As ArgumentException
                        ' An unknown character set: keep UTF-8.
                    End Try
                End If
                Using tReader As New StreamReader(tResponse.GetResponseStream(), tEncoding)
                    Return tReader.ReadToEnd()
                End Using
            End Using
        End Function

    End Class

End Namespace

Namespace Global.mshtml

    ''' <summary>
    ''' A loaded page: ReadyState, and All, every element in document order.
    ''' </summary>
    Public Class HTMLDocument

        Friend Sub New(tHtml As String)
            All = New HTMLElementCollection(HTMLElement.Parse(tHtml))
        End Sub

        ''' <summary>
        ''' "complete": Navigate returns only when the page has loaded.
        ''' </summary>
        Public ReadOnly Property ReadyState As String
            Get
                Return "complete"
            End Get
        End Property

        Public ReadOnly Property All As HTMLElementCollection

    End Class

    ''' <summary>
    ''' A list of elements, as document.all is.
    ''' </summary>
    Public Class HTMLElementCollection
        Implements IEnumerable(Of HTMLElement)

        Private ReadOnly mItems As List(Of HTMLElement)

        Friend Sub New(tItems As List(Of HTMLElement))
            mItems = tItems
        End Sub

        ''' <summary>
        ''' The elements with that tag name (any case), in document order.
        ''' </summary>
        Public Function Tags(tagName As String) As HTMLElementCollection
            Return New HTMLElementCollection(mItems.FindAll(Function(e) String.Equals(e.TagName, tagName, StringComparison.OrdinalIgnoreCase)))
        End Function

        Public Function GetEnumerator() As IEnumerator(Of HTMLElement) Implements IEnumerable(Of HTMLElement).GetEnumerator
            Return mItems.GetEnumerator()
        End Function

        Private Function GetEnumerator_untyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' One element of the page and the text it shows.
    ''' </summary>
    Public Class HTMLElement

        ' Elements that never have content or an end tag.
        Private Shared ReadOnly Void_tags As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "area", "base", "br", "col", "embed", "hr", "img", "input", "link", "meta", "param", "source", "track", "wbr"}
        ' Elements whose start tag ends an open element of the same kind (<li>a<li>b).
        Private Shared ReadOnly Self_closing_siblings As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "li", "p", "option", "tr", "td", "th", "dt", "dd"}
        ' Comments, script and style bodies, and tags.
        Private Shared ReadOnly Markup As New Regex(
            "<!--.*?-->|<(script|style)\b[^>]*>.*?</\1\s*>|<(/?)([a-zA-Z][a-zA-Z0-9]*)\b[^>]*>",
            RegexOptions.Singleline Or RegexOptions.IgnoreCase)

        Private ReadOnly mHtml As String
        Private ReadOnly mStart As Integer
        Private mEnd As Integer

        Private Sub New(tTag As String, tHtml As String, tStart As Integer)
            TagName = tTag.ToUpperInvariant()
            mHtml = tHtml
            mStart = tStart
            mEnd = tStart
        End Sub

        ''' <summary>
        ''' The tag name in capitals, as the browser gives it.
        ''' </summary>
        Friend ReadOnly Property TagName As String

        ''' <summary>
        ''' The element's text without markup, entities decoded and white space collapsed.
        ''' </summary>
        Public ReadOnly Property InnerText As String
            Get
                Dim tInner As String = mHtml.Substring(mStart, mEnd - mStart)
                tInner = Markup.Replace(tInner, Function(m) If(m.Value.StartsWith("<!--") OrElse m.Groups(1).Success, "", " "))
                tInner = WebUtility.HtmlDecode(tInner)
                Return Regex.Replace(tInner, "\s+", " ").Trim()
            End Get
        End Property

        ''' <summary>
        ''' Every element of tHtml in document order. An element ends at its end tag, at the end of
        ''' an enclosing element, or for li, p, td and the like at the next start tag of its kind.
        ''' </summary>
        Friend Shared Function Parse(tHtml As String) As List(Of HTMLElement)
            Dim tAll As New List(Of HTMLElement)
            Dim tOpen As New List(Of HTMLElement)

            For Each tMatch As Match In Markup.Matches(tHtml)
                If Not tMatch.Groups(3).Success Then
                    ' A comment, or a script or style: an element with no text.
                    If tMatch.Groups(1).Success Then
                        tAll.Add(New HTMLElement(tMatch.Groups(1).Value, tHtml, tMatch.Index))
                    End If
                    Continue For
                End If

                Dim tName As String = tMatch.Groups(3).Value
                If tMatch.Groups(2).Value = "/" Then
                    Dim tAt As Integer = tOpen.FindLastIndex(Function(e) String.Equals(e.TagName, tName, StringComparison.OrdinalIgnoreCase))
                    If tAt >= 0 Then Close_from(tOpen, tAt, tMatch.Index)
                Else
                    If Self_closing_siblings.Contains(tName) Then
                        Dim tAt As Integer = tOpen.FindLastIndex(Function(e) String.Equals(e.TagName, tName, StringComparison.OrdinalIgnoreCase))
                        If tAt >= 0 Then Close_from(tOpen, tAt, tMatch.Index)
                    End If
                    Dim tElement As New HTMLElement(tName, tHtml, tMatch.Index + tMatch.Length)
                    tAll.Add(tElement)
                    If Not Void_tags.Contains(tName) AndAlso Not tMatch.Value.EndsWith("/>") Then tOpen.Add(tElement)
                End If
            Next

            Close_from(tOpen, 0, tHtml.Length)
            Return tAll
        End Function

        ' Ends the open elements from index tFrom on at position tAt.
        Private Shared Sub Close_from(tOpen As List(Of HTMLElement), tFrom As Integer, tAt As Integer)
            For i As Integer = tFrom To tOpen.Count - 1
                tOpen(i).mEnd = tAt
            Next
            tOpen.RemoveRange(tFrom, tOpen.Count - tFrom)
        End Sub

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
