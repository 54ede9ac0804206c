' Holds shared program state and small helpers: screen size and scale, user configuration, slide
' targets, the shared zone and skin objects, and the user's licence fields. Also covers URL
' encoding, wind and temperature units, mouse locking, debug output and a short vibration. Echelle
' is the working-area width divided by the 480-unit design width, and the drawing routines read
' it. MiniVibrate works through SetVibrate, which counts the notification LEDs and sets each one.
' It switches them to blink, waits 20 ms and turns them off, but only when Configuration.vibreur
' is set.
Imports System.IO
Imports Microsoft.Win32

Module moduleglobal
    Delegate Sub DelegueEcran()

    ''' <summary>
    ''' For each of four directions this holds a target, two parameter strings and a title.
    ''' </summary>
    Public Structure SlideDirections
        Public Gauche As String
        Public Droite As String
        Public Bas As String
        Public Haut As String
        Public ParamGauche As String
        Public ParamGauche2 As String
        Public ParamDroite As String
        Public Paramdroite2 As String
        Public ParamBas As String
        Public ParamBas2 As String
        Public ParamHaut As String
        Public ParamHaut2 As String
        Public TitreGauche As String
        Public TitreDroite As String
        Public TitreBas As String
        Public TitreHaut As String
    End Structure
    Public GoSlide As SlideDirections
    Public Enum directions As Byte
        None = 0
        Gauche = 1
        Droite = 2
        Haut = 3
        Bas = 4
        MenuDown = 5
        MenuUp = 6
    End Enum
    ''' <summary>
    ''' Byte-backed, so a zero-initialised value reads as None.
    ''' </summary>
    Public DirSlide As directions = directions.None
    Public Structure ConfigLog
        Dim Autocnx As Boolean
        Dim Autodcnx As Boolean
        Dim doubleclick As Boolean
        Dim Azerty As Boolean
        Dim data As Integer
        ''' <summary>
        ''' GetVent compares this with "NDS", "KMH" and "MPH", and GetTemperature compares temp with
        ''' "F".
        ''' </summary>
        Dim vent As String
        Dim temp As String
        Dim gps As Integer
        Dim km As Integer
        Dim son As Boolean
        Dim vibreur As Boolean
        Dim serveur As Integer
        Dim cleaning As Boolean
        Dim favoris As Integer
    End Structure
    Public Configuration As ConfigLog
    Public DateFinFree As Date
    Public CouleurFond As Color = System.Drawing.Color.FromArgb(56, 56, 56)
    Public Enum NotifyLedStatus As UInteger
        OFF = 0
        [ON] = 1
        BLINK = 2
    End Enum
    ''' <summary>
    ''' Characters in the allowed set pass through unchanged, including &amp; = ? and /. A space
    ''' becomes + and any other character becomes % plus the hex of its Asc code, so "a b#" gives
    ''' "a+b%23". Empty input, or any exception, returns an empty string.
    ''' </summary>
    Public Function URLEncode(ByVal sRawURL As String) As String
        Dim iLoop As Integer
        Dim sRtn As String = ""
        Dim c As String
        Dim scode As String

        Try
            If Len(sRawURL) > 0 Then
                For iLoop = 1 To Len(sRawURL)
                    scode = Mid$(sRawURL, iLoop, 1)
                    If InStr(1, _
                        "1234567890ABCDEFGHIJKLMNOPQRSTUVWXYZ" & _
                        "abcdefghijklmnopqrstuvwxyz:/.?=_-$(){}~&", _
                        scode, CompareMethod.Binary) = 0 Then
                        c = Hex(Asc(scode))
                        If c = "20" Then
                            scode = "+"
                        ElseIf Len(c) = 1 Then
                            scode = "%0" & c
                        Else
                            scode = "%" & c
                        End If
                    End If
                    sRtn = sRtn & scode
                Next iLoop
                URLEncode = sRtn
            Else
                URLEncode = ""
            End If
        Catch ex As Exception
            URLEncode = ""
        End Try
    End Function
    ''' <summary>
    ''' The decimal separator is captured once, when the module is initialised.
    ''' </summary>
    Public SeparateurDecimal As String = (System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
    Public ServeurHTML() As String = {"", "http://www.mirror1.example/pocketwind/V4/", "http://www.mirror2.example/pocketwind/V4/", "http://www.mirror3.example/pocketwind/V4/", "http://www.mirror4.example/pocketwind/V4/"}
#Region "mousenable"
    Public mouselocked As Boolean = False
    Public Sub lockmouse(Optional ByVal AvecCurseurWait As Boolean = True)
        debugme("mouse lock")
        If AvecCurseurWait Then Cursor.Current = Cursors.WaitCursor
        ' Only records the state; callers check mouselocked. unlockmouse always restores the
        ' default cursor.
        mouselocked = True
    End Sub
    Public Sub unlockmouse()
        debugme("mouse unlock")
        Cursor.Current = Cursors.Default
        mouselocked = False
    End Sub
#End Region
    Public ScreenWidth As Integer = Screen.PrimaryScreen.WorkingArea.Width
    Public ScreenHeight As Integer = Screen.PrimaryScreen.WorkingArea.Height
    ''' <summary>
    ''' Holds the same ratio as Echelle: a 480-wide working area gives 1.0 and a 240-wide one gives
    ''' 0.5.
    ''' </summary>
    Public ScreenScale As Single = Screen.PrimaryScreen.WorkingArea.Width / OriginalWidth
    Public LangageCourant As Integer = 0
    ''' <summary>
    ''' Folder of the running assembly, obtained by converting its CodeBase URI to a local path.
    ''' </summary>
    Public cheminCourant As String = Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath)
    ''' <summary>
    ''' Default image attributes, shared by DrawBox's stretched pieces.
    ''' </summary>
    Public attr As New Drawing.Imaging.ImageAttributes
    Public Const OriginalWidth As Integer = 480
    Public Const OriginalHeight As Integer = 800
    Public Echelle As Single = Screen.PrimaryScreen.WorkingArea.Width / OriginalWidth
    Public Z As New zones
    Public Skin As New skin.main
    Public UserEmail As String = ""
    Public UserLicence As String = ""
    Public UserDevice As String = ""
    Public LicStatut As Integer = 0
    Public Sub MiniVibrate()

        If Configuration.vibreur = True Then
            SetVibrate(NotifyLedStatus.BLINK)
            ' Blocks the calling thread for the 20 ms pulse.
            Threading.Thread.Sleep(20)
            SetVibrate(NotifyLedStatus.OFF)
        End If
    End Sub
    Public Sub debugme(ByVal txt As String)

        System.Diagnostics.Debug.WriteLine(Now() & " : " & txt)
    End Sub
    ''' <summary>
    ''' Knots are shown as is, or converted with truncation. 10 knots gives Int(18.52) = 18 kmh, or
    ''' Int(11.5) = 11 mph. Any other setting returns the bare number.
    ''' </summary>
    Public Function GetVent(ByVal Noeuds As Integer, Optional ByVal AvecUnite As Boolean = True) As String
        If Configuration.vent = "NDS" Then Return Noeuds & IIf(AvecUnite = True, langage.TXT(26), "")
        If Configuration.vent = "KMH" Then Return Int(Noeuds * 1.852) & IIf(AvecUnite = True, " kmh", "")
        If Configuration.vent = "MPH" Then Return Int(Noeuds * 1.852 / 1.6093487) & IIf(AvecUnite = True, " mph", "")
        Return Noeuds
    End Function
    Public Function GetTemperature(ByVal Degres As Integer, Optional ByVal AvecUnite As Boolean = True) As String
        If Configuration.temp = "F" Then
            ' Int truncates to one decimal, so 21 gives 69.8°F. Any setting other than "F" leaves
            ' the value in Celsius.
            Return (Int(((1.8 * Degres) + 32) * 10) / 10) & IIf(AvecUnite = True, "°F", "")
        Else
            Return Degres & IIf(AvecUnite = True, "°C", "")
        End If
    End Function
#Region "Nokia Led"
    <Runtime.InteropServices.DllImport("coredll.dll", ExactSpelling:=True, SetLastError:=True)> _
    Public Function NLedGetDeviceInfo(ByVal nID As System.UInt32, ByVal pOutput As NotifyLedCountInfo) As Boolean
    End Function
    <Runtime.InteropServices.DllImport("coredll.dll", ExactSpelling:=True, SetLastError:=True)> _
    Public Function NLedSetDevice(ByVal nID As System.UInt32, ByVal pOutput As NotifyLedSettingsInfo) As Boolean

    End Function

    ' for nID
    Private Const NLED_COUNT_INFO_ID As Integer = 0
    Private Const NLED_SETTINGS_INFO_ID As Integer = 2

    ' struct
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Class NotifyLedSettingsInfo
        Public LedNum As UInteger
        Public OffOnBlink As UInteger
        Public TotalCycleTime As Integer
        Public OnTime As Integer
        Public OffTime As Integer
        Public MetaCycleOn As Integer
        Public MetaCycleOff As Integer
    End Class
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Class NotifyLedCountInfo
        Public cLeds As Integer

    End Class
    ''' <summary>
    ''' Returns False only when the LED count query fails. The result of each NLedSetDevice call is
    ''' not checked.
    ''' </summary>
    Private Function SetVibrate(ByVal stat As NotifyLedStatus) As Boolean
        Dim Output As NotifyLedCountInfo = New NotifyLedCountInfo
        If NLedGetDeviceInfo(NLED_COUNT_INFO_ID, Output) Then
            Dim LedCount As Integer = Output.cLeds
            Dim info As NotifyLedSettingsInfo = New NotifyLedSettingsInfo


            info.OffOnBlink = stat
            For i As Integer = 0 To LedCount - 1
                ' One settings object is reused with only LedNum changing, so every LED gets the
                ' same state while the timing fields stay zero.
                info.LedNum = i
                NLedSetDevice(NLED_SETTINGS_INFO_ID, info)
            Next

        Else
            Return False
        End If
        Return True
    End Function
#End Region

End Module
