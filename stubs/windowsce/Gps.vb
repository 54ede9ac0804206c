' Stand-in for the GPS device, reached on Windows Mobile through the library
' Microsoft.WindowsMobile.Samples.Location. The device's state is read from the text file named
' by the environment variable POCKETWIND_GPS, one item a line:
'   position <latitude> <longitude>                       (decimal degrees)
'   satellite <id> <elevation> <azimuth> <strength> <0|1>  (1: used in the fix)
' Without the file the device reports no fix and no satellite.
Imports System.Globalization
Imports System.IO

Namespace Microsoft.WindowsMobile.Samples.Location
    Public Enum GpsServiceState
        Off = 0
        [On] = 1
    End Enum

    Public Class GpsDeviceState
        Private _FriendlyName As String
        Private _DeviceState As GpsServiceState

        Public Sub New(ByVal name As String, ByVal state As GpsServiceState)
            _FriendlyName = name
            _DeviceState = state
        End Sub

        Public ReadOnly Property FriendlyName() As String
            Get
                Return _FriendlyName
            End Get
        End Property

        Public ReadOnly Property DeviceState() As GpsServiceState
            Get
                Return _DeviceState
            End Get
        End Property
    End Class

    Public Class Satellite
        Public Id As Integer
        Public Elevation As Integer
        Public Azimuth As Integer
        Public SignalStrength As Integer
    End Class

    ''' <summary>
    ''' An angle in decimal degrees as degrees, minutes and seconds of its absolute value.
    ''' </summary>
    Public Class DegreesMinutesSeconds
        Public ReadOnly Degrees As Integer
        Public ReadOnly Minutes As Integer
        Public ReadOnly Seconds As Double
        Public ReadOnly IsPositive As Boolean

        Public Sub New(ByVal decimalDegrees As Double)
            IsPositive = decimalDegrees >= 0
            Dim reste As Double = Math.Abs(decimalDegrees)
            Degrees = CInt(Math.Floor(reste))
            reste = (reste - Degrees) * 60
            Minutes = CInt(Math.Floor(reste))
            Seconds = (reste - Minutes) * 60
        End Sub
    End Class

    Public Class GpsPosition
        Friend Vus As New List(Of Satellite)
        Friend EnSolution As New List(Of Satellite)
        Friend Fixe As Boolean
        Private _Latitude As Double
        Private _Longitude As Double

        Friend Sub SetPosition(ByVal lat As Double, ByVal lon As Double)
            _Latitude = lat
            _Longitude = lon
            Fixe = True
        End Sub

        Public ReadOnly Property Latitude() As Double
            Get
                Return _Latitude
            End Get
        End Property

        Public ReadOnly Property Longitude() As Double
            Get
                Return _Longitude
            End Get
        End Property

        Public ReadOnly Property LatitudeValid() As Boolean
            Get
                Return Fixe
            End Get
        End Property

        Public ReadOnly Property LongitudeValid() As Boolean
            Get
                Return Fixe
            End Get
        End Property

        Public ReadOnly Property LatitudeInDegreesMinutesSeconds() As DegreesMinutesSeconds
            Get
                Return New DegreesMinutesSeconds(_Latitude)
            End Get
        End Property

        Public ReadOnly Property LongitudeInDegreesMinutesSeconds() As DegreesMinutesSeconds
            Get
                Return New DegreesMinutesSeconds(_Longitude)
            End Get
        End Property

        Public ReadOnly Property SatellitesInViewValid() As Boolean
            Get
                Return Vus.Count > 0
            End Get
        End Property

        Public ReadOnly Property SatellitesInSolutionValid() As Boolean
            Get
                Return EnSolution.Count > 0
            End Get
        End Property

        Public ReadOnly Property SatelliteCountValid() As Boolean
            Get
                Return Vus.Count > 0
            End Get
        End Property

        Public ReadOnly Property SatelliteCount() As Integer
            Get
                Return Vus.Count
            End Get
        End Property

        Public Function GetSatellitesInView() As Satellite()
            Return Vus.ToArray()
        End Function

        Public Function GetSatellitesInSolution() As Satellite()
            Return EnSolution.ToArray()
        End Function
    End Class

    Public Class Gps
        Private _Opened As Boolean

        Public ReadOnly Property Opened() As Boolean
            Get
                Return _Opened
            End Get
        End Property

        ''' <summary>
        ''' Open only sets the flag that Opened returns, and GetPosition and GetDeviceState never
        ''' check it, so they read the file whether or not Open was called; the sample library's
        ''' Open instead opens a handle to the GPS Intermediate Driver.
        ''' </summary>
        Public Sub Open()
            _Opened = True
        End Sub

        Public Sub Close()
            _Opened = False
        End Sub

        Private ReadOnly Property Fichier() As String
            Get
                Return Environment.GetEnvironmentVariable("POCKETWIND_GPS")
            End Get
        End Property

        Public Function GetDeviceState() As GpsDeviceState
            If String.IsNullOrEmpty(Fichier) OrElse Not File.Exists(Fichier) Then
                Return New GpsDeviceState("GPS", GpsServiceState.Off)
            End If
            Return New GpsDeviceState("GPS " & Path.GetFileName(Fichier), GpsServiceState.On)
        End Function

        ''' <summary>
        ''' Reads the device's file again at each call.
        ''' </summary>
        Public Function GetPosition() As GpsPosition
            Dim position As New GpsPosition
            If String.IsNullOrEmpty(Fichier) OrElse Not File.Exists(Fichier) Then Return position
            For Each ligne As String In File.ReadAllLines(Fichier)
                Dim champs() As String = ligne.Split(New Char() {" "c, ChrW(9)}, StringSplitOptions.RemoveEmptyEntries)
                If champs.Length = 3 AndAlso champs(0) = "position" Then
                    position.SetPosition(Double.Parse(champs(1), CultureInfo.InvariantCulture), Double.Parse(champs(2), CultureInfo.InvariantCulture))
                ElseIf champs.Length = 6 AndAlso champs(0) = "satellite" Then
                    Dim sat As New Satellite
                    sat.Id = CInt(champs(1))
                    sat.Elevation = CInt(champs(2))
                    sat.Azimuth = CInt(champs(3))
                    sat.SignalStrength = CInt(champs(4))
                    position.Vus.Add(sat)
                    If champs(5) = "1" Then position.EnSolution.Add(sat)
                End If
            Next
            Return position
        End Function
    End Class
End Namespace
