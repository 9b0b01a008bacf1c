' Stand-in for System.Device.Location (System.Device.dll, the Windows location sensor service),
' which Mono does not have. This machine has no location device, so a watcher never gets a fix and
' the position stays unknown. Used by Geo_location.vb (Geo_location_get_location_property).

Namespace Global.System.Device.Location

    ''' <summary>
    ''' Watches the location device. There is none here, so TryStart fails and Position keeps the
    ''' unknown location.
    ''' </summary>
    Public Class GeoCoordinateWatcher
        Implements IDisposable

        Private ReadOnly mPosition As New GeoPosition(Of GeoCoordinate)(GeoCoordinate.Unknown)

        ''' <summary>
        ''' Tries to start the location device, waiting at most timeout. Returns False at once, as
        ''' there is no device to start.
        ''' </summary>
        Public Function TryStart(suppressPermissionPrompt As Boolean, timeout As TimeSpan) As Boolean
            If timeout < TimeSpan.Zero Then Throw New ArgumentOutOfRangeException(NameOf(timeout))
            Return False
        End Function

        ''' <summary>
        ''' The last position reported: always the unknown location here.
        ''' </summary>
        Public ReadOnly Property Position As GeoPosition(Of GeoCoordinate)
            Get
                Return mPosition
            End Get
        End Property

        ''' <summary>
        ''' Stops the watcher and releases the device: nothing to do here, as none was started.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    ''' <summary>
    ''' A location as the watcher reports it.
    ''' </summary>
    Public Class GeoPosition(Of T)

        Friend Sub New(location As T)
            Me.Location = location
        End Sub

        Public ReadOnly Property Location As T

    End Class

    ''' <summary>
    ''' A latitude and longitude in degrees. GeoCoordinate.Unknown has neither (both NaN).
    ''' </summary>
    Public Class GeoCoordinate

        Friend Shared ReadOnly Unknown As New GeoCoordinate(Double.NaN, Double.NaN)

        Private Sub New(latitude As Double, longitude As Double)
            Me.Latitude = latitude
            Me.Longitude = longitude
        End Sub

        Public ReadOnly Property Latitude As Double

        Public ReadOnly Property Longitude As Double

        Public ReadOnly Property IsUnknown As Boolean
            Get
                Return Double.IsNaN(Latitude) OrElse Double.IsNaN(Longitude)
            End Get
        End Property

    End Class

End Namespace
