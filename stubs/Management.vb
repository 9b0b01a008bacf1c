' Stand-in for System.Management (WMI, Windows Management Instrumentation). Mono ships
' System.Management.dll, but its SelectQuery, ManagementObjectSearcher.Get and Item throw
' NotImplementedException. Only what udtMachine.Motherboard_id_determine
' (00_Declarations_common.vb:215-281) uses: the Win32_BaseBoard class and its SerialNumber,
' read from this machine.

Imports System.IO

Namespace Global.System.Management

    ''' <summary>
    ''' A query for every instance of one WMI class, given by name.
    ''' </summary>
    Public Class SelectQuery

        Public Sub New(className As String)
            If String.IsNullOrWhiteSpace(className) Then Throw New ArgumentException("A class name is needed.", NameOf(className))
            Me.ClassName = className.Trim()
        End Sub

        Friend ReadOnly Property ClassName As String

    End Class

    ''' <summary>
    ''' Runs a SelectQuery against this machine. The only class known here is Win32_BaseBoard (the
    ''' motherboard); any other class is refused.
    ''' </summary>
    Public Class ManagementObjectSearcher

        Private ReadOnly mQuery As SelectQuery

        Public Sub New(query As SelectQuery)
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))
            mQuery = query
        End Sub

        ''' <summary>
        ''' The instances of the queried class, read from the machine now.
        ''' </summary>
        Public Function [Get]() As ManagementObjectCollection
            Select Case mQuery.ClassName.ToLowerInvariant()
                Case "win32_baseboard"
                    Dim tBoard As New ManagementObject()
                    tBoard.Add("SerialNumber", Board_serial_number())
                    Return New ManagementObjectCollection(New ManagementObject() {tBoard})
                Case Else
                    Throw New NotSupportedException("Invalid class: this stand-in for WMI knows only Win32_BaseBoard, not " & mQuery.ClassName & ".")
            End Select
        End Function

        ''' <summary>
        ''' The motherboard's serial number from the firmware's DMI table
        ''' (/sys/class/dmi/id/board_serial, readable by root only). Where that can't be read or is
        ''' empty, as in most virtual machines and containers, this machine's id (/etc/machine-id,
        ''' else /var/lib/dbus/machine-id) serves instead. Nothing when neither is there.
        ''' </summary>
        Private Shared Function Board_serial_number() As String
            For Each tPath As String In {"/sys/class/dmi/id/board_serial", "/etc/machine-id", "/var/lib/dbus/machine-id"}
                Try
                    Dim tValue As String = File.ReadAllText(tPath).Trim()
                    If tValue <> "" Then Return tValue
                Catch tEx As Exception When TypeOf tEx Is IOException OrElse TypeOf tEx Is UnauthorizedAccessException
                    ' Not there or not readable: try the next.
                End Try
            Next
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' The instances a ManagementObjectSearcher found.
    ''' </summary>
    Public Class ManagementObjectCollection
        Implements IEnumerable(Of ManagementObject)

        Private ReadOnly mItems As ManagementObject()

        Friend Sub New(tItems As ManagementObject())
            mItems = tItems
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ManagementObject) Implements IEnumerable(Of ManagementObject).GetEnumerator
            Return DirectCast(mItems, IEnumerable(Of ManagementObject)).GetEnumerator()
        End Function

        Private Function GetEnumerator_untyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' One instance of a WMI class: its properties by name (names compare case-insensitively, as
    ''' in WMI).
    ''' </summary>
    Public Class ManagementObject

        Private ReadOnly mProperties As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New()
        End Sub

        Friend Sub Add(tName As String, tValue As Object)
            mProperties(tName) = tValue
        End Sub

        ''' <summary>
        ''' The value of the named property (Nothing when the property has no value). A name the
        ''' class does not have throws, as WMI's "Not found" does.
        ''' </summary>
        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Dim tValue As Object = Nothing
                If propertyName Is Nothing OrElse Not mProperties.TryGetValue(propertyName, tValue) Then
                    Throw New ArgumentException("Not found: this object has no property " & propertyName & ".", NameOf(propertyName))
                End If
                Return tValue
            End Get
        End Property

    End Class

End Namespace
