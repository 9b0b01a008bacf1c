Module Database_MsSql
    Public Const cDatabase_common_MsSql_version As Date = #4/4/2021#

    Public Sub Database_create_MsSql(ByRef tDb As udtDatabase_MsSql)

        Dim uL As udtLocals

        Stop
        uL.Subr = "Database create"
        uOp.Subr = uL.Subr

        ' With no database name, nothing is created.
        If tDb.Database = "" Then GoTo Exit_

        ' An existing file means this is not a first run.
        If IO.File.Exists(tDb.Database) Then
            uApp.First_run_in_progress = False
            GoTo Exit_
        End If

        uL.Action = "Create a memory database"

        ' A connection string equal to the memory store's marks the call as a first run.
        If uOp.Called_from <> "First run" Then
            If tDb.Conn_str = uMemory.Conn_str Then uOp.Called_from = "First run"
        End If

        If IO.File.Exists(tDb.Database) Then

            uOp.Success = True
            Log_write(uL, 0, False)
            uOp.Subr = uL.Subr

            uOp.Success = True

        Else

            ' Reached whenever the file is missing. It leaves the record with no command,
            ' connection or database name.
            tDb.Cmd = Nothing
            tDb.Cmd_str = ""
            tDb.Conn = Nothing
            tDb.Conn_str = ""
            tDb.Database = ""

        End If

Exit_:
        uOp.Subr = ""

    End Sub
    Private Sub Database_instantiate_MsSql(ByRef tDb As udtDatabase_MsSql)

        '************************************************
        'Instantiate the records so they can be accessed
        '
        'MsSql databases are persistent. So there is no initialised database
        'created, then added to, used and then terminated/deleted. So
        'if we get here and the database is not found, then that is
        'Considered an error condition
        '************************************************

        Dim uL As udtLocals

        uL.Subr = "Database instantiate MsSql"

        ' Gives e.g. "Server=S; Database=D; Integrated Security=SSPI;".
        tDb.Conn_str = "Server=" & tDb.Server & "; "
        tDb.Conn_str = tDb.Conn_str & "Database=" & tDb.Database
        tDb.Conn_str = tDb.Conn_str & "; Integrated Security=SSPI;"

        ' The password part is added only outside development mode.
        If Not uLIS.Dev Then
            tDb.Conn_str = tDb.Conn_str & ";Jet OLEDB:Database Password=" & clsEncrypt.Encrypt_LIS_fn()
        End If

        ' Dir returns "" when the path is not found.
        If Dir(tDb.Database) = "" Then

            Stop

            tDb.Data_adapter = New System.Data.SqlClient.SqlDataAdapter(tDb.Cmd_str, tDb.Conn_str)

            uOp.Subr = uL.Subr

        End If

        tDb.Conn = New System.Data.SqlClient.SqlConnection
        tDb.Cmd = New System.Data.SqlClient.SqlCommand
        tDb.Cmd.Connection = tDb.Conn
        tDb.Cmd.CommandType = CommandType.Text

    End Sub
    Private Sub Sql_conditioning_MsSql(ByRef tDb As udtDatabase_MsSql)

        Dim strSql As String

        If tDb.Cmd_str = "" Then

            Sound_alert(False)
            Stop
            GoTo Exit_

        Else

            ' The first word is uppercased, e.g. "select * from T" gives "SELECT". The command
            ' must contain a space, or Left receives -1 and raises.
            strSql = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))

        End If

        ' Double quotes stop here.
        If InStr(1, tDb.Cmd_str, """", CompareMethod.Binary) > 0 Then

            Stop
        End If

        ' The Autoincrement replacement matches case exactly, and also inside longer words.
        ' Single becomes Real only as a whole word outside quoted literals and bracketed names.
        tDb.Cmd_str = Replace(tDb.Cmd_str, "Autoincrement", "Int IDENTITY(1,1)")
        tDb.Cmd_str = System.Text.RegularExpressions.Regex.Replace(tDb.Cmd_str, "('[^']*'|\[[^\]]*\])|\bSingle\b", Function(m) If(m.Groups(1).Success, m.Value, "Real"))

Exit_:
    End Sub
End Module
