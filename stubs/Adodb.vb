' STAND-IN for the COM libraries ADODB (Microsoft ActiveX Data Objects), ADOX (Microsoft ADO Ext. for
' DDL and Security) and DAO (Microsoft DAO 3.6). These are not the real libraries. ADODB and ADOX
' work on the same database file through the System.Data.OleDb stand-in (stubs/OleDb.vb), so Jet SQL
' runs on the SQLite file; DAO has only the types src declares. Only the members used in
' src/Database_adodb.vb, src/Database_adox.vb, src/Database_DAO.vb and src/Database_type.vb are here.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.OleDb

Namespace Global.ADODB

    Public Enum CursorLocationEnum
        adUseServer = 2
        adUseClient = 3
    End Enum

    Public Enum CursorTypeEnum
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum

    Public Enum LockTypeEnum
        adLockReadOnly = 1
        adLockOptimistic = 3
        adLockBatchOptimistic = 4
    End Enum

    Public Enum IsolationLevelEnum
        adXactReadCommitted = 4096
        adXactSerializable = 1048576
    End Enum

    Public Enum ConnectModeEnum
        adModeReadWrite = 3
    End Enum

    Public Enum SchemaEnum
        adSchemaTables = 20
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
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
        Public Property Mode As ConnectModeEnum

        Public Sub Open(Optional ByVal ConnectionString As String = "")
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

        Public Sub Close()
            If mConnection IsNot Nothing Then
                mConnection.Close()
                mConnection = Nothing
            End If
        End Sub

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(mConnection Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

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
        Public Property CursorType As CursorTypeEnum
        Public Property LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly
        Public Property CacheSize As Integer = 1
        Public Property ActiveConnection As Object
        Public Property Source As Object

        Public Sub Open()
            Dim tConnection = TryCast(ActiveConnection, Connection)
            If tConnection Is Nothing Then
                Dim tText = TryCast(ActiveConnection, String)
                If tText Is Nothing Then Throw New InvalidOperationException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.")
                tConnection = New Connection
                tConnection.Open(tText)
            End If
            Open_on(tConnection, Convert.ToString(Source))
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

        Public ReadOnly Property State As ObjectStateEnum
            Get
                Return If(mTable Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return Rows.Count = 0 OrElse mRow >= Rows.Count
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
                Return New Field(If(mRow >= 0 AndAlso mRow < mTable.Rows.Count, mTable.Rows(mRow)(tColumn), Nothing))
            End Get
        End Property
    End Class

    Public Class Field

        Friend Sub New(ByVal tValue As Object)
            Value = tValue
        End Sub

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

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    Public Class Table

        Friend Sub New(ByVal tName As String, ByVal tType As String)
            Name = tName
            Type = tType
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>"TABLE", "VIEW" or "SYSTEM TABLE".</summary>
        Public ReadOnly Property Type As String
    End Class

End Namespace

Namespace Global.DAO

    ''' <summary>Declared in Database_type.vb only; nothing uses its members.</summary>
    Public Class Connection
    End Class

    ''' <summary>Declared in Database_DAO.vb only; nothing uses its members.</summary>
    Public Class Database
    End Class

    ''' <summary>Declared in Database_DAO.vb, which reads Fields(name).Name only.</summary>
    Public Class TableDef

        Public ReadOnly Property Fields As New Fields
    End Class

    ''' <summary>No fields: Item is DAO's error 3265, "Item not found in this collection." (Err.Number 3265).</summary>
    Public Class Fields

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                Throw New Global.System.Runtime.InteropServices.COMException("Item not found in this collection.", &H800A0CC1)
            End Get
        End Property
    End Class

    Public Class Field

        Public ReadOnly Property Name As String
    End Class

End Namespace
