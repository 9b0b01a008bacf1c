' STAND-IN for Devart.Data.SQLite (Devart dotConnect for SQLite, a commercial library that cannot be
' had here). This is not the real library. It hands the work on to Mono.Data.Sqlite, with only the
' members that src/Database_SqLite.vb and src/Database_type.vb use. The SQL is passed on as written
' (the code already speaks SQLite); paths are made usable on Linux as in stubs/OleDb.vb.
Option Strict On
Option Explicit On

Imports System.Data.Common
Imports System.IO

Namespace Global.Devart.Data.SQLite

    ''' <summary>
    ''' A connection to a SQLite file. Connection string keys: Data Source (or DataSource) is the
    ''' file; New=True lets Open create a missing file (Devart's default is False); Version,
    ''' Compress, Password and the rest are accepted and ignored.
    ''' </summary>
    Public Class SQLiteConnection

        Private ReadOnly mConnection_string As String = ""
        Private mInner As Global.Mono.Data.Sqlite.SqliteConnection

        Public Sub New()
        End Sub

        ''' <summary>The adapter's own connection.</summary>
        Friend Sub New(ByVal connectionString As String)
            mConnection_string = If(connectionString, "")
        End Sub

        Public ReadOnly Property State As Global.System.Data.ConnectionState
            Get
                If mInner IsNot Nothing AndAlso mInner.State = Global.System.Data.ConnectionState.Open Then Return Global.System.Data.ConnectionState.Open
                Return Global.System.Data.ConnectionState.Closed
            End Get
        End Property

        ''' <summary>Makes an empty database file (an empty file is a valid SQLite database).</summary>
        Public Shared Sub CreateFile(ByVal databaseFileName As String)
            File.WriteAllBytes(Global.System.Data.OleDb.Jet_sqlite.Unix_path(databaseFileName), New Byte() {})
        End Sub

        Public Sub Open()
            If State = Global.System.Data.ConnectionState.Open Then Throw New InvalidOperationException("Connection is already open.")
            Dim tSource = Global.System.Data.OleDb.Jet_sqlite.Connection_value(mConnection_string, "Data Source", "DataSource")
            If tSource = "" Then Throw New InvalidOperationException("ConnectionString property has not been initialized.")
            Dim tPath = Global.System.Data.OleDb.Jet_sqlite.Unix_path(tSource)
            Dim tNew = Global.System.Data.OleDb.Jet_sqlite.Connection_value(mConnection_string, "New")
            If Not File.Exists(tPath) AndAlso Not String.Equals(tNew, "True", StringComparison.OrdinalIgnoreCase) Then
                Throw New SQLiteException("SQLite error" & vbCrLf & "unable to open database file '" & tSource & "'", Nothing)
            End If
            mInner = New Global.Mono.Data.Sqlite.SqliteConnection("Data Source=" & tPath & ";Version=3;")
            Try
                mInner.Open()
            Catch ex As Global.Mono.Data.Sqlite.SqliteException
                mInner.Dispose()
                mInner = Nothing
                Throw SQLiteException.From(ex)
            End Try
        End Sub

        Public Sub Close()
            If mInner IsNot Nothing Then
                mInner.Close()
                mInner.Dispose()
                mInner = Nothing
            End If
        End Sub

        Friend ReadOnly Property Inner As Global.Mono.Data.Sqlite.SqliteConnection
            Get
                Return mInner
            End Get
        End Property
    End Class

    Public Class SQLiteCommand

        Public Property Connection As SQLiteConnection
        Public Property CommandType As Global.System.Data.CommandType = Global.System.Data.CommandType.Text
        Public Property CommandText As String = ""

        ''' <summary>Runs the SQL as written on the open connection; the count of rows changed.</summary>
        Public Function ExecuteNonQuery() As Integer
            If Connection Is Nothing OrElse Connection.State <> Global.System.Data.ConnectionState.Open Then Throw New InvalidOperationException("Connection must be opened.")
            Try
                Using tCommand = Connection.Inner.CreateCommand()
                    tCommand.CommandText = CommandText
                    Return tCommand.ExecuteNonQuery()
                End Using
            Catch ex As Global.Mono.Data.Sqlite.SqliteException
                Throw SQLiteException.From(ex)
            End Try
        End Function
    End Class

    ''' <summary>Fills a DataSet through its own connection, made from the connection string.</summary>
    Public Class SQLiteDataAdapter
        Implements IDisposable

        Private ReadOnly mSelect_text As String
        Private ReadOnly mConnection As SQLiteConnection

        Public Sub New(ByVal selectCommandText As String, ByVal connectionString As String)
            mSelect_text = If(selectCommandText, "")
            mConnection = New SQLiteConnection(connectionString)
        End Sub

        Public Function Fill(ByVal dataSet As Global.System.Data.DataSet, ByVal srcTable As String) As Integer
            Dim tWas_closed = mConnection.State <> Global.System.Data.ConnectionState.Open
            If tWas_closed Then mConnection.Open()
            Try
                Using tAdapter As New Global.Mono.Data.Sqlite.SqliteDataAdapter(mSelect_text, mConnection.Inner)
                    Return tAdapter.Fill(dataSet, srcTable)
                End Using
            Catch ex As Global.Mono.Data.Sqlite.SqliteException
                Throw SQLiteException.From(ex)
            Finally
                If tWas_closed Then mConnection.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mConnection.Close()
        End Sub
    End Class

    ''' <summary>
    ''' A SQLite error. The text is "SQLite error", a line break, then SQLite's own message (e.g.
    ''' "no such table: X", "near "Y": syntax error"), which is what Database_SqLite.vb looks for.
    ''' </summary>
    <Serializable>
    Public Class SQLiteException
        Inherits DbException

        Friend Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub

        Friend Shared Function From(ByVal ex As Exception) As SQLiteException
            Dim tDetail = ex.Message
            Dim tBreak = tDetail.LastIndexOf(vbLf, StringComparison.Ordinal)
            If tBreak >= 0 Then tDetail = tDetail.Substring(tBreak + 1)
            Return New SQLiteException("SQLite error" & vbCrLf & tDetail.Trim(), ex)
        End Function
    End Class

End Namespace
