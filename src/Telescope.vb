Imports ASCOM
Imports ASCOM.Interface
Imports System.Runtime.InteropServices

Imports System.Threading
Imports System.Math

'
' Your driver's DeviceID is ASCOM.AstroGeminiLink.Telescope
'
' The COM Guid attribute sets the CLSID for ASCOM.AstroGeminiLink.Telescope
' The COM ProgID is set correctly using the program name and class name as defined above
' by the Microsoft tool generated programmatic ID (E.G. ASCOM.AstroGeminiLink.Telescope)
' The ClassInterface/None addribute prevents an empty interface called
' _Telescope from being created and used as the [default] interface
'
<Guid("b4e92992-298c-4281-8449-9cb29bbd3958"), ClassInterface(ClassInterfaceType.None)> _
Public Class Telescope
    Implements ITelescope

    ' s_csDriverID is the ProgID that INITIALLY appears in the Chooser dialog's drop down list
    ' of telescope devices.  The dialogue assists the user in selecting a ProgID should more than one 
    ' driver be installed on the computer.
    '
    Private Shared s_csDriverID As String = "ASCOM.AstroGeminiLink.Telescope"
    ''' <summary>
    ''' This is the text registered with the ASCOM Chooser next to s_csDriverID. All traffic
    ''' with the mount-control program uses VB GetSetting/SaveSetting. Section
    ''' "AstroLink"/"AstroGemini" holds command flags and live status, and section
    ''' "AstroGemini"/"5.0" holds site and optics settings. Most members first require Connected
    ''' = "1" and throw otherwise.
    ''' </summary>
    Private Shared s_csDriverDescription As String = "AstroGemini"

    ''' <summary>
    ''' Three elements, indexed 0 to 2 for the primary, secondary and tertiary axes. These and
    ''' m_TrackingRates are built once in New, and the same objects are returned on every call.
    ''' </summary>
    Private m_AxisRates(2) As AxisRates
    Private m_TrackingRates As TrackingRates

    Private AscomUtil As Helper.Util = New Helper.Util

    Public Sub New()

        ' Initialisation code for the telescope
        Me.m_AxisRates(0) = New AxisRates(TelescopeAxes.axisPrimary)
        Me.m_AxisRates(1) = New AxisRates(TelescopeAxes.axisSecondary)
        Me.m_AxisRates(2) = New AxisRates(TelescopeAxes.axisTertiary)

        Me.m_TrackingRates = New TrackingRates

    End Sub

#Region "Driver Registration Handling"
    '
    ' Register or unregister the driver with the ASCOM Chooser
    '
    Private Shared Sub RegUnregASCOM(ByVal bRegister As Boolean)

        Dim P As Helper.Profile
        P = New Helper.Profile
        P.DeviceTypeV = "Telescope"

        If bRegister Then
            P.Register(s_csDriverID, s_csDriverDescription)
        Else
            P.Unregister(s_csDriverID)
        End If

        Try
            ' Errors while releasing the Profile object are swallowed, so COM registration
            ' does not fail after the Register or Unregister call has already run.
            Marshal.ReleaseComObject(P)
        Catch Ex As Exception
        End Try
        P = Nothing

    End Sub

    '
    ' This function registers the driver with the ASCOM Chooser and 
    ' is called automatically whenever this class is registered for COM Interop.
    '
    <ComRegisterFunction()> _
     Public Shared Sub RegisterASCOM(ByVal T As Type)

        RegUnregASCOM(True)

    End Sub

    '
    ' This function unregisters the driver from the ASCOM Chooser and 
    ' is called automatically whenever this class is unregistered from COM Interop.
    '
    <ComUnregisterFunction()> _
    Public Shared Sub UnregisterASCOM(ByVal T As Type)

        RegUnregASCOM(False)

    End Sub

#End Region

#Region "ITelescope Members"

    '
    ' Interface definition
    '

    Public Sub AbortSlew() Implements ITelescope.AbortSlew

        'If driver is not connected we reset the exit code and we Exit Sub
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            ' This only raises the request. Slewing is not cleared here, so a blocking slew
            ' call keeps polling until the server writes Slewing back to "0".
            SaveSetting("AstroLink", "AstroGemini", "AbortSlew", "1")
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public ReadOnly Property AlignmentMode() As AlignmentModes Implements ITelescope.AlignmentMode
        Get
            'AstroGemini is a german equatorial mount
            Return AlignmentModes.algGermanPolar
        End Get
    End Property

    Public ReadOnly Property Altitude() As Double Implements ITelescope.Altitude
        Get

            'You can use the ASCOM util function to convert the format 
            'AstroGemini stores the altitude (DMS = Degree,Minute,Second in this case).
            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                Altitude = AscomUtil.DMSToDegrees(GetSetting("AstroLink", "AstroGemini", "Altitude", "+45:00:00"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
    End Property

    ''' <summary>
    ''' Diameter is stored in mm. Example: the default 40 mm gives 0.04 m and a tube area of
    ''' 0.02² × π ≈ 0.0012566 m². A 30 % obstruction is 0.012 m across, an area of 0.006² × π ≈
    ''' 0.0001131 m², leaving about 0.0011435 m².
    ''' </summary>
    Public ReadOnly Property ApertureArea() As Double Implements ITelescope.ApertureArea
        Get

            'If we read values from registry
            Dim Diameter As Double = Val(GetSetting("AstroGemini", "5.0", "Diameter", "40")) / 1000
            ' Obstruction is a linear percentage of the tube diameter. Dividing by 200 below
            ' turns the percentage into a fraction and the diameter into a radius in one step.
            Dim Obstruction As Double = Val(GetSetting("AstroGemini", "5.0", "Obstruction", "0"))
            Dim TubeArea As Double
            Dim ObstructionArea As Double

            'Radius is Diameter / 2. Then we have to find the section area so we can get the effective area.
            TubeArea = (Diameter / 2) ^ 2 * PI

            'Default value
            ObstructionArea = 0

            'AstroGemini returns percentage. If the tube diameter is 100mm and the secondary mirror is 30% obstruction
            'obstruction will be 30.
            If Obstruction > 0 Then
                'Obstructions section area = ((Tube Diameter * Obstruction% / 200) ^ 2) * PI
                ObstructionArea = (Diameter * Obstruction / 200) ^ 2 * PI
            End If

            'Effective Area = TubeArea - ObstructionArea
            ApertureArea = TubeArea - ObstructionArea

        End Get
    End Property

    ''' <summary>
    ''' Uses the same key and default as ApertureArea; 40 mm gives 0.04 m.
    ''' </summary>
    Public ReadOnly Property ApertureDiameter() As Double Implements ITelescope.ApertureDiameter
        Get

            'ASCOM wants m, AstroGemini returns mm
            'and we need to convert.
            ApertureDiameter = Val(GetSetting("AstroGemini", "5.0", "Diameter", "40")) / 1000

        End Get
    End Property

    Public ReadOnly Property AtHome() As Boolean Implements ITelescope.AtHome
        Get

            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                ' AtHome reads the same "AtPark" key as AtPark, so the two always report the
                ' same value.
                AtHome = (GetSetting("AstroLink", "AstroGemini", "AtPark", "0") = "1")
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
    End Property

    Public ReadOnly Property AtPark() As Boolean Implements ITelescope.AtPark
        Get

            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                AtPark = (GetSetting("AstroLink", "AstroGemini", "AtPark", "0") = "1")
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for any value outside the three defined axes.
    ''' </summary>
    Public Function AxisRates(ByVal Axis As TelescopeAxes) As IAxisRates Implements ITelescope.AxisRates

        If Axis = TelescopeAxes.axisPrimary Then
            Return m_AxisRates(0)
        End If
        If Axis = TelescopeAxes.axisSecondary Then
            Return m_AxisRates(1)
        End If
        If Axis = TelescopeAxes.axisTertiary Then
            Return m_AxisRates(2)
        End If

        Return Nothing

    End Function

    Public ReadOnly Property Azimuth() As Double Implements ITelescope.Azimuth
        Get

            'You can use the ASCOM util function to convert the format 
            'AstroGemini stores the azimuth (DMS = Degree,Minute,Second in this case).
            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                Azimuth = AscomUtil.DMSToDegrees(GetSetting("AstroLink", "AstroGemini", "Azimuth", "000:00:00"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
    End Property

    Public ReadOnly Property CanFindHome() As Boolean Implements ITelescope.CanFindHome
        Get

            Return True

        End Get
    End Property

    Public Function CanMoveAxis(ByVal Axis As TelescopeAxes) As Boolean Implements ITelescope.CanMoveAxis
        ' Only the primary and secondary axes report movable, matching MoveAxis, which writes
        ' a direction for those two only.
        If Axis = TelescopeAxes.axisPrimary Then
            Return True
        End If
        If Axis = TelescopeAxes.axisSecondary Then
            Return True
        End If
        If Axis = TelescopeAxes.axisTertiary Then
            Return False
        End If

        Return False
    End Function

    Public ReadOnly Property CanPark() As Boolean Implements ITelescope.CanPark
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanPulseGuide() As Boolean Implements ITelescope.CanPulseGuide
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSetDeclinationRate() As Boolean Implements ITelescope.CanSetDeclinationRate
        Get

            Return False

        End Get
    End Property

    Public ReadOnly Property CanSetGuideRates() As Boolean Implements ITelescope.CanSetGuideRates
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSetPark() As Boolean Implements ITelescope.CanSetPark
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSetPierSide() As Boolean Implements ITelescope.CanSetPierSide
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSetRightAscensionRate() As Boolean Implements ITelescope.CanSetRightAscensionRate
        Get

            Return False

        End Get
    End Property

    Public ReadOnly Property CanSetTracking() As Boolean Implements ITelescope.CanSetTracking
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSlew() As Boolean Implements ITelescope.CanSlew
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSlewAltAz() As Boolean Implements ITelescope.CanSlewAltAz
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSlewAltAzAsync() As Boolean Implements ITelescope.CanSlewAltAzAsync
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSlewAsync() As Boolean Implements ITelescope.CanSlewAsync
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSync() As Boolean Implements ITelescope.CanSync
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanSyncAltAz() As Boolean Implements ITelescope.CanSyncAltAz
        Get

            Return True

        End Get
    End Property

    Public ReadOnly Property CanUnpark() As Boolean Implements ITelescope.CanUnpark
        Get

            Return True

        End Get
    End Property

    Public Sub CommandBlind(ByVal Command As String, Optional ByVal Raw As Boolean = False) Implements ITelescope.CommandBlind
        Throw New ASCOM.MethodNotImplementedException("CommandBlind")
    End Sub

    Public Function CommandBool(ByVal Command As String, Optional ByVal Raw As Boolean = False) As Boolean Implements ITelescope.CommandBool
        Throw New ASCOM.MethodNotImplementedException("CommandBool")
    End Function

    Public Function CommandString(ByVal Command As String, Optional ByVal Raw As Boolean = False) As String Implements ITelescope.CommandString
        Throw New ASCOM.MethodNotImplementedException("CommandString")
    End Function

    Public Property Connected() As Boolean Implements ITelescope.Connected
        Get

            'If driver is connected we get data from registry.
            Connected = (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1")

        End Get
        Set(ByVal value As Boolean)

            'If driver is disconnected we return error.
            If value = True Then
                ' Setting Connected never writes the key. True only checks that the server
                ' reports "1" and throws otherwise; False is accepted and has no effect.
                If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "0") Then
                    Throw New System.Exception("AstroGemini is not connected")
                End If
            End If

        End Set
    End Property

    Public ReadOnly Property Declination() As Double Implements ITelescope.Declination
        Get

            'You can use the ASCOM util function to convert the format 
            'AstroGemini stores the declination (DMS = Degree,Minute,Second in this case).
            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                Declination = AscomUtil.DMSToDegrees(GetSetting("AstroLink", "AstroGemini", "Declination", "+90:00:00"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
    End Property

    Public Property DeclinationRate() As Double Implements ITelescope.DeclinationRate
        Get
            Throw New ASCOM.PropertyNotImplementedException("DeclinationRate", False)
        End Get
        Set(ByVal value As Double)
            Throw New ASCOM.PropertyNotImplementedException("DeclinationRate", True)
        End Set
    End Property

    Public ReadOnly Property Description() As String Implements ITelescope.Description
        Get

            Description = "Interfaccia ASCOM per il controllo del Losmandy Gemini System attraverso AstroGemini 5."

        End Get
    End Property

    Public Function DestinationSideOfPier(ByVal RightAscension As Double, _
                                          ByVal Declination As Double) _
                                          As PierSide Implements ITelescope.DestinationSideOfPier

        Throw New ASCOM.MethodNotImplementedException("DestinationSideOfPier")

    End Function

    Public Property DoesRefraction() As Boolean Implements ITelescope.DoesRefraction
        Get

            ' The getter reads "DoesRefraction" while the setter writes "SetRefraction", so a
            ' set does not change the key read here.
            DoesRefraction = (GetSetting("AstroLink", "AstroGemini", "DoesRefraction", "0") = "1")

        End Get

        Set(ByVal Value As Boolean)
            'We control if the driver is connected
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

                'We set refraction ON or OFF
                If Value = True Then
                    SaveSetting("AstroLink", "AstroGemini", "SetRefraction", "1")
                Else
                    SaveSetting("AstroLink", "AstroGemini", "SetRefraction", "0")
                End If

            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Set
    End Property

    Public ReadOnly Property DriverInfo() As String Implements ITelescope.DriverInfo
        Get
            DriverInfo = "Interfaccia ASCOM per AstroGemini 5" & vbNewLine & "Versione " & My.Application.Info.Version.ToString
        End Get
    End Property

    Public ReadOnly Property DriverVersion() As String Implements ITelescope.DriverVersion
        Get
            ' Get our own assembly and report its version number
            DriverVersion = My.Application.Info.Version.Major.ToString & "." & _
                                                        My.Application.Info.Version.Minor.ToString
        End Get
    End Property

    Public ReadOnly Property EquatorialSystem() As EquatorialCoordinateType Implements ITelescope.EquatorialSystem
        Get

            ' A missing key counts as "2", which is J2000. Values other than "1" and "2" give
            ' equOther.
            Select Case GetSetting("AstroLink", "AstroGemini", "EquatorialSystem", "2")
                Case "1"
                    EquatorialSystem = EquatorialCoordinateType.equLocalTopocentric
                    Exit Property
                Case "2"
                    EquatorialSystem = EquatorialCoordinateType.equJ2000
                    Exit Property
                Case Else
                    EquatorialSystem = EquatorialCoordinateType.equOther
                    Exit Property
            End Select

        End Get
    End Property

    Public Sub FindHome() Implements ITelescope.FindHome

        'If driver is not connected we reset the exit code and we Exit Sub
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            SaveSetting("AstroLink", "AstroGemini", "FindHome", "1")
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public ReadOnly Property FocalLength() As Double Implements ITelescope.FocalLength
        Get

            ' FocalLen is stored in mm; the default 400 mm gives 0.4 m.
            FocalLength = Val(GetSetting("AstroGemini", "5.0", "FocalLen", "400")) / 1000

        End Get
    End Property

    ''' <summary>
    ''' Declination and right ascension share one guide rate. Both getters read "GuideRate" and
    ''' both setters write "SetGuideRate", so a set on either axis is a request for both.
    ''' </summary>
    Public Property GuideRateDeclination() As Double Implements ITelescope.GuideRateDeclination
        Get

            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                'We check which one is the current GuideRate
                GuideRateDeclination = Val(GetSetting("AstroLink", "AstroGemini", "GuideRate", "0.00208903731189503"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
        Set(ByVal Value As Double)
            'If driver is connected we save the new GuideRate:
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                'We set new GuideRate
                SaveSetting("AstroLink", "AstroGemini", "SetGuideRate", Replace(Value.ToString, ",", "."))
            Else
                Throw New System.Exception("The scope is not connected")
            End If
        End Set
    End Property

    Public Property GuideRateRightAscension() As Double Implements ITelescope.GuideRateRightAscension
        Get
            'If driver is connected we check which is the current GuideRate
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                GuideRateRightAscension = Val(GetSetting("AstroLink", "AstroGemini", "GuideRate", "0.00208903731189503"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
        Set(ByVal Value As Double)
            'If driver is connected we save the new GuideRate:
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                'We set new GuideRate.
                SaveSetting("AstroLink", "AstroGemini", "SetGuideRate", Replace(Value.ToString, ",", "."))
            Else
                Throw New System.Exception("The scope is not connected")
            End If
        End Set
    End Property

    Public ReadOnly Property InterfaceVersion() As Short Implements ITelescope.InterfaceVersion
        Get

            Return 2

        End Get
    End Property

    Public ReadOnly Property IsPulseGuiding() As Boolean Implements ITelescope.IsPulseGuiding
        Get

            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                IsPulseGuiding = (GetSetting("AstroLink", "AstroGemini", "IsPulseGuiding", "0") = "1")
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
    End Property

    Public Sub MoveAxis(ByVal Axis As TelescopeAxes, ByVal Rate As Double) Implements ITelescope.MoveAxis

        'Primary is RA or AZ.

        'If driver is connected we check which axis is called
        'Alt = N/S
        'AZ = E/W
        'RA = E/W
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            ' Only the magnitude is stored, and it is written before the Move direction. The
            ' sign of Rate picks the direction letter below. A rate of 0 writes speed "0" with
            ' direction "E" or "N". For the tertiary axis the speed is written but no Move
            ' direction is.
            SaveSetting("AstroLink", "AstroGemini", "MoveSpeed", Replace(Math.Abs(Rate).ToString, ",", "."))
            Select Case Axis
                Case TelescopeAxes.axisPrimary
                    'check if we move East or West
                    If Rate < 0 Then
                        ' A negative rate on the primary axis gives "W"; zero or positive
                        ' gives "E".
                        SaveSetting("AstroLink", "AstroGemini", "Move", "W")
                    Else
                        SaveSetting("AstroLink", "AstroGemini", "Move", "E")
                    End If
                Case TelescopeAxes.axisSecondary
                    If Rate < 0 Then
                        'If Rate < 0 we move South
                        SaveSetting("AstroLink", "AstroGemini", "Move", "S")
                    Else
                        'If Rate > 0 we move North
                        SaveSetting("AstroLink", "AstroGemini", "Move", "N")
                    End If
            End Select
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public ReadOnly Property Name() As String Implements ITelescope.Name
        Get

            Name = "AstroGemini 5"

        End Get
    End Property

    Public Sub Park() Implements ITelescope.Park

        'If driver is not connected we reset the exit code and we Exit Sub
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            SaveSetting("AstroLink", "AstroGemini", "Park", "1")
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public Sub PulseGuide(ByVal Direction As GuideDirections, ByVal Duration As Integer) Implements ITelescope.PulseGuide

        'If driver is connected
        'n = N
        's = S
        'w = W
        'e = E
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            Select Case Direction
                Case GuideDirections.guideNorth
                    ' The stored value is the direction letter followed by Duration in
                    ' milliseconds; guideNorth for 500 ms gives "n500". An unknown direction
                    ' writes nothing and raises no error.
                    SaveSetting("AstroLink", "AstroGemini", "PulseGuide", "n" & Duration.ToString)
                Case GuideDirections.guideSouth
                    SaveSetting("AstroLink", "AstroGemini", "PulseGuide", "s" & Duration.ToString)
                Case GuideDirections.guideEast
                    SaveSetting("AstroLink", "AstroGemini", "PulseGuide", "e" & Duration.ToString)
                Case GuideDirections.guideWest
                    SaveSetting("AstroLink", "AstroGemini", "PulseGuide", "w" & Duration.ToString)
                Case Else
                    Exit Sub
            End Select
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public ReadOnly Property RightAscension() As Double Implements ITelescope.RightAscension
        Get

            'You can use the ASCOM util function to convert the format 
            'AstroGemini stores the right ascension (HMS = Hour,Minute,Second in this case).
            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                RightAscension = AscomUtil.HMSToHours(GetSetting("AstroLink", "AstroGemini", "RightAscension", "00:00:00"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If
        End Get
    End Property

    Public Property RightAscensionRate() As Double Implements ITelescope.RightAscensionRate
        Get

            Throw New ASCOM.PropertyNotImplementedException("RightAscensionRate", False)

        End Get
        Set(ByVal value As Double)

            Throw New ASCOM.PropertyNotImplementedException("RightAscensionRate", True)

        End Set
    End Property

    Public Sub SetPark() Implements ITelescope.SetPark

        'If driver is connected we ask the server to store the park position
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            SaveSetting("AstroLink", "AstroGemini", "SetPark", "1")
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public Sub SetupDialog() Implements ITelescope.SetupDialog

        Dim F As New SetupDialogForm
        F.ShowDialog()

    End Sub

    Public Property SideOfPier() As PierSide Implements ITelescope.SideOfPier
        Get

            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                ' A missing key or any value other than "E" or "W" reads as pierUnknown.
                Select Case GetSetting("AstroLink", "AstroGemini", "SideOfPier", "")
                    Case "E"
                        SideOfPier = PierSide.pierEast
                    Case "W"
                        SideOfPier = PierSide.pierWest
                    Case Else
                        SideOfPier = PierSide.pierUnknown
                End Select
            Else
                Throw New System.Exception("The scope is not connected")
            End If
        End Get
        Set(ByVal value As PierSide)

            'We check if the driver is connected
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

                'We only set the SideOfPier if it is different from current one
                'and in the range we asked.
                Select Case value
                    Case PierSide.pierEast
                        ' A meridian flip is requested only when the stored side is the
                        ' opposite one. If the mount is already on the requested side, or its
                        ' side is missing or unknown, nothing is written.
                        If GetSetting("AstroLink", "AstroGemini", "SideOfPier", "") = "W" Then
                            'We are asking for East but our mount is in West side.
                            'We set MeridianFlip
                            SaveSetting("AstroLink", "AstroGemini", "MeridianFlip", "1")
                        End If
                    Case PierSide.pierWest
                        If GetSetting("AstroLink", "AstroGemini", "SideOfPier", "") = "E" Then
                            'We are asking for West but our mount is in East side.
                            'We set MeridianFlip
                            SaveSetting("AstroLink", "AstroGemini", "MeridianFlip", "1")
                        End If
                    ' pierUnknown and any other value are ignored without an error.
                    Case Else
                        Exit Property
                End Select
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Set
    End Property

    ''' <summary>
    ''' The key name "SideralTime" must match the one the server writes, spelling included. Its
    ''' value is HMS text, converted to hours.
    ''' </summary>
    Public ReadOnly Property SiderealTime() As Double Implements ITelescope.SiderealTime
        Get

            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                'Sidereal time stored in registry is in HMS format so we must convert it to hours.
                SiderealTime = AscomUtil.HMSToHours(GetSetting("AstroLink", "AstroGemini", "SideralTime", "00:00:00"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
    End Property

    Public Property SiteElevation() As Double Implements ITelescope.SiteElevation
        Get

            ' Elevation lives in the settings section only. Unlike latitude and longitude, its
            ' setter raises no SetGeoPosition flag and never checks the connection.
            SiteElevation = Val(GetSetting("AstroGemini", "5.0", "Elevation", "0"))

        End Get
        Set(ByVal Value As Double)

            'We set SiteElevation in meters
            SaveSetting("AstroGemini", "5.0", "Elevation", Replace(Value.ToString, ",", "."))

        End Set
    End Property

    Public Property SiteLatitude() As Double Implements ITelescope.SiteLatitude
        Get

            SiteLatitude = Val(GetSetting("AstroGemini", "5.0", "Latitude", "0"))

        End Get
        Set(ByVal Value As Double)

            'We save the new latitude in the registry.
            SaveSetting("AstroGemini", "5.0", "Latitude", Replace(Value.ToString, ",", "."))

            'If driver is connected we set the new latitude in AstroGemini
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                ' The latitude is stored even when disconnected. The SetGeoPosition flag is
                ' raised only while connected, asking the server to apply the stored position.
                SaveSetting("AstroLink", "AstroGemini", "SetGeoPosition", "1")
            End If

        End Set
    End Property

    Public Property SiteLongitude() As Double Implements ITelescope.SiteLongitude
        Get

            SiteLongitude = Val(GetSetting("AstroGemini", "5.0", "Longitude", "0"))

        End Get
        Set(ByVal Value As Double)

            'We save the new longitude in the registry.
            SaveSetting("AstroGemini", "5.0", "Longitude", Replace(Value.ToString, ",", "."))

            'If driver is connected we set the new longitude in AstroGemini
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                ' As with latitude, the value is stored first, and the server is told to apply
                ' it only while connected.
                SaveSetting("AstroLink", "AstroGemini", "SetGeoPosition", "1")
            End If
        End Set
    End Property

    Public Property SlewSettleTime() As Short Implements ITelescope.SlewSettleTime
        Get
            Throw New ASCOM.PropertyNotImplementedException("SlewSettleTime", False)
        End Get
        Set(ByVal value As Short)
            Throw New ASCOM.PropertyNotImplementedException("SlewSettleTime", True)
        End Set
    End Property

    Public Sub SlewToAltAz(ByVal Azimuth As Double, ByVal Altitude As Double) Implements ITelescope.SlewToAltAz

        'If driver is not connected we reset the exit code and we Exit Sub
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

            Dim AZ As String
            Dim ALT As String

            'We convert AZ and ALT from degrees to DMS
            AZ = AscomUtil.DegreesToDMS(Azimuth, ":", ":", Nothing, 0)
            ALT = AscomUtil.DegreesToDMS(Altitude, ":", ":", Nothing, 0)

            'We set it in the registry so the server can access it
            SaveSetting("AstroLink", "AstroGemini", "TargetAzimuth", AZ)
            SaveSetting("AstroLink", "AstroGemini", "TargetAltitude", ALT)

            'Slew
            SaveSetting("AstroLink", "AstroGemini", "Slewing", "1")
            ' The target keys are written before this flag, and Slewing is set to "1" before
            ' it too, so the loop below and the Slewing property report a slew in progress
            ' even before the server has read the command. The loop ends only when the server
            ' writes Slewing back to "0". It has no timeout, so the caller stays blocked until
            ' then, polling every 500 ms.
            SaveSetting("AstroLink", "AstroGemini", "SlewToAltAz", "1")

            'While AstroLink is slewing we wait.
            Do While GetSetting("AstroLink", "AstroGemini", "Slewing", "0") <> "0"
                AscomUtil.WaitForMilliseconds(500)
            Loop

        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public Sub SlewToAltAzAsync(ByVal Azimuth As Double, ByVal Altitude As Double) Implements ITelescope.SlewToAltAzAsync

        'If driver is not connected we reset the exit code and we Exit Sub
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

            Dim AZ As String
            Dim ALT As String

            'We convert AZ and ALT from degrees to DMS
            AZ = AscomUtil.DegreesToDMS(Azimuth, ":", ":", Nothing, 0)
            ALT = AscomUtil.DegreesToDMS(Altitude, ":", ":", Nothing, 0)

            'We set it in the registry so the server can access it
            SaveSetting("AstroLink", "AstroGemini", "TargetAzimuth", AZ)
            SaveSetting("AstroLink", "AstroGemini", "TargetAltitude", ALT)

            'Slew
            SaveSetting("AstroLink", "AstroGemini", "Slewing", "1")
            ' Returns right after raising the flag. Callers follow progress through the
            ' Slewing property, which reads "1" from this point until the server clears it.
            SaveSetting("AstroLink", "AstroGemini", "SlewToAltAz", "1")

        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public Sub SlewToCoordinates(ByVal RightAscension As Double, ByVal Declination As Double) Implements ITelescope.SlewToCoordinates

        'If driver is connected
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

            Dim RA As String
            Dim DEC As String

            'We convert RA to HMS and DEC to DMS
            RA = AscomUtil.HoursToHMS(RightAscension, ":", ":", Nothing, 0)
            DEC = AscomUtil.DegreesToDMS(Declination, ":", ":", Nothing, 0)

            'We set RA and DEC in the registry so the server can access it
            SaveSetting("AstroLink", "AstroGemini", "TargetRightAscension", RA)
            If Declination >= 0 Then
                ' Only zero and north declinations get an explicit "+"; negative ones keep the
                ' minus sign from the conversion. This gives the signed form that
                ' TargetDeclination reads back, like its default "+90:00:00".
                SaveSetting("AstroLink", "AstroGemini", "TargetDeclination", "+" & DEC)
            Else
                SaveSetting("AstroLink", "AstroGemini", "TargetDeclination", DEC)
            End If

            'Slew
            SaveSetting("AstroLink", "AstroGemini", "Slewing", "1")
            ' Same handshake as SlewToAltAz: the targets, then Slewing "1", then the command
            ' flag. The call does not return until the server writes Slewing back to "0".
            SaveSetting("AstroLink", "AstroGemini", "SlewToTarget", "1")

            'While AstroLink is slewing we wait.
            Do While GetSetting("AstroLink", "AstroGemini", "Slewing", "0") <> "0"
                AscomUtil.WaitForMilliseconds(500)
            Loop
        Else
            Throw New System.Exception("The scope is not connected")
        End If
    End Sub

    Public Sub SlewToCoordinatesAsync(ByVal RightAscension As Double, ByVal Declination As Double) Implements ITelescope.SlewToCoordinatesAsync

        'If driver is connected
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

            Dim RA As String
            Dim DEC As String

            'We convert RA to HMS and DEC to DMS
            RA = AscomUtil.HoursToHMS(RightAscension, ":", ":", Nothing, 0)
            DEC = AscomUtil.DegreesToDMS(Declination, ":", ":", Nothing, 0)

            'We set RA and DEC in the registry so the server can access it
            SaveSetting("AstroLink", "AstroGemini", "TargetRightAscension", RA)
            If Declination >= 0 Then
                SaveSetting("AstroLink", "AstroGemini", "TargetDeclination", "+" & DEC)
            Else
                SaveSetting("AstroLink", "AstroGemini", "TargetDeclination", DEC)
            End If

            'Slew
            SaveSetting("AstroLink", "AstroGemini", "Slewing", "1")
            ' Asynchronous form: it returns once the flag is raised, and Slewing stays "1"
            ' until the server clears it.
            SaveSetting("AstroLink", "AstroGemini", "SlewToTarget", "1")

        Else
            Throw New System.Exception("The scope is not connected")
        End If
    End Sub

    Public Sub SlewToTarget() Implements ITelescope.SlewToTarget

        'If driver is connected
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

            'Slew
            SaveSetting("AstroLink", "AstroGemini", "Slewing", "1")
            ' No target is written here. The server gets whatever the TargetRightAscension and
            ' TargetDeclination keys last held, from the target setters or an earlier slew or
            ' sync.
            SaveSetting("AstroLink", "AstroGemini", "SlewToTarget", "1")

            'While AstroLink is slewing we wait.
            Do While GetSetting("AstroLink", "AstroGemini", "Slewing", "0") <> "0"
                AscomUtil.WaitForMilliseconds(500)
            Loop
        Else
            Throw New System.Exception("The scope is not connected")
        End If
    End Sub

    Public Sub SlewToTargetAsync() Implements ITelescope.SlewToTargetAsync

        'If driver is connected
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            'Slew
            SaveSetting("AstroLink", "AstroGemini", "Slewing", "1")
            ' Returns at once. The stored targets are used, and completion shows up through
            ' the Slewing property.
            SaveSetting("AstroLink", "AstroGemini", "SlewToTarget", "1")
        Else
            Throw New System.Exception("The scope is not connected")
        End If
    End Sub

    Public ReadOnly Property Slewing() As Boolean Implements ITelescope.Slewing
        Get

            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                Slewing = (GetSetting("AstroLink", "AstroGemini", "Slewing", "0") = "1")
            Else
                Throw New System.Exception("The scope is not connected")
            End If
        End Get
    End Property

    Public Sub SyncToAltAz(ByVal Azimuth As Double, ByVal Altitude As Double) Implements ITelescope.SyncToAltAz

        'If driver is connected
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

            Dim AZ As String
            Dim ALT As String

            'We convert AZ and ALT from degrees to DMS
            AZ = AscomUtil.DegreesToDMS(Azimuth, ":", ":", Nothing, 0)
            ALT = AscomUtil.DegreesToDMS(Altitude, ":", ":", Nothing, 0)

            'We set it in the registry so the server can access it
            SaveSetting("AstroLink", "AstroGemini", "TargetAzimuth", AZ)
            ' AltAz and RA/Dec syncs raise the same "Sync" flag; only the target keys written
            ' beforehand differ.
            SaveSetting("AstroLink", "AstroGemini", "TargetAltitude", ALT)

            'Sync
            SaveSetting("AstroLink", "AstroGemini", "Sync", "1")

        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public Sub SyncToCoordinates(ByVal RightAscension As Double, ByVal Declination As Double) Implements ITelescope.SyncToCoordinates

        'If driver is connected
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

            Dim ra As String
            Dim dec As String

            'We convert RA to HMS and DEC to DMS
            ra = AscomUtil.HoursToHMS(RightAscension, ":", ":", Nothing, 0)
            dec = AscomUtil.DegreesToDMS(Declination, ":", ":", Nothing, 0)

            'We set RA and DEC in the registry so the server can access it
            SaveSetting("AstroLink", "AstroGemini", "TargetRightAscension", ra)
            If Declination >= 0 Then
                SaveSetting("AstroLink", "AstroGemini", "TargetDeclination", "+" & dec)
            Else
                SaveSetting("AstroLink", "AstroGemini", "TargetDeclination", dec)
            End If

            'Sync
            SaveSetting("AstroLink", "AstroGemini", "Sync", "1")
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    ''' <summary>
    ''' Syncs to whatever target keys are currently stored; nothing is written except the flag.
    ''' </summary>
    Public Sub SyncToTarget() Implements ITelescope.SyncToTarget

        'If driver is connected
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            'Sync
            SaveSetting("AstroLink", "AstroGemini", "Sync", "1")
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

    Public Property TargetDeclination() As Double Implements ITelescope.TargetDeclination
        Get

            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                ' The default "+90:00:00" is returned when no target declination has ever been
                ' written.
                TargetDeclination = AscomUtil.DMSToDegrees(GetSetting("AstroLink", "AstroGemini", "TargetDeclination", "+90:00:00"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
        Set(ByVal Value As Double)

            'We convert from Deg to DMS and save it in the registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

                Dim dec As String

                dec = AscomUtil.DegreesToDMS(Value, ":", ":", Nothing, 0)

                If Value >= 0 Then
                    ' Same sign rule as the slew and sync methods, since SlewToTarget and
                    ' SyncToTarget use this key as it is stored.
                    SaveSetting("AstroLink", "AstroGemini", "TargetDeclination", "+" & dec)
                Else
                    SaveSetting("AstroLink", "AstroGemini", "TargetDeclination", dec)
                End If
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Set
    End Property

    Public Property TargetRightAscension() As Double Implements ITelescope.TargetRightAscension
        Get
            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                TargetRightAscension = AscomUtil.HMSToHours(GetSetting("AstroLink", "AstroGemini", "TargetRightAscension", "00:00:00"))
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
        Set(ByVal Value As Double)

            'We convert from Hours to HMS and save it in the registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

                Dim ra As String

                ra = AscomUtil.HoursToHMS(Value, ":", ":", Nothing, 0)

                SaveSetting("AstroLink", "AstroGemini", "TargetRightAscension", ra)
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Set
    End Property

    Public Property Tracking() As Boolean Implements ITelescope.Tracking
        Get

            'If driver is connected we get data from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                ' Tracking state is read from "isTracking", while the setter writes its
                ' request to "Tracking". A set does not change the key read here.
                Tracking = (GetSetting("AstroLink", "AstroGemini", "isTracking", "0") = "1")
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
        Set(ByVal Value As Boolean)

            'If driver is connected we save new tracking mode in registry so the server can access it.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then

                If Value = True Then
                    SaveSetting("AstroLink", "AstroGemini", "Tracking", "1")
                Else
                    SaveSetting("AstroLink", "AstroGemini", "Tracking", "0")
                End If
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Set
    End Property

    Public Property TrackingRate() As DriveRates Implements ITelescope.TrackingRate
        Get

            'If driver is connected we first read tracking rate from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                ' The rate is read from "GetTrackingRate", while the setter writes
                ' "TrackingRate". Codes 1 to 3 map to lunar, solar and King. Anything else,
                ' including a missing key, reads as sidereal.
                Select Case GetSetting("AstroLink", "AstroGemini", "GetTrackingRate", "")
                    Case "1"
                        TrackingRate = DriveRates.driveLunar
                    Case "2"
                        TrackingRate = DriveRates.driveSolar
                    Case "3"
                        TrackingRate = DriveRates.driveKing
                    Case Else
                        TrackingRate = DriveRates.driveSidereal

                End Select
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
        Set(ByVal Value As DriveRates)

            'we save the desired tracking rate to the registry, so the server can set the tracking rate.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                Select Case Value
                    Case DriveRates.driveSidereal
                        ' Codes written are 0 sidereal, 1 lunar, 2 solar and 3 King. Any other
                        ' DriveRates value writes nothing.
                        SaveSetting("AstroLink", "AstroGemini", "TrackingRate", "0")
                    Case DriveRates.driveLunar
                        SaveSetting("AstroLink", "AstroGemini", "TrackingRate", "1")
                    Case DriveRates.driveSolar
                        SaveSetting("AstroLink", "AstroGemini", "TrackingRate", "2")
                    Case DriveRates.driveKing
                        SaveSetting("AstroLink", "AstroGemini", "TrackingRate", "3")
                    Case Else
                        Exit Property
                End Select
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Set
    End Property

    Public ReadOnly Property TrackingRates() As ITrackingRates Implements ITelescope.TrackingRates
        Get
            TrackingRates = m_TrackingRates
        End Get
    End Property

    Public Property UTCDate() As Date Implements ITelescope.UTCDate
        Get

            'If driver is connected we first read Time and Date from AstroGemini, then we read UTC value from registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                SaveSetting("AstroLink", "AstroGemini", "GetUtc", "FromGemini")
                ' Asks the server to refresh the UTC key from the mount, then waits a fixed
                ' 750 ms before reading. There is no acknowledgement, so whatever the key
                ' holds at that moment is returned, or the default if it was never written.
                Thread.Sleep(750)
                UTCDate = Date.ParseExact(GetSetting("AstroLink", "AstroGemini", "UTC", "01/01/2000 00:00:00"), "dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture)
            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Get
        Set(ByVal Value As Date)

            'We save UTC Date in the registry.
            If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
                ' "FromPC" marks the UTC value as coming from this side. The value below is
                ' written day first, with a 24-hour clock (HH).
                SaveSetting("AstroLink", "AstroGemini", "GetUtc", "FromPC")
                'AstroGemini is expecting dd/MM/yyyy format.
                SaveSetting("AstroLink", "AstroGemini", "UTC", Value.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture))

            Else
                Throw New System.Exception("The scope is not connected")
            End If

        End Set
    End Property

    Public Sub Unpark() Implements ITelescope.Unpark

        'If driver is not connected we reset the exit code and we exit Sub
        If (GetSetting("AstroLink", "AstroGemini", "Connected", "0") = "1") Then
            ' Unpark is sent as a tracking-on request through the "Tracking" key; no separate
            ' unpark flag exists. AtPark reflects the "AtPark" key, which this method does not
            ' touch.
            SaveSetting("AstroLink", "AstroGemini", "Tracking", "1")
        Else
            Throw New System.Exception("The scope is not connected")
        End If

    End Sub

#End Region

End Class
