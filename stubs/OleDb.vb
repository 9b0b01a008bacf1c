' STAND-IN for System.Data.OleDb with the Microsoft Jet 4.0 / ACE 12.0 providers. This is not the
' real library. Under Mono the framework's OleDbConnection throws "OleDb is not implemented", and its
' finalizer then ends the process. Visual Basic prefers a type compiled in the project to a
' referenced type of the same name, so these classes take the place of the framework's with no
' change to src.
' The work Jet would do is done by SQLite through Mono.Data.Sqlite: the memory database file named by
' the connection string's Data Source is a SQLite file, and the Jet SQL that the code sends is
' translated on the way in (see Jet_sqlite.Translate). Only the members the program calls are here.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' A connection to one database file. Open needs the file to exist, as Jet does; an empty
    ''' (0-byte) file is a valid new database, and a real Access file gives "Unrecognized database
    ''' format".
    ''' </summary>
    Public NotInheritable Class OleDbConnection
        Implements IDisposable

        Private mConnection_string As String = ""
        Private mSqlite As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            mConnection_string = If(connectionString, "")
        End Sub

        ''' <summary>
        ''' Provider=…; Data Source=&lt;file&gt;; Jet OLEDB:Database Password=…. Only Data Source
        ''' is used. The password and every other key are accepted and ignored.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                ' Returns the string exactly as it was set, password included, even while the
                ' connection is open. The framework's OleDbConnection drops the password from
                ' ConnectionString once the connection has been opened, unless Persist Security
                ' Info is True.
                Return mConnection_string
            End Get
            Set(ByVal value As String)
                If State = ConnectionState.Open Then Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                mConnection_string = If(value, "")
            End Set
        End Property

        ''' <summary>The Data Source as written in the connection string.</summary>
        Public ReadOnly Property DataSource As String
            Get
                Return Jet_sqlite.Connection_value(mConnection_string, "Data Source", "DataSource")
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                If mSqlite IsNot Nothing AndAlso mSqlite.State = ConnectionState.Open Then Return ConnectionState.Open
                Return ConnectionState.Closed
            End Get
        End Property

        ''' <summary>
        ''' Opens the file with its backslashes turned into '/', a drive letter dropped and the
        ''' letter case matched to the disk (SQLite does not see MONO_IOMAP). A first query makes
        ''' a file that is not a SQLite database fail here, as Jet fails on Open.
        ''' </summary>
        Public Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Dim tSource = DataSource
            If tSource = "" Then Throw New InvalidOperationException("The ConnectionString property has not been initialized.")
            Dim tPath = Jet_sqlite.Unix_path(tSource)
            If Not File.Exists(tPath) Then Throw New OleDbException("Could not find file '" & tSource & "'.", Nothing)

            mSqlite = New SqliteConnection("Data Source=" & tPath & ";Version=3;")
            Try
                mSqlite.Open()
                Using tCheck = mSqlite.CreateCommand()
                    tCheck.CommandText = "SELECT count(*) FROM sqlite_master"
                    tCheck.ExecuteScalar()
                End Using
            Catch ex As SqliteException
                mSqlite.Dispose()
                mSqlite = Nothing
                Throw Jet_sqlite.Jet_error(ex, Nothing, tSource)
            End Try
        End Sub

        Public Sub Close()
            If mSqlite IsNot Nothing Then
                mSqlite.Close()
                mSqlite.Dispose()
                mSqlite = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        ''' <summary>A transaction on the open SQLite connection, which its commands then run inside.</summary>
        Public Function BeginTransaction() As OleDbTransaction
            If State <> ConnectionState.Open Then Throw New InvalidOperationException("BeginTransaction requires an open and available Connection. The connection's current state is closed.")
            Return New OleDbTransaction(mSqlite.BeginTransaction())
        End Function

        ''' <summary>The open SQLite connection; Nothing while closed.</summary>
        Friend ReadOnly Property Sqlite As SqliteConnection
            Get
                Return mSqlite
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A Jet SQL statement. Positional ? marks take Parameters in order; the parameter names are
    ''' ignored, as in OLE DB.
    ''' </summary>
    Public NotInheritable Class OleDbCommand

        Private mCommand_text As String = ""
        Private ReadOnly mParameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        ''' <summary>Nothing is kept as "", as the real provider does.</summary>
        Public Property CommandText As String
            Get
                Return mCommand_text
            End Get
            Set(ByVal value As String)
                mCommand_text = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' This is kept but never read, so every command runs as text. The framework's command
        ''' treats StoredProcedure and TableDirect differently from Text.
        ''' </summary>
        Public Property CommandType As CommandType = CommandType.Text

        Public Property Connection As OleDbConnection

        ''' <summary>
        ''' This is kept but never read. Commands run inside whatever transaction is open on the
        ''' SQLite connection. The framework's command throws InvalidOperationException when its
        ''' connection has a pending local transaction and this property does not name it; no such
        ''' check is made here.
        ''' </summary>
        Public Property Transaction As OleDbTransaction

        Public ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        ''' <summary>Rows changed by INSERT, UPDATE or DELETE; 0 for CREATE, ALTER and DROP.</summary>
        Public Function ExecuteNonQuery() As Integer
            Return Jet_sqlite.Execute(Open_connection("ExecuteNonQuery"), mCommand_text, mParameters)
        End Function

        ''' <summary>First column of the first row; Nothing when there is no row.</summary>
        Public Function ExecuteScalar() As Object
            Dim tResult = Jet_sqlite.Query(Open_connection("ExecuteScalar"), mCommand_text, mParameters)
            If tResult.Rows.Count = 0 OrElse tResult.Names.Count = 0 Then Return Nothing
            Return tResult.Rows(0)(0)
        End Function

        ''' <summary>The rows are read in full here, then walked by the reader.</summary>
        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Jet_sqlite.Query(Open_connection("ExecuteReader"), mCommand_text, mParameters))
        End Function

        ''' <summary>
        ''' Only the connection is checked here. An empty CommandText goes on to SQLite, whereas the
        ''' framework's command throws InvalidOperationException saying that CommandText has not
        ''' been initialized.
        ''' </summary>
        Private Function Open_connection(ByVal tMember As String) As OleDbConnection
            If Connection Is Nothing Then Throw New InvalidOperationException(tMember & ": Connection property has not been initialized.")
            If Connection.State <> ConnectionState.Open Then Throw New InvalidOperationException(tMember & " requires an open and available Connection. The connection's current state is closed.")
            Return Connection
        End Function
    End Class

    Public NotInheritable Class OleDbTransaction

        Private ReadOnly mSqlite As SqliteTransaction

        Friend Sub New(ByVal tSqlite As SqliteTransaction)
            mSqlite = tSqlite
        End Sub

        Public Sub Rollback()
            mSqlite.Rollback()
        End Sub
    End Class

    Public NotInheritable Class OleDbParameter

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Property ParameterName As String = ""
        Public Property Value As Object
    End Class

    Public NotInheritable Class OleDbParameterCollection

        Private ReadOnly mList As New List(Of OleDbParameter)

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As OleDbParameter
            Get
                Return mList(index)
            End Get
        End Property

        ''' <summary>
        ''' This accepts Nothing and any parameter object at all. The framework's collection throws
        ''' ArgumentNullException for Nothing and ArgumentException for a parameter already held by
        ''' another OleDbParameterCollection.
        ''' </summary>
        Public Function Add(ByVal value As OleDbParameter) As OleDbParameter
            mList.Add(value)
            Return value
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Sub Clear()
            mList.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Fills a DataSet from a SELECT. Built on a connection string it makes its own connection;
    ''' built on a connection it opens that connection when closed and closes it again after.
    ''' </summary>
    Public NotInheritable Class OleDbDataAdapter
        Implements IDisposable

        Private mOwn_connection As OleDbConnection

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            mOwn_connection = New OleDbConnection(selectConnectionString)
            SelectCommand = New OleDbCommand(selectCommandText, mOwn_connection)
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Property SelectCommand As OleDbCommand

        ''' <summary>
        ''' Adds the rows to dataSet's table srcTable, creating it when missing, and returns the
        ''' number of rows added.
        ''' </summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            If dataSet Is Nothing Then Throw New ArgumentNullException("dataSet")
            Dim tTable = If(dataSet.Tables.Contains(srcTable), dataSet.Tables(srcTable), dataSet.Tables.Add(srcTable))
            Return Fill(tTable)
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            If SelectCommand Is Nothing Then Throw New InvalidOperationException("The SelectCommand property has not been initialized before calling 'Fill'.")
            Dim tConnection = SelectCommand.Connection
            If tConnection Is Nothing Then Throw New InvalidOperationException("Fill: SelectCommand.Connection property has not been initialized.")
            Dim tWas_closed = tConnection.State <> ConnectionState.Open
            If tWas_closed Then tConnection.Open()
            Try
                Return Jet_sqlite.Fill_table(dataTable, Jet_sqlite.Query(tConnection, SelectCommand.CommandText, SelectCommand.Parameters))
            Finally
                If tWas_closed Then tConnection.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If mOwn_connection IsNot Nothing Then mOwn_connection.Dispose()
        End Sub
    End Class

    ''' <summary>Walks rows that ExecuteReader has already read in full.</summary>
    Public NotInheritable Class OleDbDataReader

        Private ReadOnly mResult As Jet_sqlite.Result
        Private mRow As Integer = -1

        Friend Sub New(ByVal tResult As Jet_sqlite.Result)
            mResult = tResult
        End Sub

        Public Function Read() As Boolean
            If mRow < mResult.Rows.Count Then mRow += 1
            Return mRow < mResult.Rows.Count
        End Function

        Public ReadOnly Property FieldCount As Integer
            Get
                Return mResult.Names.Count
            End Get
        End Property

        Public Function GetValue(ByVal ordinal As Integer) As Object
            If mRow < 0 OrElse mRow >= mResult.Rows.Count Then Throw New InvalidOperationException("No data exists for the row/column.")
            Return mResult.Rows(mRow)(ordinal)
        End Function

        Public Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return TypeOf GetValue(ordinal) Is DBNull
        End Function

        ''' <summary>The rows are read in full when the reader is made, so there is nothing to release.</summary>
        Public Sub Close()
        End Sub
    End Class

    ''' <summary>
    ''' A database error, worded as Jet words it (Database_error_handler matches the texts). Err.Number
    ''' is 5 for it, as for the real provider's errors.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class OleDbException
        Inherits Common.DbException

        Friend Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
            HResult = &H80004005
        End Sub
    End Class

    ''' <summary>
    ''' Jet's work on SQLite: the file path, the SQL translation, values going in and out, and the
    ''' error texts.
    ''' </summary>
    ''' <remarks>
    ''' Translation of the Jet SQL, outside quoted text:
    ''' [name] stays bracketed (SQLite accepts it); "text" becomes 'text';
    ''' SELECT TOP n … becomes SELECT … LIMIT n;
    ''' #date# becomes the stored date text; Format(#date#, "…") becomes that date's stored text
    ''' (the time is dropped unless the format has h, n or s) and Format(expr, "yyyy/mm/dd")
    ''' becomes strftime; True and False become -1 and 0; &amp; becomes ||; Chr( becomes char(;
    ''' each ? becomes @p1, @p2 … bound from Parameters in order.
    ''' CREATE TABLE and ALTER TABLE … ADD: Autoincrement becomes INTEGER PRIMARY KEY
    ''' AUTOINCREMENT (ALTER TABLE cannot add a key, so there it is plain INTEGER and NOT NULL /
    ''' PRIMARY KEY are dropped); text columns get COLLATE NOCASE, so =, ORDER BY and DISTINCT
    ''' ignore case as Jet does. Bit, Single, Integer, Date, Time and the rest keep their names,
    ''' which decide how values are read back.
    ''' Dates are stored as text yyyy-MM-dd HH:mm:ss, so comparisons and ORDER BY work; a time
    ''' alone is stored on Jet's day zero, 1899-12-30. Date parameters are stored so, and so are
    ''' text literals and text parameters compared with (=, &lt;&gt;, &lt;, &gt;, &lt;=, &gt;=),
    ''' assigned to (UPDATE SET) or inserted into (INSERT … VALUES) a Date or Time column of the
    ''' statement's table; such text is read as the current culture reads it, as Jet reads it by
    ''' the regional settings. Booleans are stored as -1 and 0.
    ''' Reading: a column of the statement's table comes back as its declared type (Date and Time
    ''' as Date, Bit as Boolean, Integer, Long and Autoincrement as Integer, Single as Single, Text
    ''' and Memo as String); any other column (COUNT(…), expressions) by the values it holds.
    ''' </remarks>
    Friend NotInheritable Class Jet_sqlite

        Friend Const Stored_date_format As String = "yyyy-MM-dd HH:mm:ss"
        Private Shared ReadOnly Day_zero As New DateTime(1899, 12, 30)
        Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture
        Private Shared ReadOnly Iso_formats As String() = {"yyyy-M-d H:m:s", "yyyy-M-d H:m:s.FFFFFFF", "yyyy-M-dTH:m:s", "yyyy-M-dTH:m:s.FFFFFFF", "yyyy-M-d H:m", "yyyy-M-d", "yyyy/M/d H:m:s", "yyyy/M/d", "yyyy.M.d H:m:s", "yyyy.M.d"}
        Private Shared ReadOnly Time_only As New Regex("^\d{1,2}:\d{1,2}(:\d{1,2}(\.\d+)?)?\s*([AaPp]\.?[Mm]\.?)?$")
        Private Shared ReadOnly Comparisons As String() = {"=", "<>", "!=", "<", ">", "<=", ">="}

        Friend Enum Kind
            None
            Date_time
            Bit
            Byte_
            Int16_
            Int32_
            Int64_
            Single_
            Double_
            Decimal_
            Text
        End Enum

#Region "Paths and connection strings"

        ''' <summary>The value of the first of tKeys found in the connection string, or "".</summary>
        Friend Shared Function Connection_value(ByVal tConnection_string As String, ByVal ParamArray tKeys As String()) As String
            If tConnection_string Is Nothing Then Return ""
            ' Values are split at every ';', even inside quotes. The framework's connection-string
            ' parser keeps a quoted value whole, including any ';' inside it.
            For Each tPart In tConnection_string.Split(";"c)
                Dim tEquals = tPart.IndexOf("="c)
                If tEquals < 0 Then Continue For
                Dim tKey = tPart.Substring(0, tEquals).Trim()
                For Each tWanted In tKeys
                    If String.Equals(tKey, tWanted, StringComparison.OrdinalIgnoreCase) Then Return tPart.Substring(tEquals + 1).Trim().Trim(""""c, "'"c)
                Next
            Next
            Return ""
        End Function

        ''' <summary>
        ''' A Windows-style path as SQLite's native code needs it on Linux: a drive letter dropped,
        ''' backslashes turned into '/', and each part's letter case taken from the disk when only a
        ''' case-blind match exists (what MONO_IOMAP=all does for the managed file calls).
        ''' </summary>
        Friend Shared Function Unix_path(ByVal tPath As String) As String
            Dim tResult = If(tPath, "").Trim()
            If Path.DirectorySeparatorChar <> "/"c Then Return tResult
            If tResult.Length >= 2 AndAlso tResult(1) = ":"c AndAlso Char.IsLetter(tResult(0)) Then tResult = tResult.Substring(2)
            tResult = tResult.Replace("\"c, "/"c)

            Dim tAbsolute = tResult.StartsWith("/", StringComparison.Ordinal)
            Dim tParts = tResult.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim tFolder = If(tAbsolute, "/", ".")
            Dim tBuilt As New StringBuilder(If(tAbsolute, "/", ""))
            For i = 0 To tParts.Length - 1
                Dim tName = tParts(i)
                If tName <> "." AndAlso tName <> ".." AndAlso Directory.Exists(tFolder) Then
                    Dim tMatch As String = Nothing
                    Try
                        For Each tEntry In Directory.GetFileSystemEntries(tFolder)
                            Dim tEntry_name = Path.GetFileName(tEntry)
                            If tEntry_name = tName Then
                                tMatch = tEntry_name
                                Exit For
                            End If
                            If tMatch Is Nothing AndAlso String.Equals(tEntry_name, tName, StringComparison.OrdinalIgnoreCase) Then tMatch = tEntry_name
                        Next
                    Catch ex As IOException
                    Catch ex As UnauthorizedAccessException
                    End Try
                    If tMatch IsNot Nothing Then tName = tMatch
                End If
                If i > 0 Then tBuilt.Append("/"c)
                tBuilt.Append(tName)
                tFolder = Path.Combine(tFolder, tName)
            Next
            Return tBuilt.ToString()
        End Function

#End Region

#Region "Dates and values"

        ''' <summary>
        ''' Reads a date as Jet reads date text: the stored form yyyy-MM-dd HH:mm:ss (or with / or .)
        ''' first, then the current culture, then the invariant (US) form. A time alone lands on
        ''' 1899-12-30.
        ''' </summary>
        Friend Shared Function Parse_date(ByVal tText As String, ByRef tDate As DateTime) As Boolean
            Dim tValue = If(tText, "").Trim()
            If tValue = "" Then Return False
            If DateTime.TryParseExact(tValue, Iso_formats, Invariant, DateTimeStyles.AllowWhiteSpaces, tDate) Then Return True
            If Time_only.IsMatch(tValue) Then
                Dim tTime As DateTime
                If DateTime.TryParse(tValue, CultureInfo.CurrentCulture, DateTimeStyles.NoCurrentDateDefault, tTime) OrElse
                   DateTime.TryParse(tValue, Invariant, DateTimeStyles.NoCurrentDateDefault, tTime) Then
                    tDate = Day_zero.Add(tTime.TimeOfDay)
                    Return True
                End If
                Return False
            End If
            If DateTime.TryParse(tValue, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, tDate) Then Return True
            Return DateTime.TryParse(tValue, Invariant, DateTimeStyles.AllowWhiteSpaces, tDate)
        End Function

        Friend Shared Function Stored_date(ByVal tDate As DateTime) As String
            Return tDate.ToString(Stored_date_format, Invariant)
        End Function

        Private Shared Function Sql_literal(ByVal tText As String) As String
            Return "'" & tText.Replace("'", "''") & "'"
        End Function

        Private Shared Function Unquote(ByVal tLiteral As String) As String
            If tLiteral.Length >= 2 AndAlso tLiteral.StartsWith("'", StringComparison.Ordinal) AndAlso tLiteral.EndsWith("'", StringComparison.Ordinal) Then
                Return tLiteral.Substring(1, tLiteral.Length - 2).Replace("''", "'")
            End If
            Return tLiteral
        End Function

        Private Shared Function Unbracket(ByVal tName As String) As String
            If tName.StartsWith("[", StringComparison.Ordinal) AndAlso tName.EndsWith("]", StringComparison.Ordinal) AndAlso tName.Length >= 2 Then Return tName.Substring(1, tName.Length - 2)
            Return tName
        End Function

        ''' <summary>The value as it is stored: dates as text, Booleans as -1/0.</summary>
        Friend Shared Function To_storage(ByVal tValue As Object, ByVal tKind As Kind) As Object
            If tValue Is Nothing OrElse TypeOf tValue Is DBNull Then Return DBNull.Value
            If TypeOf tValue Is DateTime Then Return Stored_date(DirectCast(tValue, DateTime))
            If TypeOf tValue Is TimeSpan Then Return Stored_date(Day_zero.Add(DirectCast(tValue, TimeSpan)))
            If TypeOf tValue Is Boolean Then Return If(DirectCast(tValue, Boolean), -1, 0)
            ' A Decimal is stored as a Double, so it keeps only about 15 to 17 significant digits.
            ' Jet's Currency and Decimal columns store such values exactly.
            If TypeOf tValue Is Decimal Then Return Convert.ToDouble(tValue, Invariant)
            If TypeOf tValue Is Char Then Return tValue.ToString()
            If TypeOf tValue Is [Enum] Then Return Convert.ToInt64(tValue, Invariant)
            If TypeOf tValue Is String AndAlso tKind = Kind.Date_time Then
                Dim tDate As DateTime
                If Parse_date(DirectCast(tValue, String), tDate) Then Return Stored_date(tDate)
            End If
            Return tValue
        End Function

        ''' <summary>The kind of a declared SQL type (Jet or SQLite word).</summary>
        Friend Shared Function Kind_of(ByVal tDeclared As String) As Kind
            Dim tWord = Regex.Match(If(tDeclared, ""), "^\s*([A-Za-z_]+)").Groups(1).Value.ToUpperInvariant()
            Select Case tWord
                Case "DATE", "DATETIME", "TIME", "TIMESTAMP", "SMALLDATETIME", "DATETIME2"
                    Return Kind.Date_time
                Case "BIT", "YESNO", "LOGICAL", "BOOLEAN", "BOOL"
                    Return Kind.Bit
                Case "BYTE", "TINYINT"
                    Return Kind.Byte_
                Case "SHORT", "SMALLINT", "INT2"
                    Return Kind.Int16_
                Case "INTEGER", "INT", "LONG", "INT4", "AUTOINCREMENT", "COUNTER", "IDENTITY"
                    Return Kind.Int32_
                Case "BIGINT", "INT8"
                    Return Kind.Int64_
                Case "SINGLE", "REAL", "FLOAT4"
                    Return Kind.Single_
                Case "DOUBLE", "FLOAT", "FLOAT8", "NUMBER"
                    Return Kind.Double_
                Case "CURRENCY", "MONEY", "DECIMAL", "NUMERIC"
                    Return Kind.Decimal_
                Case "TEXT", "MEMO", "CHAR", "VARCHAR", "NVARCHAR", "NCHAR", "STRING", "LONGTEXT", "NOTE", "NTEXT", "CLOB", "CHARACTER"
                    Return Kind.Text
            End Select
            Return Kind.None
        End Function

        Private Shared Function Net_type(ByVal tKind As Kind) As Type
            Select Case tKind
                Case Kind.Date_time : Return GetType(DateTime)
                Case Kind.Bit : Return GetType(Boolean)
                Case Kind.Byte_ : Return GetType(Byte)
                Case Kind.Int16_ : Return GetType(Short)
                Case Kind.Int32_ : Return GetType(Integer)
                Case Kind.Int64_ : Return GetType(Long)
                Case Kind.Single_ : Return GetType(Single)
                Case Kind.Double_ : Return GetType(Double)
                Case Kind.Decimal_ : Return GetType(Decimal)
                Case Kind.Text : Return GetType(String)
            End Select
            Return Nothing
        End Function

        ''' <summary>A stored value as tKind; throws when it does not fit (the column then stays Object).</summary>
        Private Shared Function From_storage(ByVal tRaw As Object, ByVal tKind As Kind) As Object
            If TypeOf tRaw Is DBNull Then Return tRaw
            Select Case tKind
                Case Kind.Date_time
                    If TypeOf tRaw Is DateTime Then Return tRaw
                    If TypeOf tRaw Is String Then
                        Dim tDate As DateTime
                        If Parse_date(DirectCast(tRaw, String), tDate) Then Return tDate
                        Return DBNull.Value
                    End If
                    Return DateTime.FromOADate(Convert.ToDouble(tRaw, Invariant))
                Case Kind.Bit
                    If TypeOf tRaw Is Boolean Then Return tRaw
                    If TypeOf tRaw Is String Then
                        Select Case DirectCast(tRaw, String).Trim().ToUpperInvariant()
                            Case "TRUE", "YES", "ON" : Return True
                            Case "FALSE", "NO", "OFF" : Return False
                        End Select
                    End If
                    Return Convert.ToDouble(tRaw, Invariant) <> 0
                Case Kind.Byte_ : Return Convert.ToByte(tRaw, Invariant)
                Case Kind.Int16_ : Return Convert.ToInt16(tRaw, Invariant)
                Case Kind.Int32_ : Return Convert.ToInt32(tRaw, Invariant)
                Case Kind.Int64_ : Return Convert.ToInt64(tRaw, Invariant)
                Case Kind.Single_ : Return Convert.ToSingle(tRaw, Invariant)
                Case Kind.Double_ : Return Convert.ToDouble(tRaw, Invariant)
                Case Kind.Decimal_ : Return Convert.ToDecimal(tRaw, Invariant)
                Case Kind.Text
                    If TypeOf tRaw Is DateTime Then Return Stored_date(DirectCast(tRaw, DateTime))
                    If TypeOf tRaw Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(tRaw, Byte()))
                    Return Convert.ToString(tRaw, Invariant)
            End Select
            Return tRaw
        End Function

        ''' <summary>The kind for a result column without a declared type, from the values it holds.</summary>
        Private Shared Function Kind_from_values(ByVal tRows As List(Of Object()), ByVal tColumn As Integer) As Kind
            Dim tResult = Kind.None
            For Each tRow In tRows
                Dim tValue = tRow(tColumn)
                Dim tThis As Kind
                If TypeOf tValue Is DBNull Then
                    Continue For
                ElseIf TypeOf tValue Is Long OrElse TypeOf tValue Is Integer OrElse TypeOf tValue Is Short OrElse TypeOf tValue Is Byte Then
                    Dim tNumber = Convert.ToInt64(tValue, Invariant)
                    tThis = If(tNumber >= Integer.MinValue AndAlso tNumber <= Integer.MaxValue, Kind.Int32_, Kind.Int64_)
                ElseIf TypeOf tValue Is Double OrElse TypeOf tValue Is Single OrElse TypeOf tValue Is Decimal Then
                    tThis = Kind.Double_
                ElseIf TypeOf tValue Is String Then
                    tThis = Kind.Text
                ElseIf TypeOf tValue Is DateTime Then
                    tThis = Kind.Date_time
                ElseIf TypeOf tValue Is Boolean Then
                    tThis = Kind.Bit
                Else
                    Return Kind.None
                End If
                If tResult = Kind.None OrElse tResult = tThis Then
                    tResult = tThis
                ElseIf (tResult = Kind.Int32_ OrElse tResult = Kind.Int64_) AndAlso (tThis = Kind.Int32_ OrElse tThis = Kind.Int64_) Then
                    tResult = Kind.Int64_
                ElseIf (tResult = Kind.Int32_ OrElse tResult = Kind.Int64_ OrElse tResult = Kind.Double_) AndAlso (tThis = Kind.Int32_ OrElse tThis = Kind.Int64_ OrElse tThis = Kind.Double_) Then
                    tResult = Kind.Double_
                Else
                    Return Kind.None
                End If
            Next
            Return tResult
        End Function

#End Region

#Region "Translation"

        Friend Enum Tk
            Space
            Word
            Number
            Str
            Ident
            Param
            Sym
        End Enum

        Friend NotInheritable Class Token
            Friend Kind As Tk
            Friend Text As String

            Friend Sub New(ByVal tKind As Tk, ByVal tText As String)
                Kind = tKind
                Text = tText
            End Sub
        End Class

        ''' <summary>One statement ready for SQLite, with what is known of its table.</summary>
        Friend NotInheritable Class Prepared
            Friend Sql As String = ""
            Friend Verb As String = ""
            Friend Table As String = ""
            ''' <summary>Column name → declared type, for the table the statement names.</summary>
            Friend Columns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            ''' <summary>For each ? in order, the kind of column it is compared with or stored in.</summary>
            Friend Param_kinds As New List(Of Kind)

            Friend Function Column_kind(ByVal tName As String) As Kind
                Dim tDeclared As String = Nothing
                If Columns.TryGetValue(tName, tDeclared) Then Return Kind_of(tDeclared)
                Return Kind.None
            End Function
        End Class

        Friend Shared Function Tokenise(ByVal tSql As String) As List(Of Token)
            Dim tList As New List(Of Token)
            Dim i = 0
            Dim n = tSql.Length
            While i < n
                Dim c = tSql(i)
                Dim j = i + 1
                If Char.IsWhiteSpace(c) Then
                    While j < n AndAlso Char.IsWhiteSpace(tSql(j))
                        j += 1
                    End While
                    tList.Add(New Token(Tk.Space, tSql.Substring(i, j - i)))
                ElseIf c = "'"c Then
                    Do
                        While j < n AndAlso tSql(j) <> "'"c
                            j += 1
                        End While
                        If j + 1 < n AndAlso tSql(j + 1) = "'"c Then
                            j += 2
                        Else
                            j = Math.Min(j + 1, n)
                            Exit Do
                        End If
                    Loop
                    tList.Add(New Token(Tk.Str, tSql.Substring(i, j - i)))
                ElseIf c = """"c Then
                    ' Jet reads "text" as a string, SQLite as a name.
                    Dim tText As New StringBuilder
                    Do
                        While j < n AndAlso tSql(j) <> """"c
                            tText.Append(tSql(j))
                            j += 1
                        End While
                        If j + 1 < n AndAlso tSql(j + 1) = """"c Then
                            tText.Append(""""c)
                            j += 2
                        Else
                            j = Math.Min(j + 1, n)
                            Exit Do
                        End If
                    Loop
                    tList.Add(New Token(Tk.Str, Sql_literal(tText.ToString())))
                ElseIf c = "["c Then
                    While j < n AndAlso tSql(j) <> "]"c
                        j += 1
                    End While
                    j = Math.Min(j + 1, n)
                    tList.Add(New Token(Tk.Ident, "[" & tSql.Substring(i + 1, Math.Max(0, j - i - 2)) & "]"))
                ElseIf c = "#"c AndAlso Date_literal_end(tSql, i) > 0 Then
                    j = Date_literal_end(tSql, i) + 1
                    Dim tText = tSql.Substring(i + 1, j - i - 2)
                    Dim tDate As DateTime
                    ' Parse_date tries the current culture before the US form, so under a
                    ' day-first culture #03/04/2020# is read as 3 April. Jet reads a #…# literal
                    ' in the US month/day/year order whatever the regional settings are, which
                    ' gives 4 March.
                    If Parse_date(tText, tDate) Then tText = Stored_date(tDate)
                    tList.Add(New Token(Tk.Str, Sql_literal(tText)))
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While j < n AndAlso (Char.IsLetterOrDigit(tSql(j)) OrElse tSql(j) = "_"c OrElse tSql(j) = "$"c)
                        j += 1
                    End While
                    tList.Add(New Token(Tk.Word, tSql.Substring(i, j - i)))
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso j < n AndAlso Char.IsDigit(tSql(j))) Then
                    While j < n AndAlso (Char.IsDigit(tSql(j)) OrElse tSql(j) = "."c)
                        j += 1
                    End While
                    tList.Add(New Token(Tk.Number, tSql.Substring(i, j - i)))
                ElseIf c = "?"c Then
                    tList.Add(New Token(Tk.Param, "?"))
                Else
                    If j < n Then
                        Dim tPair = tSql.Substring(i, 2)
                        If tPair = "<>" OrElse tPair = "<=" OrElse tPair = ">=" OrElse tPair = "!=" OrElse tPair = "||" Then j += 1
                    End If
                    tList.Add(New Token(Tk.Sym, tSql.Substring(i, j - i)))
                End If
                i = j
            End While
            Return tList
        End Function

        ''' <summary>Index of the # closing a date literal that starts at tStart, or -1.</summary>
        Private Shared Function Date_literal_end(ByVal tSql As String, ByVal tStart As Integer) As Integer
            Dim tEnd = tSql.IndexOf("#"c, tStart + 1)
            If tEnd < 0 OrElse tEnd - tStart > 40 Then Return -1
            Dim tText = tSql.Substring(tStart + 1, tEnd - tStart - 1)
            If Not Regex.IsMatch(tText, "^[0-9A-Za-z/\-.:, ]+$") OrElse Not Regex.IsMatch(tText, "\d") Then Return -1
            Return tEnd
        End Function

        Private Shared Function Next_sig(ByVal t As List(Of Token), ByVal tFrom As Integer) As Integer
            For i = tFrom + 1 To t.Count - 1
                If t(i).Kind <> Tk.Space Then Return i
            Next
            Return -1
        End Function

        Private Shared Function Previous_sig(ByVal t As List(Of Token), ByVal tFrom As Integer) As Integer
            For i = tFrom - 1 To 0 Step -1
                If t(i).Kind <> Tk.Space Then Return i
            Next
            Return -1
        End Function

        Private Shared Function Is_word(ByVal t As List(Of Token), ByVal i As Integer, ByVal tWord As String) As Boolean
            Return i >= 0 AndAlso i < t.Count AndAlso t(i).Kind = Tk.Word AndAlso String.Equals(t(i).Text, tWord, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Is_sym(ByVal t As List(Of Token), ByVal i As Integer, ByVal tSym As String) As Boolean
            Return i >= 0 AndAlso i < t.Count AndAlso t(i).Kind = Tk.Sym AndAlso t(i).Text = tSym
        End Function

        Private Shared Function Is_name(ByVal t As List(Of Token), ByVal i As Integer) As Boolean
            Return i >= 0 AndAlso i < t.Count AndAlso (t(i).Kind = Tk.Word OrElse t(i).Kind = Tk.Ident)
        End Function

        ''' <summary>Index of the ) matching the ( at tOpen, or the last index.</summary>
        Private Shared Function Matching_paren(ByVal t As List(Of Token), ByVal tOpen As Integer) As Integer
            Dim tDepth = 0
            For i = tOpen To t.Count - 1
                If Is_sym(t, i, "(") Then tDepth += 1
                If Is_sym(t, i, ")") Then
                    tDepth -= 1
                    If tDepth = 0 Then Return i
                End If
            Next
            Return t.Count - 1
        End Function

        ''' <summary>The ranges (first, last) between the commas at depth 0 of t(tFirst..tLast).</summary>
        Private Shared Function Split_commas(ByVal t As List(Of Token), ByVal tFirst As Integer, ByVal tLast As Integer) As List(Of Integer())
            Dim tRanges As New List(Of Integer())
            Dim tDepth = 0
            Dim tStart = tFirst
            For i = tFirst To tLast
                If Is_sym(t, i, "(") Then tDepth += 1
                If Is_sym(t, i, ")") Then tDepth -= 1
                If tDepth = 0 AndAlso Is_sym(t, i, ",") Then
                    tRanges.Add(New Integer() {tStart, i - 1})
                    tStart = i + 1
                End If
            Next
            If tLast >= tFirst Then tRanges.Add(New Integer() {tStart, tLast})
            Return tRanges
        End Function

        ''' <summary>The indexes of the non-space tokens in t(tFirst..tLast).</summary>
        Private Shared Function Sig_in(ByVal t As List(Of Token), ByVal tFirst As Integer, ByVal tLast As Integer) As List(Of Integer)
            Dim tResult As New List(Of Integer)
            For i = tFirst To tLast
                If t(i).Kind <> Tk.Space Then tResult.Add(i)
            Next
            Return tResult
        End Function

        ''' <summary>Index of the first tWord at bracket depth 0 after tFrom, or -1.</summary>
        Private Shared Function Find_word(ByVal t As List(Of Token), ByVal tFrom As Integer, ByVal tWord As String) As Integer
            Dim tDepth = 0
            For i = tFrom + 1 To t.Count - 1
                If Is_sym(t, i, "(") Then tDepth += 1
                If Is_sym(t, i, ")") Then tDepth -= 1
                If tDepth = 0 AndAlso Is_word(t, i, tWord) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>The Jet statement in SQLite's words; see the class remarks.</summary>
        Friend Shared Function Translate(ByVal tJet_sql As String, ByVal tConnection As SqliteConnection) As Prepared
            Dim tPrep As New Prepared
            Dim t = Tokenise(If(tJet_sql, ""))
            Dim tFirst = Next_sig(t, -1)
            If tFirst < 0 Then
                tPrep.Sql = If(tJet_sql, "")
                Return tPrep
            End If
            tPrep.Verb = t(tFirst).Text.ToUpperInvariant()

            ' Words and operators.
            For i = 0 To t.Count - 1
                ' Only TRUE, FALSE, Chr/Chr$ and & are rewritten in this loop. Jet functions with
                ' no SQLite counterpart, such as Nz, reach SQLite unchanged and fail with "no such
                ' function". LIKE patterns also keep Jet's * and ? wildcards, which SQLite's LIKE
                ' reads as plain characters, where Jet reads them as any run of characters and any
                ' one character.
                Dim k = t(i)
                If k.Kind = Tk.Word Then
                    Select Case k.Text.ToUpperInvariant()
                        Case "TRUE"
                            k.Kind = Tk.Number : k.Text = "-1"
                        Case "FALSE"
                            k.Kind = Tk.Number : k.Text = "0"
                        Case "CHR", "CHR$"
                            If Is_sym(t, Next_sig(t, i), "(") Then k.Text = "char"
                    End Select
                ElseIf k.Kind = Tk.Sym AndAlso k.Text = "&" Then
                    k.Text = "||"
                End If
            Next

            Translate_format(t)

            ' SELECT TOP n … → SELECT … LIMIT n.
            Dim tLimit As String = Nothing
            If tPrep.Verb = "SELECT" Then
                Dim k = Next_sig(t, tFirst)
                Dim tCount = Next_sig(t, k)
                ' Only the number after TOP is checked. In Jet, TOP n PERCENT returns that share
                ' of the rows. Here n becomes a plain LIMIT on the row count, and the word PERCENT
                ' is left in the SQL that SQLite receives.
                If Is_word(t, k, "TOP") AndAlso tCount >= 0 AndAlso t(tCount).Kind = Tk.Number Then
                    tLimit = t(tCount).Text
                    t.RemoveRange(k, tCount - k + 1)
                    If k < t.Count AndAlso t(k).Kind = Tk.Space Then t.RemoveAt(k)
                End If
            End If

            ' The table the statement is about.
            Dim tTable_at = -1
            Select Case tPrep.Verb
                Case "INSERT" : tTable_at = Next_sig(t, Find_word(t, tFirst, "INTO"))
                Case "UPDATE" : tTable_at = Next_sig(t, tFirst)
                Case "DELETE", "SELECT"
                    Dim tFrom = Find_word(t, tFirst, "FROM")
                    If tFrom >= 0 Then tTable_at = Next_sig(t, tFrom)
                Case "CREATE", "ALTER", "DROP"
                    If Is_word(t, Next_sig(t, tFirst), "TABLE") Then tTable_at = Next_sig(t, Next_sig(t, tFirst))
            End Select
            If Is_name(t, tTable_at) Then
                ' owner.table → table
                While Is_sym(t, Next_sig(t, tTable_at), ".") AndAlso Is_name(t, Next_sig(t, Next_sig(t, tTable_at)))
                    tTable_at = Next_sig(t, Next_sig(t, tTable_at))
                End While
                tPrep.Table = Unbracket(t(tTable_at).Text)
            Else
                tTable_at = -1
            End If

            If tPrep.Verb = "CREATE" AndAlso tTable_at >= 0 Then
                Translate_create(t, tTable_at)
            ElseIf tPrep.Verb = "ALTER" AndAlso tTable_at >= 0 Then
                Translate_alter(t, tTable_at)
            ElseIf tTable_at >= 0 AndAlso tConnection IsNot Nothing Then
                Read_columns(tConnection, tPrep)
            End If

            ' The ? marks, then dates compared with or stored in Date/Time columns.
            Dim tParam_number As New Dictionary(Of Integer, Integer)
            For i = 0 To t.Count - 1
                If t(i).Kind = Tk.Param Then
                    tParam_number(i) = tPrep.Param_kinds.Count
                    tPrep.Param_kinds.Add(Kind.None)
                End If
            Next
            If tPrep.Columns.Count > 0 Then
                For i = 0 To t.Count - 1
                    If Not Is_name(t, i) OrElse Is_sym(t, Next_sig(t, i), ".") Then Continue For
                    Dim tOperator = Next_sig(t, i)
                    If tOperator < 0 OrElse t(tOperator).Kind <> Tk.Sym OrElse Array.IndexOf(Comparisons, t(tOperator).Text) < 0 Then Continue For
                    Apply_kind(t, Next_sig(t, tOperator), tPrep.Column_kind(Unbracket(t(i).Text)), tPrep, tParam_number)
                Next
                If tPrep.Verb = "INSERT" AndAlso tTable_at >= 0 AndAlso Is_sym(t, Next_sig(t, tTable_at), "(") Then
                    Dim tOpen = Next_sig(t, tTable_at)
                    Dim tClose = Matching_paren(t, tOpen)
                    Dim tValues = Next_sig(t, tClose)
                    If Is_word(t, tValues, "VALUES") AndAlso Is_sym(t, Next_sig(t, tValues), "(") Then
                        Dim tNames = Split_commas(t, tOpen + 1, tClose - 1)
                        Dim tValue_open = Next_sig(t, tValues)
                        Dim tItems = Split_commas(t, tValue_open + 1, Matching_paren(t, tValue_open) - 1)
                        For c = 0 To Math.Min(tNames.Count, tItems.Count) - 1
                            Dim tName = Sig_in(t, tNames(c)(0), tNames(c)(1))
                            Dim tItem = Sig_in(t, tItems(c)(0), tItems(c)(1))
                            If tName.Count = 1 AndAlso tItem.Count = 1 Then Apply_kind(t, tItem(0), tPrep.Column_kind(Unbracket(t(tName(0)).Text)), tPrep, tParam_number)
                        Next
                    End If
                End If
            End If
            For Each tEntry In tParam_number
                t(tEntry.Key).Text = "@p" & (tEntry.Value + 1).ToString(Invariant)
            Next

            If tLimit IsNot Nothing Then
                While t.Count > 0 AndAlso (t(t.Count - 1).Kind = Tk.Space OrElse Is_sym(t, t.Count - 1, ";"))
                    t.RemoveAt(t.Count - 1)
                End While
                t.Add(New Token(Tk.Space, " "))
                t.Add(New Token(Tk.Word, "LIMIT"))
                t.Add(New Token(Tk.Space, " "))
                t.Add(New Token(Tk.Number, tLimit))
            End If

            Dim tText As New StringBuilder
            For Each k In t
                tText.Append(k.Text)
            Next
            tPrep.Sql = tText.ToString()
            Return tPrep
        End Function

        ''' <summary>A text literal or ? at tAt, going to a column of tKind, is stored as that kind wants.</summary>
        Private Shared Sub Apply_kind(ByVal t As List(Of Token), ByVal tAt As Integer, ByVal tKind As Kind, ByVal tPrep As Prepared, ByVal tParam_number As Dictionary(Of Integer, Integer))
            If tAt < 0 OrElse tKind = Kind.None Then Return
            If t(tAt).Kind = Tk.Param Then
                tPrep.Param_kinds(tParam_number(tAt)) = tKind
            ElseIf t(tAt).Kind = Tk.Str AndAlso tKind = Kind.Date_time Then
                Dim tDate As DateTime
                If Parse_date(Unquote(t(tAt).Text), tDate) Then t(tAt).Text = Sql_literal(Stored_date(tDate))
            End If
        End Sub

        ''' <summary>Format(x, "fmt"): a date literal becomes its stored text, anything else strftime.</summary>
        Private Shared Sub Translate_format(ByVal t As List(Of Token))
            Dim i = 0
            While i < t.Count
                Dim tOpen = Next_sig(t, i)
                If Is_word(t, i, "Format") AndAlso Is_sym(t, tOpen, "(") Then
                    Dim tClose = Matching_paren(t, tOpen)
                    Dim tArgs = Split_commas(t, tOpen + 1, tClose - 1)
                    If tArgs.Count = 2 Then
                        Dim tValue = Sig_in(t, tArgs(0)(0), tArgs(0)(1))
                        Dim tFormat_at = Sig_in(t, tArgs(1)(0), tArgs(1)(1))
                        Dim tFormat = If(tFormat_at.Count = 1 AndAlso t(tFormat_at(0)).Kind = Tk.Str, Unquote(t(tFormat_at(0)).Text), "")
                        Dim tDate As DateTime
                        Dim tNew As New List(Of Token)
                        If tValue.Count = 1 AndAlso t(tValue(0)).Kind = Tk.Str AndAlso Parse_date(Unquote(t(tValue(0)).Text), tDate) Then
                            If Not Regex.IsMatch(tFormat, "[hHnNsS]") Then tDate = tDate.Date
                            tNew.Add(New Token(Tk.Str, Sql_literal(Stored_date(tDate))))
                        Else
                            ' Only yyyy, yy, mm, dd, hh, nn and ss are mapped. Other Format codes
                            ' that Jet understands, such as mmm for a month name or a single d or
                            ' m, pass into the strftime pattern unchanged. A run such as mmmm is
                            ' taken as mm twice, giving %m%m.
                            Dim tStrftime = Regex.Replace(tFormat, "yyyy|yy|mm|dd|hh|nn|ss", Function(m) Strftime_code(m.Value), RegexOptions.IgnoreCase)
                            tNew.Add(New Token(Tk.Word, "strftime"))
                            tNew.Add(New Token(Tk.Sym, "("))
                            tNew.Add(New Token(Tk.Str, Sql_literal(tStrftime)))
                            tNew.Add(New Token(Tk.Sym, ","))
                            For k = tArgs(0)(0) To tArgs(0)(1)
                                tNew.Add(t(k))
                            Next
                            tNew.Add(New Token(Tk.Sym, ")"))
                        End If
                        t.RemoveRange(i, tClose - i + 1)
                        t.InsertRange(i, tNew)
                    End If
                End If
                i += 1
            End While
        End Sub

        Private Shared Function Strftime_code(ByVal tPart As String) As String
            Select Case tPart.ToLowerInvariant()
                Case "yyyy" : Return "%Y"
                Case "yy" : Return "%y"
                Case "mm" : Return "%m"
                Case "dd" : Return "%d"
                Case "hh" : Return "%H"
                Case "nn" : Return "%M"
                Case "ss" : Return "%S"
            End Select
            Return tPart
        End Function

        ''' <summary>CREATE TABLE t (defs): each column definition in SQLite's words.</summary>
        Private Shared Sub Translate_create(ByVal t As List(Of Token), ByVal tTable_at As Integer)
            Dim tOpen = Next_sig(t, tTable_at)
            If Not Is_sym(t, tOpen, "(") Then Return
            Dim tClose = Matching_paren(t, tOpen)
            Dim tDefinitions = Split_commas(t, tOpen + 1, tClose - 1)
            Dim tHas_key = False
            For Each tRange In tDefinitions
                For k = tRange(0) To tRange(1)
                    If Is_word(t, k, "PRIMARY") Then tHas_key = True
                Next
            Next
            Dim tNew As New List(Of Token)
            For d = 0 To tDefinitions.Count - 1
                If d > 0 Then tNew.Add(New Token(Tk.Sym, ","))
                tNew.AddRange(Column_definition(t.GetRange(tDefinitions(d)(0), tDefinitions(d)(1) - tDefinitions(d)(0) + 1), False, tHas_key))
            Next
            t.RemoveRange(tOpen + 1, tClose - tOpen - 1)
            t.InsertRange(tOpen + 1, tNew)
        End Sub

        ''' <summary>ALTER TABLE t ADD def: the definition in SQLite's words.</summary>
        Private Shared Sub Translate_alter(ByVal t As List(Of Token), ByVal tTable_at As Integer)
            Dim tAdd = Next_sig(t, tTable_at)
            If Not Is_word(t, tAdd, "ADD") Then Return
            Dim tStart = Next_sig(t, tAdd)
            If tStart < 0 Then Return
            Dim tEnd = t.Count - 1
            While tEnd > tStart AndAlso (t(tEnd).Kind = Tk.Space OrElse Is_sym(t, tEnd, ";"))
                tEnd -= 1
            End While
            Dim tNew = Column_definition(t.GetRange(tStart, tEnd - tStart + 1), True, True)
            t.RemoveRange(tStart, tEnd - tStart + 1)
            t.InsertRange(tStart, tNew)
        End Sub

        ''' <summary>
        ''' One column definition: Autoincrement as INTEGER, the rowid key, and COLLATE NOCASE on
        ''' text. tAlter: ALTER TABLE ADD cannot add a key or NOT NULL, so they go.
        ''' </summary>
        Private Shared Function Column_definition(ByVal d As List(Of Token), ByVal tAlter As Boolean, ByVal tTable_has_key As Boolean) As List(Of Token)
            Dim tName = Next_sig(d, -1)
            If tName < 0 OrElse Is_word(d, tName, "CONSTRAINT") OrElse Is_word(d, tName, "PRIMARY") OrElse Is_word(d, tName, "UNIQUE") OrElse Is_word(d, tName, "FOREIGN") Then Return d
            Dim tType = Next_sig(d, tName)
            If tType < 0 OrElse d(tType).Kind <> Tk.Word Then Return d
            Dim tType_end = tType
            If Is_sym(d, Next_sig(d, tType), "(") Then tType_end = Matching_paren(d, Next_sig(d, tType))
            Dim tType_text As New StringBuilder
            For k = tType To tType_end
                tType_text.Append(d(k).Text)
            Next

            Dim tWord = d(tType).Text.ToUpperInvariant()
            Dim tAuto = False
            Dim tNew_type As String = Nothing
            Select Case tWord
                Case "AUTOINCREMENT"
                    tNew_type = "INTEGER"
                    tAuto = True
            End Select
            If tNew_type Is Nothing Then tNew_type = tType_text.ToString()

            Dim tRest = d.GetRange(tType_end + 1, d.Count - tType_end - 1)
            Dim tResult = d.GetRange(0, tType)
            tResult.Add(New Token(Tk.Word, tNew_type))
            Dim tHas_collate = False
            For k = 0 To tRest.Count - 1
                If Is_word(tRest, k, "COLLATE") Then tHas_collate = True
            Next
            If Kind_of(tNew_type) = Kind.Text AndAlso Not tHas_collate Then
                tResult.Add(New Token(Tk.Space, " "))
                ' SQLite's NOCASE folds only the ASCII letters A to Z. Accented and other
                ' non-ASCII letters still compare by case here, while Jet compares them
                ' case-blind.
                tResult.Add(New Token(Tk.Word, "COLLATE NOCASE"))
            End If

            If tAlter Then
                ' Drop NOT NULL, PRIMARY KEY, AUTOINCREMENT.
                Dim k = 0
                While k < tRest.Count
                    If (Is_word(tRest, k, "NOT") AndAlso Is_word(tRest, Next_sig(tRest, k), "NULL")) OrElse (Is_word(tRest, k, "PRIMARY") AndAlso Is_word(tRest, Next_sig(tRest, k), "KEY")) Then
                        tRest.RemoveRange(k, Next_sig(tRest, k) - k + 1)
                    ElseIf Is_word(tRest, k, "AUTOINCREMENT") Then
                        tRest.RemoveAt(k)
                    Else
                        k += 1
                    End If
                End While
            ElseIf tAuto Then
                Dim tKey = -1
                For k = 0 To tRest.Count - 1
                    If Is_word(tRest, k, "KEY") AndAlso Is_word(tRest, Previous_sig(tRest, k), "PRIMARY") Then tKey = k
                Next
                If tKey >= 0 Then
                    tRest.InsertRange(tKey + 1, {New Token(Tk.Space, " "), New Token(Tk.Word, "AUTOINCREMENT")})
                ElseIf Not tTable_has_key Then
                    tRest.Add(New Token(Tk.Word, " PRIMARY KEY AUTOINCREMENT"))
                End If
            End If
            tResult.AddRange(tRest)
            Return tResult
        End Function

        ''' <summary>The declared types of tPrep.Table's columns (none when there is no such table).</summary>
        Private Shared Sub Read_columns(ByVal tConnection As SqliteConnection, ByVal tPrep As Prepared)
            Using tCommand = tConnection.CreateCommand()
                tCommand.CommandText = "PRAGMA table_info(" & Sql_literal(tPrep.Table) & ")"
                Using tReader = tCommand.ExecuteReader()
                    While tReader.Read()
                        tPrep.Columns(Convert.ToString(tReader.GetValue(1), Invariant)) = If(tReader.IsDBNull(2), "", Convert.ToString(tReader.GetValue(2), Invariant))
                    End While
                End Using
            End Using
        End Sub

#End Region

#Region "Running"

        ''' <summary>A result read in full: names, one type per column, rows of typed values.</summary>
        Friend NotInheritable Class Result
            Friend Names As New List(Of String)
            Friend Types As New List(Of Type)
            Friend Rows As New List(Of Object())
        End Class

        Private Shared Function Make_command(ByVal tConnection As SqliteConnection, ByVal tPrep As Prepared, ByVal tParameters As OleDbParameterCollection) As SqliteCommand
            If tPrep.Param_kinds.Count > If(tParameters Is Nothing, 0, tParameters.Count) Then
                Throw New OleDbException("No value given for one or more required parameters.", Nothing)
            End If
            Dim tCommand = tConnection.CreateCommand()
            tCommand.CommandText = tPrep.Sql
            For i = 0 To tPrep.Param_kinds.Count - 1
                tCommand.Parameters.Add(New SqliteParameter("@p" & (i + 1).ToString(Invariant), To_storage(tParameters(i).Value, tPrep.Param_kinds(i))))
            Next
            Return tCommand
        End Function

        ''' <summary>Runs a statement that returns no rows; the count of rows changed.</summary>
        Friend Shared Function Execute(ByVal tConnection As OleDbConnection, ByVal tJet_sql As String, ByVal tParameters As OleDbParameterCollection) As Integer
            Dim tPrep As Prepared = Nothing
            Try
                tPrep = Translate(tJet_sql, tConnection.Sqlite)
                Using tCommand = Make_command(tConnection.Sqlite, tPrep, tParameters)
                    Dim tChanged = tCommand.ExecuteNonQuery()
                    If tPrep.Verb = "CREATE" OrElse tPrep.Verb = "ALTER" OrElse tPrep.Verb = "DROP" Then Return 0
                    Return tChanged
                End Using
            Catch ex As SqliteException
                Throw Jet_error(ex, tPrep, tConnection.DataSource)
            End Try
        End Function

        ''' <summary>Runs a query and reads all its rows.</summary>
        Friend Shared Function Query(ByVal tConnection As OleDbConnection, ByVal tJet_sql As String, ByVal tParameters As OleDbParameterCollection) As Result
            Dim tPrep As Prepared = Nothing
            Try
                tPrep = Translate(tJet_sql, tConnection.Sqlite)
                Using tCommand = Make_command(tConnection.Sqlite, tPrep, tParameters)
                    Using tReader = tCommand.ExecuteReader()
                        Return Read_all(tReader, tPrep)
                    End Using
                End Using
            Catch ex As SqliteException
                Throw Jet_error(ex, tPrep, tConnection.DataSource)
            End Try
        End Function

        Private Shared Function Read_all(ByVal tReader As SqliteDataReader, ByVal tPrep As Prepared) As Result
            Dim tResult As New Result
            Dim n = tReader.FieldCount
            Dim tKinds(n - 1) As Kind
            For i = 0 To n - 1
                tResult.Names.Add(tReader.GetName(i))
                tKinds(i) = tPrep.Column_kind(tReader.GetName(i))
            Next
            While tReader.Read()
                Dim tRow(n - 1) As Object
                For i = 0 To n - 1
                    tRow(i) = Raw_value(tReader, i)
                Next
                tResult.Rows.Add(tRow)
            End While
            For i = 0 To n - 1
                Dim tKind = If(tKinds(i) = Kind.None, Kind_from_values(tResult.Rows, i), tKinds(i))
                Dim tType = Net_type(tKind)
                If tType Is Nothing Then
                    tType = GetType(Object)
                Else
                    Dim tConverted(tResult.Rows.Count - 1) As Object
                    Try
                        For r = 0 To tResult.Rows.Count - 1
                            tConverted(r) = From_storage(tResult.Rows(r)(i), tKind)
                        Next
                        For r = 0 To tResult.Rows.Count - 1
                            tResult.Rows(r)(i) = tConverted(r)
                        Next
                    Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is ArgumentException
                        ' A value that does not fit the declared type: the column keeps what is stored.
                        tType = GetType(Object)
                    End Try
                End If
                tResult.Types.Add(tType)
            Next
            Return tResult
        End Function

        ''' <summary>The stored value, without Mono.Data.Sqlite's conversion when that fails.</summary>
        Private Shared Function Raw_value(ByVal tReader As SqliteDataReader, ByVal i As Integer) As Object
            If tReader.IsDBNull(i) Then Return DBNull.Value
            Try
                Return tReader.GetValue(i)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Try
                    Return tReader.GetString(i)
                Catch ex2 As InvalidCastException
                    Return DBNull.Value
                End Try
            End Try
        End Function

        ''' <summary>Adds the rows to tTable (adding missing columns); the number of rows added.</summary>
        Friend Shared Function Fill_table(ByVal tTable As DataTable, ByVal tResult As Result) As Integer
            Dim tColumns(tResult.Names.Count - 1) As DataColumn
            Dim tUsed As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To tResult.Names.Count - 1
                Dim tName = tResult.Names(i)
                If String.IsNullOrEmpty(tName) Then tName = "Expr" & (1000 + i).ToString(Invariant)
                Dim tBase = tName
                Dim tSuffix = 1
                While tUsed.Contains(tName)
                    tName = tBase & tSuffix.ToString(Invariant)
                    tSuffix += 1
                End While
                tUsed.Add(tName)
                tColumns(i) = If(tTable.Columns.Contains(tName), tTable.Columns(tName), tTable.Columns.Add(tName, tResult.Types(i)))
            Next
            For Each tRow In tResult.Rows
                Dim tNew = tTable.NewRow()
                For i = 0 To tColumns.Length - 1
                    Dim tValue = tRow(i)
                    Dim tWanted = tColumns(i).DataType
                    If Not TypeOf tValue Is DBNull AndAlso tWanted IsNot GetType(Object) AndAlso tValue.GetType() IsNot tWanted Then
                        Try
                            tValue = Convert.ChangeType(tValue, tWanted, Invariant)
                        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                            ' A value that will not convert to the column's type becomes DBNull
                            ' here, and the fill goes on. The framework's DataAdapter raises its
                            ' FillError event instead and, when no handler tells it to continue,
                            ' throws.
                            tValue = DBNull.Value
                        End Try
                    End If
                    tNew(tColumns(i)) = tValue
                Next
                tTable.Rows.Add(tNew)
            Next
            Return tResult.Rows.Count
        End Function

        ''' <summary>SQLite's error in the words Jet uses, which Database_error_handler matches.</summary>
        Friend Shared Function Jet_error(ByVal ex As Exception, ByVal tPrep As Prepared, ByVal tSource As String) As OleDbException
            ' Mono's message is "<standard text>" & vbCrLf & "<SQLite's own message>".
            Dim tDetail = ex.Message
            Dim tBreak = tDetail.LastIndexOf(vbLf, StringComparison.Ordinal)
            If tBreak >= 0 Then tDetail = tDetail.Substring(tBreak + 1)
            tDetail = tDetail.Trim()
            Dim tTable = If(tPrep Is Nothing, "", tPrep.Table)
            Dim tVerb = If(tPrep Is Nothing, "", tPrep.Verb)
            Dim m As Match
            Dim tMessage As String

            m = Regex.Match(ex.Message, "no such table: (?:main\.)?(\S+)")
            If m.Success Then
                tMessage = "The Microsoft Jet database engine cannot find the input table or query '" & m.Groups(1).Value & "'.  Make sure it exists and that its name is spelled correctly."
                Return New OleDbException(tMessage, ex)
            End If
            m = Regex.Match(ex.Message, "table (\S+) has no column named (\S+)")
            If m.Success Then
                tMessage = "The INSERT INTO statement contains the following unknown field name: '" & m.Groups(2).Value & "'.  Make sure you have typed the name correctly, and try the operation again."
                Return New OleDbException(tMessage, ex)
            End If
            m = Regex.Match(ex.Message, "no such column: (\S+)")
            If m.Success Then
                tMessage = "There is no field named '" & m.Groups(1).Value & "' in table '" & tTable & "'."
                Return New OleDbException(tMessage, ex)
            End If
            m = Regex.Match(ex.Message, "duplicate column name: (\S+)")
            If m.Success Then Return New OleDbException("Field '" & m.Groups(1).Value & "' already exists in table '" & tTable & "'.", ex)
            m = Regex.Match(ex.Message, "(?:table|index) (\S+) already exists")
            If m.Success Then Return New OleDbException("Table '" & m.Groups(1).Value.Trim(""""c) & "' already exists.", ex)
            If ex.Message.Contains("database is locked") OrElse ex.Message.Contains("database table is locked") Then Return New OleDbException("Could not update; currently locked.", ex)
            If ex.Message.Contains("readonly database") Then Return New OleDbException("Operation must use an updateable query.", ex)
            If ex.Message.Contains("not a database") Then Return New OleDbException("Unrecognized database format '" & tSource & "'.", ex)
            If ex.Message.Contains("unable to open database file") Then Return New OleDbException("The Microsoft Jet database engine cannot open the file '" & tSource & "'.  It is already opened exclusively by another user, or you need permission to view its data.", ex)
            If Regex.IsMatch(ex.Message, "\d+ values for \d+ columns") Then Return New OleDbException("Number of query values and destination fields are not the same.", ex)
            If ex.Message.Contains("datatype mismatch") Then Return New OleDbException("Data type mismatch in criteria expression.", ex)
            m = Regex.Match(ex.Message, "no such function: (\S+)")
            If m.Success Then Return New OleDbException("Undefined function '" & m.Groups(1).Value & "' in expression.", ex)
            m = Regex.Match(ex.Message, "NOT NULL constraint failed: (\S+)")
            If m.Success Then Return New OleDbException("The field '" & m.Groups(1).Value & "' cannot contain a Null value because the Required property for this field is set to True.  Enter a value in this field.", ex)
            If ex.Message.Contains("UNIQUE constraint failed") Then Return New OleDbException("The changes you requested to the table were not successful because they would create duplicate values in the index, primary key, or relationship.  Change the data in the field or fields that contain duplicate data, remove the index, or redefine the index to permit duplicate entries and try again.", ex)
            If ex.Message.Contains("syntax error") OrElse ex.Message.Contains("incomplete input") Then
                Return New OleDbException("Syntax error in " & If(tVerb = "", "SQL", tVerb) & " statement. (SQLite: " & tDetail & ")", ex)
            End If
            Return New OleDbException("SQLite: " & tDetail, ex)
        End Function

#End Region

    End Class

End Namespace
