Option Explicit On
Option Strict On

Imports System.Text
Imports System.Runtime.InteropServices
Imports Template.Declarations_common
Imports Template.Application_common
Imports Template.SQLite_common
Imports System.Device.Location

Module Geo_location
   Public Const cGeo_location_version As Date = #3/12/2021#
#Region "Get location settings via the country code and regional format:"
   Private Const Locale_System_Default As UInteger = &H400
   Private Const Locale_SengCountry As UInteger = &H1002

   <DllImport("kernel32.dll", EntryPoint:="GetLocaleInfo")>
   Private Function GetLocaleInfo(ByVal Locale As UInteger, ByVal LCType As UInteger,
       <Out()> ByVal lpLCData As System.Text.StringBuilder,
      ByVal cchData As Integer) As Integer
   End Function

   Private Function Geo_location_get_location_info_fn(ByVal tInfo As UInteger) As String

      uOp.Subr = "Geo location get location info"
      Dim tString As New StringBuilder(256)
      ' The capacity is passed as the buffer size in characters, so longer values fail rather than
      ' overrun.
      Dim nStringLength As Integer = GetLocaleInfo(Locale_System_Default, tInfo, tString, tString.Capacity)

      ' Zero means the call failed, and the caller then gets an empty country.
      If nStringLength > 0 Then
         ' The returned length counts the terminating null, so one character is dropped. For
         ' example, a seven-letter country name returns 8 and keeps characters 0 to 6.
         Return tString.ToString.Substring(0, nStringLength - 1)
      Else
         Return String.Empty
      End If
   End Function 'Geo_location_get_location_info_fn

   Public Sub Geo_location_detect()

      uOp.Subr = "Geo location detect"
      Stop
      If uMachine.Development_machine Then
         'Do nothing
      Else
         Stop
         uActive.Country = Geo_location_get_location_info_fn(Locale_SengCountry) 'Use regional setting as default
         Geo_location_get_location_property()
         ' The called routine overwrites and then clears Subr, so it is restored here.
         uOp.Subr = "Geo location detect"
      End If
      uOp.Subr = ""
   End Sub 'Geo_location_detect
#End Region 'Get location settings via the country code and regional format

   Private Sub Geo_location_get_location_property()
      'https://msdn.microsoft.com/en-us/library/system.device.location.geocoordinate(v=vs.71).aspx
      'This example shows how to use a GeoCoordinateWatcher object to retrieve
      'location information and console output on a console or window application
      'Requirements: Windows 7 or later
      '                  Reference to the System.Device
      Dim uLoc As GeoCoordinate
      Dim uLocals As udtLocals = Nothing

      Stop
      uOp.Subr = "Get location property"
      Dim watcher As New System.Device.Location.GeoCoordinateWatcher()

      ' Start the watcher.
      watcher.TryStart(False, TimeSpan.FromMilliseconds(1000))

      ' Retrieve the coordinate for the current position.
      uLoc = watcher.Position.Location
      watcher.Dispose()

      ' TryStart blocks for at most one second. If no fix arrives in that time, the location stays
      ' unknown.
      If uLoc.IsUnknown Then
         Console.WriteLine("Unknown latitude and longitude.")
         uOp.Result = "Unknown latitude and longitude."
      Else
         Stop
         Console.WriteLine("Lat: {0}, Long: {1}", uLoc.Latitude, uLoc.Longitude)
         uOp.Result = String.Format("Lat: {0}, Long: {1}", uLoc.Latitude, uLoc.Longitude)
      End If
      Console.ReadLine()

      uOp.Subr = ""
   End Sub

End Module 'Geo_location
