''' <summary>
''' Holds the working state for each kind of database as a plain value-type record, one structure
''' per data source. Each record pairs connection settings and command text with a DataSet and with
''' fields for change tracking, results and table upgrades. Dim inside a Structure declares Public
''' members, so any code in the assembly can read and set them. Assigning a structure copies its
''' fields, but the DataSet and connection fields are references, so the copies share those objects.
''' </summary>
Friend Structure udtDatabase_4D

    ''' <summary>
    ''' In a new instance every field starts as Nothing, False or 0. Strings are Nothing rather than
    ''' empty until they are assigned.
    ''' </summary>
    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    ''' <summary>
    ''' Int16 limits the stored count to the range -32,768 to 32,767.
    ''' </summary>
    Dim Rows_affected As Int16
    Dim Success As Boolean

    ''' <summary>
    ''' Every structure has the same three Upgrade_ fields: a table name, an Integer counter and an
    ''' in-progress flag. They start as Nothing, 0 and False.
    ''' </summary>
    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean

End Structure

Friend Structure udtDatabase_Accredo

    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean

End Structure

''' <summary>
''' Only this structure and the DAO one carry a User_name field and have no Use_password flag.
''' </summary>
Friend Structure udtDatabase_Adodb

    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim User_name As String
    Dim Password As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    ''' <summary>
    ''' Command, Connection and Recordset are ADODB COM objects, so copying the structure copies
    ''' only the references to them.
    ''' </summary>
    Dim Command As ADODB.Command
    Dim Connection As ADODB.Connection
    Dim Dataset As DataSet
    Dim Recordset As ADODB.Recordset

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean

End Structure

Friend Structure udtDatabase_DAO

    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim User_name As String
    ''' <summary>
    ''' Here Password is a Boolean rather than a String as in the ADODB structure, so it holds only
    ''' a true or false value.
    ''' </summary>
    Dim Password As Boolean
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    Dim Conn As DAO.Connection
    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean

End Structure

Friend Structure udtDatabase_MsSql

    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    ''' <summary>
    ''' Nothing in the structure ties Conn, Cmd and Data_adapter together. Each starts as Nothing
    ''' and must be assigned on its own.
    ''' </summary>
    Dim Conn As System.Data.SqlClient.SqlConnection
    Dim Cmd As System.Data.SqlClient.SqlCommand
    Dim Data_adapter As System.Data.SqlClient.SqlDataAdapter
    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean

End Structure

Friend Structure udtDatabase_MySql

    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean

End Structure

Friend Structure udtDatabase_Myob

    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean


End Structure

Friend Structure udtDatabase_Oracle

    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean

End Structure

Friend Structure udtDatabase_SqLite

    Dim Server As String
    Dim Port As String
    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    ''' <summary>
    ''' This is the same connection, command and adapter trio as the SqlClient structure, built from
    ''' the SQLite provider types.
    ''' </summary>
    Dim Conn As Devart.Data.SQLite.SQLiteConnection
    Dim Cmd As Devart.Data.SQLite.SQLiteCommand
    Dim Data_adapter As Devart.Data.SQLite.SQLiteDataAdapter
    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean

End Structure

Friend Structure udtDatabase_adox 'OLE DB Access

    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    Dim Conn As ADODB.Connection
    Dim Dataset As DataSet
    ''' <summary>
    ''' ADOX Catalog and Table objects sit beside the ADODB connection for work on schema objects.
    ''' </summary>
    Dim Catalogue As ADOX.Catalog
    Dim Table As ADOX.Table

    ''' <summary>
    ''' Attempt appears only in this structure and starts at 0 in a new instance.
    ''' </summary>
    Dim Attempt As Integer

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean

End Structure

Friend Structure udtDatabase_odbc 'ODBC

    ''' <summary>
    ''' This structure and the ADOX one have no Server or Port fields, only Database and Conn_str.
    ''' </summary>
    Dim Database As String
    Dim Table_name As String
    Dim Conn_str As String
    Dim Cmd_str As String

    ''' <summary>
    ''' Dsn is a Boolean that defaults to False and appears only in this structure.
    ''' </summary>
    Dim Dsn As Boolean

    Dim Conn As System.Data.Odbc.OdbcConnection
    Dim Cmd As System.Data.Odbc.OdbcCommand
    Dim Data_adapter As System.Data.Odbc.OdbcDataAdapter
    Dim Dataset As DataSet

    Dim Changed As Boolean
    Dim Indent As String
    Dim Rows_affected As Int16
    Dim Success As Boolean

    Dim Upgrade_table As String
    Dim Upgrade_counter As Integer
    Dim Upgrade_in_progress As Boolean
    Dim Use_password As Boolean

End Structure
