''' <summary>
''' Builds an ODBC connection string for a MySQL server from the caller's record, and rewrites
''' Access-style commands into MySQL syntax, both working on the caller's record through ByRef.
''' </summary>
Module Database_MySql
    Public Const cDatabase_common_MySql_version As Date = #3/3/2021#

    Public Sub Database_instantiate_MySql(ByRef tDb As udtDatabase_MySql)

        'Instantiate the records so they can be accessed

        Dim uL As udtLocals

        Stop
        uL.Subr = "Database instantiate MySql"

        ' Example: Server "db1", Port "3306", Database "shop" and no table name give
        ' "Driver={MySQL ODBC 5.1 Driver}; Host=db1; Port=3306; Database=shop; Character
        ' Set=utf8".
        tDb.Conn_str = "Driver={MySQL ODBC 5.1 Driver}; "
        tDb.Conn_str = tDb.Conn_str & "Host=" & tDb.Server & "; "
        If tDb.Port <> "" Then tDb.Conn_str = tDb.Conn_str & "Port=" & tDb.Port & "; "
        tDb.Conn_str = tDb.Conn_str & "Database=" & tDb.Database
        If tDb.Table_name <> "" Then tDb.Conn_str = tDb.Conn_str & "; Initial catalog=" & tDb.Table_name
        tDb.Conn_str = tDb.Conn_str & "; Character Set=utf8"

        Error_write_micron(tDb.Conn_str)

        uL.Action = "Instantiate connection"

        uL.Action = "Instantiate command"

        uL.Action = "Set command connection"

    End Sub
    Private Sub Sql_conditioning_MySql(ByRef tDb As udtDatabase_MySql)

        Dim sSql As String

        If tDb.Cmd_str = "" Then

            Sound_alert(False)
            Stop

        Else

            ' Cmd_str must contain a space, because InStr returns 0 otherwise and Left then gets a
            ' length of -1.
            sSql = UCase(Left(tDb.Cmd_str, InStr(tDb.Cmd_str, " ") - 1))

            Select Case sSql

                Case Else
                    ' Every command reaches this branch, and Replace compares case-sensitively
                    ' here, so only these exact spellings change.
                    tDb.Cmd_str = Replace(tDb.Cmd_str, "ALTER COLUMN", "MODIFY COLUMN")
                    tDb.Cmd_str = Replace(tDb.Cmd_str, "Autoincrement", "Auto_increment")
            End Select

        End If
    End Sub
End Module
