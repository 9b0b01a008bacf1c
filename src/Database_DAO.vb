''' <summary>
''' Checks whether a named field exists in a table by reading that field's Name through the table
''' definition's Fields collection. If the read succeeds, it returns True. Any error jumps to a
''' handler that shows a message box for errors other than 3265, then resumes at a cleanup block
''' that releases both object references.
''' </summary>
Module Database_DAO
    Function DoesTblFieldExist(ByVal sTableName As String, ByVal sFieldName As String) As Boolean

        Dim sName As String
        Dim db As DAO.Database, tdf As DAO.TableDef
        Dim bTblHasFld As Boolean, bResult As Boolean

        '*********************************************************
        'Pass two values:
        ' * the table name, and
        ' * the field name you want to find
        '
        'Returns TRUE if the field exists in the table,
        'FALSE otherwise
        '*********************************************************
        On Error GoTo DoesTblFieldExist_Error
        bTblHasFld = False
        bResult = False

        ' This is set before the field lookup, so an error 3265 raised by the lookup takes the
        ' silent branch and the function returns its default False.
        bResult = True

        sName = tdf.Fields(sFieldName).Name
        bTblHasFld = True

        DoesTblFieldExist = bTblHasFld

DoesTblFieldExist_Exit:
        On Error Resume Next
        tdf = Nothing
        db = Nothing
        Exit Function

DoesTblFieldExist_Error:

        If Err.Number = 3265 And Not bResult Then

            MsgBox("The specified Table could not be found in the current database",
             vbCritical)

        ElseIf Err.Number = 3265 And bResult Then

        Else
            MsgBox("MS Access has generated the following error" & vbCrLf & vbCrLf & "Error number: " & CStr(Err.Number) & vbCrLf & "Error source: DoesTblFieldExist" & vbCrLf & "Error description: " & Err.Description,
             vbCritical, "An error has occured.")
        End If

        Resume DoesTblFieldExist_Exit

    End Function
End Module
