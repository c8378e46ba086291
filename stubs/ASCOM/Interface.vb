' Stand-in for the ASCOM platform's telescope interfaces (ASCOM.Interface), which no registry
' serves here. It holds only what the driver implements and what a client reads of it.
Namespace ASCOM.Interface

    ''' <summary>
    ''' Holds only algGermanPolar, and here its value is 0. The platform's enum also has algAltAz
    ''' and algPolar, which puts algGermanPolar at 2.
    ''' </summary>
    Public Enum AlignmentModes
        algGermanPolar
    End Enum

    Public Enum TelescopeAxes
        axisPrimary
        axisSecondary
        axisTertiary
    End Enum

    Public Enum DriveRates
        driveSidereal
        driveLunar
        driveSolar
        driveKing
    End Enum

    Public Enum PierSide
        pierUnknown = -1
        pierEast = 0
        pierWest = 1
    End Enum

    Public Enum GuideDirections
        guideNorth
        guideSouth
        guideEast
        guideWest
    End Enum

    ''' <summary>
    ''' Lacks the platform's equJ2050 and equB1950. The three members kept here have the platform's
    ''' values 0 to 2.
    ''' </summary>
    Public Enum EquatorialCoordinateType
        equOther
        equLocalTopocentric
        equJ2000
    End Enum

    ' A range of axis rates in degrees per second.
    Public Interface IRate
        ReadOnly Property Minimum() As Double
        ReadOnly Property Maximum() As Double
    End Interface

    ' The rates an axis moves at; Item counts from 1.
    Public Interface IAxisRates
        Inherits IEnumerable
        ReadOnly Property Count() As Integer
        Default ReadOnly Property Item(ByVal Index As Integer) As IRate
    End Interface

    ' The tracking rates a mount offers; Item counts from 1.
    Public Interface ITrackingRates
        Inherits IEnumerable
        ReadOnly Property Count() As Integer
        Default ReadOnly Property Item(ByVal Index As Integer) As DriveRates
    End Interface

    Public Interface ITelescope
        Sub AbortSlew()
        ReadOnly Property AlignmentMode() As AlignmentModes
        ReadOnly Property Altitude() As Double
        ReadOnly Property ApertureArea() As Double
        ReadOnly Property ApertureDiameter() As Double
        ReadOnly Property AtHome() As Boolean
        ReadOnly Property AtPark() As Boolean
        Function AxisRates(ByVal Axis As TelescopeAxes) As IAxisRates
        ReadOnly Property Azimuth() As Double
        ReadOnly Property CanFindHome() As Boolean
        Function CanMoveAxis(ByVal Axis As TelescopeAxes) As Boolean
        ReadOnly Property CanPark() As Boolean
        ReadOnly Property CanPulseGuide() As Boolean
        ReadOnly Property CanSetDeclinationRate() As Boolean
        ReadOnly Property CanSetGuideRates() As Boolean
        ReadOnly Property CanSetPark() As Boolean
        ReadOnly Property CanSetPierSide() As Boolean
        ReadOnly Property CanSetRightAscensionRate() As Boolean
        ReadOnly Property CanSetTracking() As Boolean
        ReadOnly Property CanSlew() As Boolean
        ReadOnly Property CanSlewAltAz() As Boolean
        ReadOnly Property CanSlewAltAzAsync() As Boolean
        ReadOnly Property CanSlewAsync() As Boolean
        ReadOnly Property CanSync() As Boolean
        ReadOnly Property CanSyncAltAz() As Boolean
        ReadOnly Property CanUnpark() As Boolean
        Sub CommandBlind(ByVal Command As String, Optional ByVal Raw As Boolean = False)
        Function CommandBool(ByVal Command As String, Optional ByVal Raw As Boolean = False) As Boolean
        Function CommandString(ByVal Command As String, Optional ByVal Raw As Boolean = False) As String
        Property Connected() As Boolean
        ReadOnly Property Declination() As Double
        Property DeclinationRate() As Double
        ReadOnly Property Description() As String
        Function DestinationSideOfPier(ByVal RightAscension As Double, ByVal Declination As Double) As PierSide
        Property DoesRefraction() As Boolean
        ReadOnly Property DriverInfo() As String
        ReadOnly Property DriverVersion() As String
        ReadOnly Property EquatorialSystem() As EquatorialCoordinateType
        Sub FindHome()
        ReadOnly Property FocalLength() As Double
        Property GuideRateDeclination() As Double
        Property GuideRateRightAscension() As Double
        ReadOnly Property InterfaceVersion() As Short
        ReadOnly Property IsPulseGuiding() As Boolean
        Sub MoveAxis(ByVal Axis As TelescopeAxes, ByVal Rate As Double)
        ReadOnly Property Name() As String
        Sub Park()
        Sub PulseGuide(ByVal Direction As GuideDirections, ByVal Duration As Integer)
        ReadOnly Property RightAscension() As Double
        Property RightAscensionRate() As Double
        Sub SetPark()
        Sub SetupDialog()
        Property SideOfPier() As PierSide
        ReadOnly Property SiderealTime() As Double
        Property SiteElevation() As Double
        Property SiteLatitude() As Double
        Property SiteLongitude() As Double
        Property SlewSettleTime() As Short
        Sub SlewToAltAz(ByVal Azimuth As Double, ByVal Altitude As Double)
        Sub SlewToAltAzAsync(ByVal Azimuth As Double, ByVal Altitude As Double)
        Sub SlewToCoordinates(ByVal RightAscension As Double, ByVal Declination As Double)
        Sub SlewToCoordinatesAsync(ByVal RightAscension As Double, ByVal Declination As Double)
        Sub SlewToTarget()
        Sub SlewToTargetAsync()
        ReadOnly Property Slewing() As Boolean
        Sub SyncToAltAz(ByVal Azimuth As Double, ByVal Altitude As Double)
        Sub SyncToCoordinates(ByVal RightAscension As Double, ByVal Declination As Double)
        Sub SyncToTarget()
        Property TargetDeclination() As Double
        Property TargetRightAscension() As Double
        Property Tracking() As Boolean
        Property TrackingRate() As DriveRates
        ReadOnly Property TrackingRates() As ITrackingRates
        Property UTCDate() As Date
        Sub Unpark()
    End Interface

End Namespace
