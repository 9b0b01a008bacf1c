Imports VB = Microsoft.VisualBasic

#Disable Warning BC42302
#Disable Warning BC42343
Module Xml_

    ''' <summary>
    ''' Reads a value in a file in xml format.
    ''' </summary>
    ''' <param name="tFile_name">Input file name</param>
    ''' <param name="tTag">The field name</param>
    ''' <returns>The field value</returns>
    Public Function Xml_read_file(tFile_name As String, tTag As String) As String

        Dim Locals As udtLocals

        Stop

        Dim Inp As udtFile

        Dim Msg As String = ""
        Dim Ric As String = ""

        uOp.Subr = "Xml_read"
        Xml_read_file = ""
        ' An empty name returns "" at once; this exit skips the reset below, so uOp.Subr stays
        ' "Xml_read".
        If (tFile_name = "") Then
            GoTo Exit_Function
        End If

        Locals.Msg = Dir$(tFile_name)
        ' A file that does not exist also returns "".
        If Dir$(tFile_name) <> "" Then

            Inp.Open_file = tFile_name
            Inp.Free_file = FreeFile()
            FileOpen(Inp.Free_file, tFile_name, OpenMode.Input)

            Do While Not EOF(Inp.Free_file)
                ' LineInput reads one line per call. If no line holds the opening tag, reading
                ' stops at end of file and "" is returned.
                Msg = LineInput(Inp.Free_file)
                If InStr(Msg, "<" & tTag & ">") <> 0 Then Exit Do
            Loop

            ' When both tags are in one line, removing them leaves the value. For example, "
            ' <Name>Bob</Name>" gives "  Bob", then "Bob" after Trim. Otherwise the whole next
            ' line is taken as the value.
            If InStr(Msg, "<" & tTag & ">") = 0 Then
                Ric = ""
            ElseIf InStr(Msg, "</" & tTag & ">") <> 0 Then
                Ric = Msg
                Ric = Replace$(Ric, "<" & tTag & ">", "")
                Ric = Replace$(Ric, "</" & tTag & ">", "")
            ElseIf Not EOF(Inp.Free_file) Then
                Ric = LineInput(Inp.Free_file)
            End If

            Ric = Trim$(Ric)

            FileClose(Inp.Free_file)

            Xml_read_file = Ric
        End If

        uOp.Subr = ""

Exit_Function:
    End Function

    Private Function Xml_clean_value(ByRef tTag_value As String) As String

        ' The ampersand must be replaced first, or the "&" in "&lt;" and the others would be
        ' escaped again. The argument is ByRef, so the passed variable is rewritten as well as
        ' returned.
        tTag_value = Replace$(tTag_value, Chr(38), "&amp;")
        tTag_value = Replace$(tTag_value, Chr(60), "&lt;")
        tTag_value = Replace$(tTag_value, Chr(62), "&gt;")
        tTag_value = Replace$(tTag_value, Chr(34), "&quot;")
        tTag_value = Replace$(tTag_value, Chr(39), "&apos;")

        Return tTag_value
    End Function

    ''' <summary>
    ''' This method will write the header of an XML file.
    ''' </summary>
    Public Sub Xml_write_header(tFreefile As Short, ByRef tTxt As String)

        PrintLine(tFreefile, "<?xml version=""1.0"" encoding=""UTF-8"" ?>")

    End Sub

    ''' <summary>
    ''' This method will write an XML start tag.
    ''' </summary>
    Public Sub Xml_write_start_tag(ByRef tFreefile As Short, tTag_name As String)

        PrintLine(tFreefile, "<" & tTag_name & ">")

    End Sub

    ''' <summary>
    ''' This method will write an XML close tag.
    ''' </summary>
    Public Sub Xml_write_close_tag(ByRef tFreefile As Short, tTag_name As String)

        PrintLine(tFreefile, "</" & tTag_name & ">")

    End Sub

    ''' <summary>
    ''' This method will write an XML tag containing a value.
    ''' </summary>
    Public Sub Xml_write_tag_with_value(ByRef tFreefile As Short, tTag_name As String, tTag_value As String)

        ' An empty value writes a self-closing tag such as "<Name/>". For example, "a<b" gives
        ' "<Name>a&lt;b</Name>".
        PrintLine(tFreefile, "<" & tTag_name & _
               IIf(tTag_value = "", "/>", ">" & Xml_clean_value(tTag_value) & "</" & tTag_name & ">"))

    End Sub

    ''' <summary>
    ''' This method will write a tag with an attribute and its value.
    ''' </summary>
    Public Sub Xml_write_tag_with_value_and_attribute(ByRef tFreefile As Short, tTag_name As String, tTag_value As String, _
                                                      tAttribute_name As String, tAttribute_value As String)

        ' Both the element value and the attribute value are escaped.
        PrintLine(tFreefile, "<" & tTag_name & " " & tAttribute_name & "=""" & Xml_clean_value(tAttribute_value) & """" & _
               IIf(tTag_value = "", "/>", ">" & Xml_clean_value(tTag_value) & "</" & tTag_name & ">"))

    End Sub


    ''' <summary>
    ''' Loads an XML file into a document object.
    ''' </summary>
    Public Function Xml_load_xml_document(tXml_file As String, ByRef tError_text As String) As Boolean

        Dim Inp As Short = FreeFile()
        Input(Inp, tXml_file)
        tError_text = ""

    End Function

    ''' <summary>
    ''' Returns the "root" node.
    ''' </summary>
    Public Function Xml_get_root()
        Return ""
    End Function

    ''' <summary>
    ''' The Xml_get_child_list function will return the nodes that are children of the "tNode" node. 
    ''' It returns a list of child nodes.
    ''' </summary>
    Public Function Xml_get_child_list(ByRef tNode As Object)
        Return tNode.ChildNodes()
    End Function

    ''' <summary>
    ''' The Xml_get_item_in_list function will return an item (child node) in a node list
    ''' </summary>
    Public Function Xml_get_item_in_list(ByRef tNode_list As Object, tItem_index As Short)

        ' The helpers here return "" for "no result", so an empty-string list is passed straight
        ' back as "".
        If (tNode_list Is Nothing OrElse (TypeOf tNode_list Is String AndAlso CStr(tNode_list) = "")) Then
            Return ""
        End If

        ' The index is zero-based; an index at or past Length returns "".
        If (tNode_list.Length > 0 _
        And tItem_index <= tNode_list.Length - 1) Then
            Return tNode_list(tItem_index)
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Returns true if "tNode" has one or more child nodes, false otherwise.
    ''' </summary>
    Public Function Xml_has_children(ByRef tNode As Object) As Boolean
        Return tNode.hasChildNodes()
    End Function

    ''' <summary>
    ''' The Xml_get_list_by_tag_name function will return a list of all the nodes that match a "tag name".
    ''' </summary>
    ''' <param name="tNode"></param>
    ''' <param name="tTag_name"></param>
    Public Function Xml_get_list_by_tag_name(ByRef tNode As Object, tTag_name As String)
        Return tNode.GetElementsByTagName(tTag_name)
    End Function

    ''' <summary>
    ''' Gets the first node with the given tag name
    ''' </summary>
    Public Function Xml_get_first_by_tag_name(ByRef tNode As Object, tTag_name As String)

        Dim Nodes As Object = Xml_get_list_by_tag_name(tNode, tTag_name)

        If Nodes.Length > 0 Then
            Return Nodes(0)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' The Xml_get_first_in_list function will return the first item in the list.
    ''' </summary>
    Public Function Xml_get_first_in_list(ByRef tNode_list As Object)

        If tNode_list.Length > 0 Then
            Return tNode_list(0)
        End If

        Return ""

    End Function

    ''' <summary>
    ''' The Xml_get_last_in_list function will return the last item in the list.
    ''' </summary>
    Public Function Xml_get_last_in_list(ByRef tNode_list As Object)
        If tNode_list.Length > 0 Then
            ' The last index is Length - 1, so a list of 3 items returns item 2.
            Return tNode_list(tNode_list.Length() - 1)
        End If

        Return ""

    End Function

    ''' <summary>
    ''' The Xml_get_next_in_list function will return the next item in the list, based on 
    ''' the current position in the overall list.
    ''' </summary>
    Public Function Xml_get_next_in_list(ByRef tNode_list As Object)

        Dim Xml_node As Object
        ' The position is held by the list object, not passed in.
        Xml_node = tNode_list.NextNode()

        If Xml_node Is Nothing OrElse (TypeOf Xml_node Is String AndAlso CStr(Xml_node) = "") Then
            Return ""
        End If

        Return Xml_node
    End Function

    ''' <summary>
    ''' Gets value of attribute with given name.
    ''' </summary>
    Public Function Xml_get_atrribute_value(ByRef tNode As Object, tAttribute_name As String) As String

        ' An empty-string node from the getters returns "" instead of calling GetAttribute on a
        ' string.
        If (tNode Is Nothing OrElse (TypeOf tNode Is String AndAlso CStr(tNode) = "")) Then
            Return ""
        End If

        Return tNode.GetAttribute(tAttribute_name)

    End Function
End Module
#Enable Warning BC42343
#Enable Warning BC42302
