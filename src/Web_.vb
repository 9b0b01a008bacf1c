' Gathers the program's web helpers. A TCP reader class streams incoming bytes to a
' caller-supplied text callback. Other routines fetch pages through an InternetExplorer instance,
' HttpWebRequest or WebClient, regex scanners pull link and image addresses out of HTML, and a
' routine strips tags from a local file. Most routines put their name in the shared uOp.Subr on
' entry and clear it on exit, and the longer ones log start and end through Log_write with a
' udtLocals record. Their error paths count errors both locally and in uError, call Infinite_loop
' once either count reaches udtError.Infinite_loop_limit, and report through Error_display.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports SHDocVw
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Media


Friend Module Web_

	Private _Connection_client As Connection_info
	Private _Server_address As IPAddress

	Public Const cWeb_version As Date = #5/2/2021#


	''' <summary>
	''' Wraps one connected TcpClient; after the constructor connects, one call to Await_data starts
	''' a self-renewing chain of asynchronous reads, and each chunk is decoded as ASCII and handed
	''' to the append callback.
	''' </summary>
	Public Class Connection_info
		Private _Append_method As Action(Of String)
		Private _Client As TcpClient
		Private _Stream As NetworkStream
		Private _Last_read_length As Integer

		''' <summary>
		''' A 64-byte receive buffer (indices 0 to 63), so a longer message reaches the callback in
		''' several pieces, one per completed read.
		''' </summary>
		Private _Buffer(63) As Byte

		Public ReadOnly Property AppendMethod() As Action(Of String)
			Get
				Return _Append_method
			End Get
		End Property

		Public ReadOnly Property Client() As TcpClient
			Get
				Return _Client
			End Get
		End Property

		Public ReadOnly Property Stream() As NetworkStream
			Get
				Return _Stream
			End Get
		End Property

		''' <summary>
		''' Byte count of the most recent read: 0 when the peer has closed, -1 after an exception in
		''' the read callback.
		''' </summary>
		Public ReadOnly Property LastReadLength() As Integer
			Get
				Return _Last_read_length
			End Get
		End Property

		''' <summary>
		''' Connect is synchronous, so the constructor blocks until connected and throws if the
		''' connection fails; the stream is taken only after a successful connect.
		''' </summary>
		Public Sub New(ByVal tAddress As IPAddress, ByVal tPort As Integer, ByVal tAppend As Action(Of String))
			_Append_method = tAppend
			_Client = New TcpClient()
			_Client.Connect(tAddress, tPort)
			_Stream = _Client.GetStream()
		End Sub

		''' <summary>
		''' Do_read_data calls this again after each read, so callers start the chain once; a second
		''' call would put two reads on the same buffer.
		''' </summary>
		Public Sub Await_data()
			_Stream.BeginRead(_Buffer, 0, _Buffer.Length, AddressOf Do_read_data, Me)
		End Sub

		''' <summary>
		''' Clearing _Stream makes a later read callback skip EndRead and stop re-arming, because
		''' Do_read_data checks the stream first.
		''' </summary>
		Public Sub Close()
			If _Client IsNot Nothing Then
				_Client.Close()
			End If
			_Client = Nothing
			_Stream = Nothing
		End Sub

		''' <summary>
		''' Runs on a thread-pool thread, so the append callback is not on the UI thread and must
		''' marshal any control updates itself.
		''' </summary>
		Private Sub Do_read_data(ByVal tResult As IAsyncResult)
			Dim tConnection As Connection_info = DirectCast(tResult.AsyncState, Connection_info)
			Dim tString As String

			Try
				If tConnection._Stream IsNot Nothing AndAlso _
				  tConnection._Stream.CanRead Then

					' EndRead returns 0 when the remote side closes the connection; the chain
					' still re-arms in that case.
					tConnection._Last_read_length = tConnection._Stream.EndRead(tResult)

					If tConnection._Last_read_length > 0 Then
						tString = System.Text.Encoding.ASCII.GetString(tConnection._Buffer, 0, tConnection._Last_read_length)
						tConnection._Append_method.Invoke(tString)
					End If

					'Await new data
					tConnection.Await_data()
				End If

			Catch Ex As Exception
				' Exception text goes through the same callback as received data, so only
				' LastReadLength = -1 tells the two apart.
				tConnection._Last_read_length = -1
				tConnection._Append_method.Invoke(Ex.Message)
			End Try
		End Sub

	End Class


	Public Sub Instantiate_IE(ByVal tUrl As String, ByRef tIE As InternetExplorer)
		'*********************************************************************************************
		'* Procedure:	Instantiate_IE				Date: 2/12/2005
		'* Inputs:
		'*	Variable	Type	Description
		'*	tUrl		String	Url to navigate to.
		'* Outputs:
		'*	Variable	Type				Description
		'*	tIE			InternetExplorer	Returns IE instance.
		'* Comments:	Starts a new instance of Internet Explorer, then applies startup settings.
		'*********************************************************************************************
		Const cSubr As String = "Instantiate Internet Explorer"
		Dim uLocal As New udtLocals


		Stop
		uOp.Subr = cSubr
		uLocal.Action = "Main start"

		frmMain.Cursor = Cursors.WaitCursor

		' On an invalid address the error is shown and the routine exits without assigning tIE, so
		' the caller's variable keeps whatever it held.
		If Url_validate_fn(tUrl, False) = False Then
			uError.Message = "This web page address (u.r.l.) is invalid."
			Stop
			Stop
			Msgbox_LIS_top(uError.Message, udtAlert_types.Critical, udtDialogue_types.Okay_only, uOp.Subr)
			uOp.Subr = ""
			Exit Sub
		End If


		uOp.Subr = cSubr
		tIE = New InternetExplorer
		With tIE
			.AddressBar = False
			.StatusBar = False
			.MenuBar = False
			.ToolBar = 0
			' The window is shown only when uLIS.Dev is set; otherwise the page loads off-screen.
			.Visible = uLIS.Dev
			.Navigate(tUrl)
		End With

		' Spins on Busy and then on the document's ReadyState, holding the calling thread until
		' the page reports "complete".
		Do While tIE.Busy
		Loop

		uLocal.Msg = tIE.Document.ReadyState.ToString
		Do Until tIE.Document.ReadyState = "complete"
			uLocal.Msg = CStr(tIE.Document.ReadyState)
		Loop

		frmMain.Cursor = Cursors.Default

		uOp.Result = Nothing
		uOp.Subr = ""
	End Sub

	Public Sub Invoke_append_output(ByVal tMessage As String)
		Dim tInvoker As New Action(Of String)(AddressOf Append_output)

	End Sub

	Private Sub Append_output(ByVal tMessage As String)
	End Sub


	Public Sub Facebook_page_likes_crawler()
		'**********************************************************************
		'* Procedure:	Facebook_page_likes_crawler		Date: 11/08/2010
		'**********************************************************************
		Const cSubr As String = "Facebook page likes crawler"
		Dim tObject As Object
		' FreeFile picks an unused file number, which is kept for FileClose on both the success
		' and the error path.
		Dim FileNumber As Short = CShort(FreeFile())
		Dim tURL As String = "http://www.facebook.com/JallaLor/likes"
		Dim tHTML As String
		Dim tFileName As String
		Dim uFileIO As New udtFile
		Dim uDatabase_oledb As New udtDatabase_oledb
		Dim X As Object
		Dim tAnchor As Object
		Dim tListItem As Object
		Dim uLocal As New udtLocals
		Dim tH3Collection, tLiCollection As Object


		Stop
		uLocal.Subr = cSubr
		uError.Description = ""
		On Error GoTo Error_
		uOp.Subr = cSubr

		uLocal.Action = "Initiation"
		uLocal.Status = "Initiation"
		Log_write(uLocal)

		uOp.Subr = cSubr
		frmMain.Statuslabel1_set("")

		uOp.Subr = cSubr
		uFileIO.File_full_name = "c:\temp\temp.txt"

		' tObject is passed ByRef; if validation fails it stays Nothing, and the first late-bound
		' member access below raises error 91.
		Instantiate_IE(tURL, tObject)

		uOp.Subr = cSubr
		uLocal.Action = "Main start"

		uFileIO.Open_file = uFileIO.File_full_name
		FileOpen(FileNumber, uFileIO.File_full_name, OpenMode.Output)

		' Late-bound through Object: document.all.tags("a") yields every anchor element of the
		' loaded page.
		For Each tAnchor In tObject.document.all.tags("a")
			If tAnchor.innertext <> "" Then
				uLocal.Msg = CStr(tAnchor.innertext)
				PrintLine(FileNumber, "A href: " & uLocal.Msg & ".")
			End If
		Next tAnchor
		PrintLine(FileNumber)

		For Each X In tObject.Document.All.tags("h3")
			uLocal.Msg = CStr(X.innerText)
			PrintLine(FileNumber, "H3: " & uLocal.Msg & ".")

			' Like with * at both ends matches when the heading contains the phrase anywhere; on a
			' match every li on the whole page is written, not just those under that heading.
			If X.innerText Like "*Friends Who Like JallaLor! The Steampunk Convention*" Then
				Stop
				For Each tListItem In tObject.Document.All.tags("li")
					uLocal.Msg = CStr(tListItem.innerText)
					If tListItem.innerText <> "" Then
						Stop
						PrintLine(FileNumber, "List: " & uLocal.Msg & ".")
					End If
				Next tListItem
			End If
		Next

		FileClose(FileNumber)

		uFileIO.Open_file = ""
		uOp.Success = True

		Stop
		tObject.quit()

		tObject = Nothing
		tLiCollection = Nothing
		tListItem = Nothing
		tH3Collection = Nothing
		X = Nothing
		tHTML = Nothing
		tURL = Nothing
		tFileName = Nothing

		' Called after FileClose, so the properties describe the finished output file.
		File_properties_determine_fn(uFileIO)

		If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then
			uLocal.Status = "Failed"
			uLocal.Success = udtBoolean_extended.False_
		Else
			uLocal.Status = "Completion"
		End If

		If uOp.Event_ <> "" And uLocal.Error_count = 0 And uError.Number = 0 And uApp.Terminating = False Then
			uOp.Success = True
		End If

		Log_write(uLocal)

		uOp.Subr = uLocal.Subr


Error_:
		With uLocal
			.Error_number = Err.Number
			.Error_description = Err.Description
			.Error_source = Err.Source
			If Err.Number Then
				Stop
				.Error_count = .Error_count + 1
				.Status = "Failed"
				.Success = udtBoolean_extended.False_

				uError.Count = uError.Count + 1
				If .Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
					Infinite_loop(uLocal)
				End If

				If uApp.Terminating = False Then
					Select Case .Error_number
						' Error 91 (object variable not set) resumes at the statement after the
						' failing one, so missing late-bound objects are skipped rather than
						' reported.
						Case 91
							Resume Next
					End Select

					Stop
					Error_display(uLocal)
				End If
				FileClose(FileNumber)
			End If
		End With
		uOp.Subr = ""
	End Sub

	Public Sub Web_api()
		Const cSubr As String = "Web api"
		Dim uLocal As New udtLocals
		Dim respStreamReader As IO.StreamReader

		Stop
		Dim serverRequest As HttpWebRequest
		Dim serverResponse As HttpWebResponse = Nothing


		uLocal.Subr = cSubr
		uOp.Subr = uLocal.Subr
		On Error GoTo Error_

		uOp.Subr = uLocal.Subr

		uLocal.Action = "Initiation"
		uLocal.Status = "Initiation"
		Log_write(uLocal)

		uOp.Subr = uLocal.Subr
		uLocal.Action = "Main start"

		' A synchronous GET; GetResponse throws on a failed request or error status, and On Error
		' sends that to Error_.
		serverRequest = DirectCast(WebRequest.Create("http://developer.yahoo.com/"), HttpWebRequest)
		serverResponse = DirectCast(serverRequest.GetResponse(), HttpWebResponse)

		respStreamReader = New IO.StreamReader(serverResponse.GetResponseStream())
		Console.WriteLine(respStreamReader.ReadToEnd())

		uLocal.Msg = respStreamReader.ReadToEnd

		If Not serverResponse Is Nothing Then serverResponse.Close()


' Reached by fallthrough on success as well; then Err.Number is 0 and only the status and logging
' steps below run.
Error_:
		uLocal.Error_number = Err.Number
		uLocal.Error_description = Err.Description
		uLocal.Error_source = Err.Source
		If Err.Number <> 0 Then
			Stop
			uLocal.Error_count = uLocal.Error_count + 1
			uLocal.Status = "Failed"
			uLocal.Success = udtBoolean_extended.False_

			uError.Count = uError.Count + 1
			If uLocal.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
				Infinite_loop(uLocal)
			End If

			If uApp.Terminating = False Then
				Select Case uLocal.Error_number
				End Select

				Error_display(uLocal)
			End If
		End If

		If uLocal.Status = "Cancelled" Or uLocal.Status = "Failed" Then
			uLocal.Status = "Failed"
			uLocal.Success = udtBoolean_extended.False_
		Else
			uLocal.Status = "Completion"
		End If
		Log_write(uLocal)

		uOp.Subr = uLocal.Subr
		uLocal.Action = ""

		uOp.Subr = ""
	End Sub


	Public Function Get_page_html_fn(ByVal tUrl As String) As String
		Const cSubr As String = "Get page html"

		Stop
		uOp.Subr = cSubr

		Dim client As New System.Net.WebClient()
		If Left(tUrl, 7) <> "http://" And Left(tUrl, 8) <> "https://" Then
			tUrl = "http://" + tUrl
		End If
		Dim uUTF8 As New System.Text.UTF8Encoding
		' The response bytes are decoded as UTF-8, whatever charset the server declares.
		Get_page_html_fn = uUTF8.GetString(client.DownloadData(tUrl))
	End Function

	Public Function Get_page_html_fn(ByVal tUrl As String, ByVal tTimeout_seconds As Integer) As String
		Const cSubr As String = "Get page html"

		Stop
		uOp.Subr = cSubr

		Try
			Dim requestPage As WebRequest = WebRequest.Create(tUrl)
			' WebRequest.Timeout is in milliseconds: 30 seconds becomes 30000.
			requestPage.Timeout = tTimeout_seconds * 1000
			Dim responsePage As WebResponse = requestPage.GetResponse()
			Dim responseStream As IO.Stream = responsePage.GetResponseStream()
			Dim responseEncoding As Encoding = Encoding.GetEncoding("utf-8")
			Dim responseStreamReader As New IO.StreamReader(responseStream, responseEncoding)
			Get_page_html_fn = responseStreamReader.ReadToEnd()
			If Not responsePage Is Nothing Then responsePage.Close()
		Catch
			' Any failure yields an empty string; Exit Function skips the reset below, so uOp.Subr
			' keeps cSubr.
			Get_page_html_fn = ""
			Exit Function
		End Try

		uOp.Subr = ""
	End Function


	Public Function Parse_links_fn(ByVal HTML As String) As ArrayList
		Const cSubr As String = "ParseLinks"

		Stop
		uOp.Subr = cSubr

		Dim alLinks As New ArrayList()
		Dim oLinks As Match
		' Group 1 takes either a double-quoted value or the next run of non-whitespace. For <a
		' href="x.htm"> it yields x.htm; for <a href=x.htm> it yields x.htm>, since \S+ also takes
		' the closing bracket. Because "." does not cross a newline, "a" and href must be on the
		' same line.
		Dim oLinkRegex As Regex = New Regex("a.*?href\s*=\s*(?:""(?<1>[^""]*)""|(?<1>\S+))", RegexOptions.Compiled Or RegexOptions.IgnoreCase)
		Dim tLink As String

		oLinks = oLinkRegex.Match(HTML)
		While oLinks.Success
			tLink = oLinks.Groups(1).ToString
			alLinks.Add(tLink)
			oLinks = oLinks.NextMatch()
		End While

		Return alLinks
	End Function

	Public Function Parse_images_fn(ByVal tHtml As String) As ArrayList
		Const cSubr As String = "ParseImages"

		Stop
		uOp.Subr = cSubr

		Dim tImagesList As New ArrayList()
		Dim tImages As Match
		' The same two-form capture as Parse_links_fn, keyed on img and src.
		Dim tImageRegex As Regex = New Regex("img.*?src\s*=\s*(?:""(?<1>[^""]*)""|(?<1>\S+))", RegexOptions.Compiled Or RegexOptions.IgnoreCase)
		Dim tImage As String

		tImages = tImageRegex.Match(tHtml)
		While tImages.Success
			tImage = tImages.Groups(1).ToString
			tImagesList.Add(tImage)
			tImages = tImages.NextMatch()
		End While

		Return tImagesList
	End Function


	Public Sub Data_unison_a_p_i()
		Const cSubr As String = "Data unison a.p.i."
		Dim uLocal As New udtLocals

		Stop
		uOp.Subr = cSubr
		uLocal.Msg = ""

		Dim restURL As String
		Dim xmlDoc As XmlDocument

		Try
			restURL = "http://open.api.dataunison.com/rest/?CallName=GetPriceResearch&AppID=YOUR_APP_ID&Version=2&ResearchPeriod=30&QueryKeywords=ipod%20mp3%20player"
			xmlDoc = New XmlDocument()

			xmlDoc.PreserveWhitespace = True
			'Load the XML data source
			xmlDoc.Load(restURL)

			'Writes the outer XML of the document element to the result.
			uLocal.Msg = xmlDoc.DocumentElement.OuterXml

			' GetElementsByTagName searches the whole document; with no TotalSales element,
			' SalesTotals(0) is Nothing and the next line raises into the Catch.
			Dim SalesTotals As XmlNodeList = xmlDoc.GetElementsByTagName("TotalSales")
			Dim TotalItems As XmlNodeList = xmlDoc.GetElementsByTagName("TotalItems")

			uLocal.Msg = "TotalSales" + SalesTotals(0).InnerXml

			Dim decimalstring As String = xmlDoc.GetElementsByTagName("TotalSales").Item(0).ChildNodes(0).Value
			Dim salesString As Double = Convert.ToDouble(decimalstring)

			System.Console.WriteLine("TotalSalesString" + salesString.ToString("N") + CStr(CInt(xmlDoc.GetElementsByTagName("TotalSales").Item(0).ChildNodes(0).NodeType)))
		Catch Ex As Exception
			Stop
			uLocal.Error_description = Ex.Message
			uLocal.Error_count = uLocal.Error_count + 1
			uLocal.Success = udtBoolean_extended.False_
		End Try


		' Failure is judged broadly: any error, a cancelled or failed status, a False success
		' flag, unfinished steps, or an empty uOp.Event_; each such case adds to uError.Count even
		' when no exception occurred.
		If uLocal.Error_count <> 0 Or uLocal.Status = "Cancelled" Or _
		  uLocal.Status = "Failed" Or uLocal.Success = udtBoolean_extended.False_ Or _
		  uLocal.Steps_completed < uLocal.Steps_to_complete Or uOp.Event_ = "" Then

			Stop
			uLocal.Success = udtBoolean_extended.False_
			uError.Count = uError.Count + 1
			If uLocal.Error_count >= udtError.Infinite_loop_limit Or uError.Count >= udtError.Infinite_loop_limit Then
				Infinite_loop(uLocal)
			End If
		End If

		uOp.Subr = ""
	End Sub


	Public Function Get_table_text_fn(ByVal sHTML As String) As String
		Stop
		Return ""
	End Function

	Public Sub Html_read()
		Const cSubr As String = "Html read"
		Dim tChar As Char

		uOp.Subr = cSubr
		Dim str As String = My.Computer.FileSystem.ReadAllText("C:\test.htm")
		Dim tOutString As String = ""
		Dim HTMLSwitch As Boolean = True

		' Characters inside <...> are dropped and each closing > becomes a space: "<b>Hi</b>"
		' gives " Hi ".
		For nCount As Int32 = 0 To str.Length - 1
			tChar = str(nCount)

			If tChar = "<" Then
				'This is the beginning of a tag
				HTMLSwitch = False
			ElseIf tChar = ">" Then
				'This is the end of a tag
				tOutString = tOutString & " "
				' A > outside any tag also adds a space and turns the switch back on.
				HTMLSwitch = True
			ElseIf HTMLSwitch Then
				tOutString = tOutString & tChar
			End If
		Next nCount

		uOp.Subr = ""
	End Sub

	Public Function Get_web_page_fn(ByVal tURL As String) As String
		Stop
		Return ""
	End Function

End Module
