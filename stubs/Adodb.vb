' STAND-IN for the COM libraries ADODB (Microsoft ActiveX Data Objects), ADOX (Microsoft ADO Ext. for
' DDL and Security) and DAO (Microsoft DAO 3.6). These are not the real libraries. They work on the
' same database file through the System.Data.OleDb stand-in (stubs/OleDb.vb), so Jet SQL runs on the
' SQLite file. Only the members used in src/Database_adodb.vb, src/Database_adox.vb,
' src/Database_DAO.vb and src/Database_type.vb are here (plus DBEngine.OpenDatabase and
' Database.TableDefs, DAO's way to reach a TableDef).
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.OleDb

Namespace Global.ADODB

    Public Enum CursorLocationEnum
        adUseNone = 1
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenForwardOnly = 0
        adOpenKeyset = 1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockReadOnly = 1
        adLockPessimistic = 2
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum IsolationLevelEnum
        adXactUnspecified = -1
        adXactChaos = 16
        adXactBrowse = 256
        adXactReadUncommitted = 256
        adXactCursorStability = 4096
        adXactReadCommitted = 4096
        adXactRepeatableRead = 65536
        adXactIsolated = 1048576
        adXactSerializable = 1048576
    End Enum

    Public Enum ConnectModeEnum
        adModeUnknown = 0
        adModeRead = 1
        adModeWrite = 2
        adModeReadWrite = 3
        adModeShareDenyRead = 4
        adModeShareDenyWrite = 8
        adModeShareExclusive = 12
        adModeShareDenyNone = 16
    End Enum

    Public Enum SchemaEnum
        adSchemaColumns = 4
        adSchemaTables = 20
    End Enum

    ''' <summary>
    ''' An ADO connection, held as an OleDbConnection. Open takes a full connection string, or
    ''' "Data Source=…" with Provider set apart, or a bare file path.
    ''' </summary>
    Public Class Connection

        Private mConnection As OleDbConnection

        Public Property ConnectionString As String = ""
        Public Property Provider As String = "MSDASQL"
        Public Property ConnectionTimeout As Integer = 15
        Public Property IsolationLevel As IsolationLevelEnum = IsolationLevelEnum.adXactReadCommitted
        Public Property Mode As ConnectModeEnum = ConnectModeEnum.adModeUnknown

        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Dim tText = Me.ConnectionString
            If tText.IndexOf("="c) < 0 Then tText = "Data Source=" & tText
            If Jet_sqlite.Connection_value(tText, "Provider") = "" Then tText = "Provider=" & Provider.TrimEnd(";"c) & ";" & tText
            Close()
            mConnection = New OleDbConnection(tText)
            mConnection.Open()
        End Sub

        ''' <summary>adSchemaTables: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, TABLE_TYPE (TABLE, VIEW or SYSTEM TABLE).</summary>
        Public Function OpenSchema(ByVal Schema As SchemaEnum) As Recordset
            If Schema <> SchemaEnum.adSchemaTables Then Throw New NotSupportedException("OpenSchema: only adSchemaTables is in the stand-in.")
            Dim tRecordset As New Recordset
            tRecordset.Open_on(Me, "SELECT NULL AS TABLE_CATALOG, NULL AS TABLE_SCHEMA, name AS TABLE_NAME, " &
                               "CASE WHEN name LIKE 'sqlite!_%' ESCAPE '!' THEN 'SYSTEM TABLE' WHEN type = 'view' THEN 'VIEW' ELSE 'TABLE' END AS TABLE_TYPE " &
                               "FROM sqlite_master WHERE type IN ('table', 'view') ORDER BY name")
            Return tRecordset
        End Function

        Public ReadOnly Property State As Integer
            Get
                Return If(mConnection IsNot Nothing AndAlso mConnection.State = Global.System.Data.ConnectionState.Open, 1, 0)
            End Get
        End Property

        Public Sub Close()
            If mConnection IsNot Nothing Then
                mConnection.Close()
                mConnection = Nothing
            End If
        End Sub

        Friend ReadOnly Property Ole_connection As OleDbConnection
            Get
                If mConnection Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                Return mConnection
            End Get
        End Property
    End Class

    ''' <summary>Declared in Database_type.vb only; nothing uses its members.</summary>
    Public Class Command
    End Class

    ''' <summary>
    ''' Rows read in full on Open (Source is the SQL, ActiveConnection a Connection or a connection
    ''' string); EOF, MoveFirst, MoveNext and Fields walk them. Read only.
    ''' </summary>
    Public Class Recordset

        Private mTable As Global.System.Data.DataTable
        Private mRow As Integer

        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Public Property CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly
        Public Property LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly
        Public Property CacheSize As Integer = 1
        Public Property ActiveConnection As Object
        Public Property Source As Object

        Public Sub Open(Optional ByVal Source As Object = Nothing, Optional ByVal ActiveConnection As Object = Nothing, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1)
            If Source IsNot Nothing Then Me.Source = Source
            If ActiveConnection IsNot Nothing Then Me.ActiveConnection = ActiveConnection
            Dim tConnection = TryCast(Me.ActiveConnection, Connection)
            If tConnection Is Nothing Then
                Dim tText = TryCast(Me.ActiveConnection, String)
                If tText Is Nothing Then Throw New InvalidOperationException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.")
                tConnection = New Connection
                tConnection.Open(tText)
            End If
            Open_on(tConnection, Convert.ToString(Me.Source))
        End Sub

        Friend Sub Open_on(ByVal tConnection As Connection, ByVal tSql As String)
            Dim tTable As New Global.System.Data.DataTable("Recordset")
            Using tAdapter As New OleDbDataAdapter(tSql, tConnection.Ole_connection)
                tAdapter.Fill(tTable)
            End Using
            mTable = tTable
            mRow = 0
        End Sub

        Public Sub Close()
            mTable = Nothing
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return Rows.Count = 0 OrElse mRow >= Rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return Rows.Count = 0 OrElse mRow < 0
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public Sub MoveFirst()
            If Rows.Count = 0 Then Throw No_current_record()
            mRow = 0
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw No_current_record()
            mRow += 1
        End Sub

        ''' <summary>ADO's error 3021 (Err.Number 3021).</summary>
        Private Shared Function No_current_record() As Exception
            Return New Global.System.Runtime.InteropServices.COMException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.", &H800A0BCD)
        End Function

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Table, mRow)
            End Get
        End Property

        ''' <summary>rs("Name") is the field's value, as in VB6.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                Return Fields(Index).Value
            End Get
        End Property

        Private ReadOnly Property Table As Global.System.Data.DataTable
            Get
                If mTable Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                Return mTable
            End Get
        End Property

        Private ReadOnly Property Rows As Global.System.Data.DataRowCollection
            Get
                Return Table.Rows
            End Get
        End Property
    End Class

    Public Class Fields
        Implements IEnumerable

        Private ReadOnly mTable As Global.System.Data.DataTable
        Private ReadOnly mRow As Integer

        Friend Sub New(ByVal tTable As Global.System.Data.DataTable, ByVal tRow As Integer)
            mTable = tTable
            mRow = tRow
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mTable.Columns.Count
            End Get
        End Property

        ''' <summary>By position (Integer) or by name (String).</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Dim tColumn As Global.System.Data.DataColumn
                If TypeOf Index Is String Then
                    tColumn = mTable.Columns(DirectCast(Index, String))
                Else
                    Dim tPosition = Convert.ToInt32(Index)
                    tColumn = If(tPosition >= 0 AndAlso tPosition < mTable.Columns.Count, mTable.Columns(tPosition), Nothing)
                End If
                If tColumn Is Nothing Then Throw New Global.System.Runtime.InteropServices.COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.", &H800A0CC1)
                Return New Field(tColumn.ColumnName, If(mRow >= 0 AndAlso mRow < mTable.Rows.Count, mTable.Rows(mRow)(tColumn), Nothing))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim tList As New List(Of Field)
            For i = 0 To Count - 1
                tList.Add(Item(i))
            Next
            Return tList.GetEnumerator()
        End Function
    End Class

    Public Class Field

        Friend Sub New(ByVal tName As String, ByVal tValue As Object)
            Name = tName
            Value = tValue
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As Object

        ''' <summary>The value as text (the COM object would give its type name).</summary>
        Public Overrides Function ToString() As String
            Return If(Value Is Nothing OrElse TypeOf Value Is DBNull, "", Convert.ToString(Value))
        End Function
    End Class

End Namespace

Namespace Global.ADOX

    ''' <summary>The tables of the database behind ActiveConnection (an ADODB.Connection or a connection string).</summary>
    Public Class Catalog

        Public Property ActiveConnection As Object

        Public ReadOnly Property Tables As Tables
            Get
                Dim tConnection = TryCast(ActiveConnection, Global.ADODB.Connection)
                If tConnection Is Nothing Then
                    Dim tText = TryCast(ActiveConnection, String)
                    If tText Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                    tConnection = New Global.ADODB.Connection
                    tConnection.Open(tText)
                End If
                Dim tTables As New Tables
                Dim tSchema = tConnection.OpenSchema(Global.ADODB.SchemaEnum.adSchemaTables)
                Do Until tSchema.EOF
                    tTables.Add(New Table(Convert.ToString(tSchema.Fields("TABLE_NAME").Value), Convert.ToString(tSchema.Fields("TABLE_TYPE").Value)))
                    tSchema.MoveNext()
                Loop
                Return tTables
            End Get
        End Property
    End Class

    Public Class Tables
        Implements IEnumerable

        Private ReadOnly mList As New List(Of Table)

        Friend Sub Add(ByVal tTable As Table)
            mList.Add(tTable)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Table
            Get
                If TypeOf Index Is String Then
                    For Each tTable In mList
                        If String.Equals(tTable.Name, DirectCast(Index, String), StringComparison.OrdinalIgnoreCase) Then Return tTable
                    Next
                    Throw New Global.System.Runtime.InteropServices.COMException("Item cannot be found in the collection corresponding to the requested name or ordinal.", &H800A0CC1)
                End If
                Return mList(Convert.ToInt32(Index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    Public Class Table

        Public Sub New()
        End Sub

        Friend Sub New(ByVal tName As String, ByVal tType As String)
            Name = tName
            Type = tType
        End Sub

        Public Property Name As String = ""

        ''' <summary>"TABLE", "VIEW" or "SYSTEM TABLE".</summary>
        Public ReadOnly Property Type As String = "TABLE"
    End Class

End Namespace

Namespace Global.DAO

    ''' <summary>Declared in Database_type.vb only; nothing uses its members.</summary>
    Public Class Connection
    End Class

    ''' <summary>DAO's entry point: opens a database file through the OleDb stand-in.</summary>
    Public Class DBEngine

        Public Function OpenDatabase(ByVal Name As String, Optional ByVal Options As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing, Optional ByVal Connect As Object = Nothing) As Database
            Return New Database(Name)
        End Function
    End Class

    Public Class Database

        Private ReadOnly mFile As String

        Friend Sub New(ByVal tFile As String)
            mFile = tFile
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mFile
            End Get
        End Property

        ''' <summary>The table's definition; error 3265 when there is no such table.</summary>
        Public ReadOnly Property TableDefs(ByVal Index As String) As TableDef
            Get
                Dim tTable As New Global.System.Data.DataTable
                Using tConnection As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & mFile)
                    Using tAdapter As New OleDbDataAdapter("SELECT name FROM pragma_table_info(?)", tConnection)
                        tAdapter.SelectCommand.Parameters.AddWithValue("@Table", Index)
                        tAdapter.Fill(tTable)
                    End Using
                End Using
                If tTable.Rows.Count = 0 Then Throw Not_found()
                Dim tDefinition As New TableDef(Index)
                For Each tRow As Global.System.Data.DataRow In tTable.Rows
                    tDefinition.Fields.Add(New Field(Convert.ToString(tRow(0))))
                Next
                Return tDefinition
            End Get
        End Property

        Public Sub Close()
        End Sub

        ''' <summary>DAO's error 3265, "Item not found in this collection." (Err.Number 3265).</summary>
        Friend Shared Function Not_found() As Exception
            Return New Global.System.Runtime.InteropServices.COMException("Item not found in this collection.", &H800A0CC1)
        End Function
    End Class

    Public Class TableDef

        Public Sub New(ByVal tName As String)
            Name = tName
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Fields As New Fields
    End Class

    Public Class Fields
        Implements IEnumerable

        Private ReadOnly mList As New List(Of Field)

        Friend Sub Add(ByVal tField As Field)
            mList.Add(tField)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        ''' <summary>By name or position; error 3265 when there is no such field.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                If TypeOf Index Is String Then
                    For Each tField In mList
                        If String.Equals(tField.Name, DirectCast(Index, String), StringComparison.OrdinalIgnoreCase) Then Return tField
                    Next
                    Throw Database.Not_found()
                End If
                Dim tPosition = Convert.ToInt32(Index)
                If tPosition < 0 OrElse tPosition >= mList.Count Then Throw Database.Not_found()
                Return mList(tPosition)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    Public Class Field

        Public Sub New(ByVal tName As String)
            Name = tName
        End Sub

        Public ReadOnly Property Name As String
    End Class

End Namespace
