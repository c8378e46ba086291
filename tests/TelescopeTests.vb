Imports ASCOM.AstroGeminiLink
Imports ASCOM.Interface
Imports Microsoft.Win32

'
' One test for each thing the driver does, through Telescope as a client uses it.
'
Public Class TelescopeTests
    Inherits MountTest

    ''' <summary>
    ''' Registering creates the Chooser key under the current user with AstroGemini as its default
    ''' value. Unregistering removes the whole key, so OpenSubKey returns Nothing.
    ''' </summary>
    <Fact> Public Sub RegistersWithTheChooser()
        Const DriverKey As String = "Software\ASCOM\Telescope Drivers\ASCOM.AstroGeminiLink.Telescope"
        Telescope.RegisterASCOM(GetType(Telescope))
        Assert.Equal("AstroGemini", Registry.CurrentUser.OpenSubKey(DriverKey).GetValue(""))
        Telescope.UnregisterASCOM(GetType(Telescope))
        Assert.Null(Registry.CurrentUser.OpenSubKey(DriverKey))
    End Sub

    ''' <summary>
    ''' Connected follows AstroGemini's own Connected key. Setting it to True succeeds while the key
    ''' reads 1, and the getter turns False as soon as the key reads 0. Setting True after that
    ''' throws.
    ''' </summary>
    <Fact> Public Sub ConnectsOnlyWhileAstroGeminiIs()
        Scope.Connected = True
        Assert.True(Scope.Connected)
        SetKey("Connected", "0")
        Assert.False(Scope.Connected)
        Assert.Equal("AstroGemini is not connected", Assert.Throws(Of Exception)(Sub() Scope.Connected = True).Message)
    End Sub

    ''' <summary>
    ''' DriverVersion must be two numbers joined by a dot, and DriverInfo must contain it after
    ''' "Versione ". Every Can flag is True except the two rate setters, and only the primary and
    ''' secondary axes can move.
    ''' </summary>
    <Fact> Public Sub TellsIdentityAndCapabilities()
        Assert.Equal("AstroGemini 5", Scope.Name)
        Assert.Contains("AstroGemini 5", Scope.Description)
        Assert.Matches("^\d+\.\d+$", Scope.DriverVersion)
        Assert.Contains("Versione " & Scope.DriverVersion, Scope.DriverInfo)
        Assert.Equal(2S, Scope.InterfaceVersion)
        Assert.Equal(AlignmentModes.algGermanPolar, Scope.AlignmentMode)
        Assert.True(Scope.CanFindHome And Scope.CanPark And Scope.CanPulseGuide And Scope.CanSetGuideRates And
                    Scope.CanSetPark And Scope.CanSetPierSide And Scope.CanSetTracking And Scope.CanSlew And
                    Scope.CanSlewAltAz And Scope.CanSlewAltAzAsync And Scope.CanSlewAsync And Scope.CanSync And
                    Scope.CanSyncAltAz And Scope.CanUnpark)
        Assert.False(Scope.CanSetDeclinationRate Or Scope.CanSetRightAscensionRate)
        Assert.True(Scope.CanMoveAxis(TelescopeAxes.axisPrimary) And Scope.CanMoveAxis(TelescopeAxes.axisSecondary))
        Assert.False(Scope.CanMoveAxis(TelescopeAxes.axisTertiary))
    End Sub

    ''' <summary>
    ''' Positions are read from sexagesimal text keys: 05:30:00 is 5.5 hours and -10:15:00 is -10.25
    ''' degrees. SiderealTime comes from the key named SideralTime, and W reads as pierWest.
    ''' </summary>
    <Fact> Public Sub ReadsWhereTheMountPoints()
        SetKey("RightAscension", "05:30:00")
        SetKey("Declination", "-10:15:00")
        SetKey("Altitude", "+45:30:00")
        SetKey("Azimuth", "200:15:00")
        SetKey("SideralTime", "12:45:00")
        SetKey("SideOfPier", "W")
        Assert.Equal(5.5, Scope.RightAscension, 6)
        Assert.Equal(-10.25, Scope.Declination, 6)
        Assert.Equal(45.5, Scope.Altitude, 6)
        Assert.Equal(200.25, Scope.Azimuth, 6)
        Assert.Equal(12.75, Scope.SiderealTime, 6)
        Assert.Equal(PierSide.pierWest, Scope.SideOfPier)
    End Sub

    ''' <summary>
    ''' The optics keys are in millimetres and the properties return metres. Diameter 200 gives 0.2
    ''' m and an area of pi times 0.1 squared, which is the full circle because Obstruction is 0.
    ''' FocalLen 2000 gives 2 m.
    ''' </summary>
    <Fact> Public Sub ReadsTheOptics()
        SaveSetting("AstroGemini", "5.0", "Diameter", "200")
        SaveSetting("AstroGemini", "5.0", "Obstruction", "0")
        SaveSetting("AstroGemini", "5.0", "FocalLen", "2000")
        Assert.Equal(0.2, Scope.ApertureDiameter, 6)
        Assert.Equal(0.1 ^ 2 * Math.PI, Scope.ApertureArea, 6)
        Assert.Equal(2.0, Scope.FocalLength, 6)
    End Sub

    ''' <summary>
    ''' Setting the site raises SetGeoPosition and stores the latitude as text in AstroGemini's own
    ''' 5.0 section. The getters return the doubles as they were set.
    ''' </summary>
    <Fact> Public Sub SetsTheSite()
        Scope.SiteLatitude = 45.5
        Scope.SiteLongitude = -7.25
        Scope.SiteElevation = 300
        Assert.Equal("1", Key("SetGeoPosition"))
        Assert.Equal("45.5", GetSetting("AstroGemini", "5.0", "Latitude"))
        Assert.Equal(45.5, Scope.SiteLatitude)
        Assert.Equal(-7.25, Scope.SiteLongitude)
        Assert.Equal(300.0, Scope.SiteElevation)
    End Sub

    ''' <summary>
    ''' The blocking slew writes both targets, raises SlewToTarget and returns only after Slewing is
    ''' cleared. The async form must return at once with Slewing already True, before anything
    ''' answers it.
    ''' </summary>
    <Fact> Public Sub SlewsToCoordinates()
        AnswerSlew("SlewToTarget", Sub() Scope.SlewToCoordinates(5.5, 20.25))
        Assert.Equal("05:30:00", Key("TargetRightAscension"))
        Assert.Equal("+20:15:00", Key("TargetDeclination"))
        ' Slewing reads False because AnswerSlew wrote Slewing=0 to end the blocking call.
        Assert.False(Scope.Slewing)
        Scope.SlewToCoordinatesAsync(6.5, 30)
        Assert.True(Scope.Slewing)
        Assert.Equal("06:30:00", Key("TargetRightAscension"))
    End Sub

    <Fact> Public Sub SlewsToTheTarget()
        Scope.TargetRightAscension = 5.5
        Scope.TargetDeclination = 20.25
        Assert.Equal(5.5, Scope.TargetRightAscension, 6)
        Assert.Equal(20.25, Scope.TargetDeclination, 6)
        AnswerSlew("SlewToTarget", Sub() Scope.SlewToTarget())
        ' The flag is cleared by hand, so the check below proves that SlewToTargetAsync raised it
        ' again rather than finding the old 1.
        SetKey("SlewToTarget", "0")
        Scope.SlewToTargetAsync()
        Assert.Equal("1", Key("SlewToTarget"))
        Assert.True(Scope.Slewing)
    End Sub

    ''' <summary>
    ''' Alt-az targets are written without a sign, so 45.5 degrees of altitude becomes 45:30:00,
    ''' while a north declination gets a +.
    ''' </summary>
    <Fact> Public Sub SlewsToAltAz()
        AnswerSlew("SlewToAltAz", Sub() Scope.SlewToAltAz(200.25, 45.5))
        Assert.Equal("200:15:00", Key("TargetAzimuth"))
        Assert.Equal("45:30:00", Key("TargetAltitude"))
        SetKey("SlewToAltAz", "0")
        Scope.SlewToAltAzAsync(10, 20)
        Assert.Equal("1", Key("SlewToAltAz"))
        Assert.True(Scope.Slewing)
    End Sub

    <Fact> Public Sub AbortsASlew()
        Scope.AbortSlew()
        Assert.Equal("1", Key("AbortSlew"))
    End Sub

    ''' <summary>
    ''' Every sync form raises the same Sync flag. The test resets it between calls so that each
    ''' assertion sees only that call's own write.
    ''' </summary>
    <Fact> Public Sub Syncs()
        Scope.SyncToCoordinates(5.5, -10.25)
        Assert.Equal("05:30:00", Key("TargetRightAscension"))
        Assert.Equal("-10:15:00", Key("TargetDeclination"))
        Assert.Equal("1", Key("Sync"))
        SetKey("Sync", "0")
        Scope.SyncToAltAz(200.25, 45.5)
        Assert.Equal("200:15:00", Key("TargetAzimuth"))
        Assert.Equal("1", Key("Sync"))
        SetKey("Sync", "0")
        Scope.SyncToTarget()
        Assert.Equal("1", Key("Sync"))
    End Sub

    ''' <summary>
    ''' AtPark and AtHome both follow the one AtPark key, so setting it to 1 makes both True. Unpark
    ''' is expected to turn tracking on by writing Tracking=1.
    ''' </summary>
    <Fact> Public Sub ParksAndFindsHome()
        Scope.Park()
        Scope.SetPark()
        Scope.FindHome()
        Assert.Equal("1", Key("Park"))
        Assert.Equal("1", Key("SetPark"))
        Assert.Equal("1", Key("FindHome"))
        Assert.False(Scope.AtPark Or Scope.AtHome)
        SetKey("AtPark", "1")
        Assert.True(Scope.AtPark And Scope.AtHome)
        Scope.Unpark()
        Assert.Equal("1", Key("Tracking"))
    End Sub

    ''' <summary>
    ''' The primary axis has one rate range with Maximum above Minimum, and the tertiary axis has
    ''' none. A positive primary rate moves east and writes the speed as given.
    ''' </summary>
    <Fact> Public Sub MovesAnAxis()
        Dim Rates As IAxisRates = Scope.AxisRates(TelescopeAxes.axisPrimary)
        Assert.Equal(1, Rates.Count)
        Assert.True(Rates(1).Maximum > Rates(1).Minimum)
        Assert.Equal(0, Scope.AxisRates(TelescopeAxes.axisTertiary).Count)
        Scope.MoveAxis(TelescopeAxes.axisPrimary, 1.5)
        Assert.Equal("1.5", Key("MoveSpeed"))
        Assert.Equal("E", Key("Move"))
    End Sub

    ''' <summary>
    ''' PulseGuide only posts the request. IsPulseGuiding follows AstroGemini's IsPulseGuiding key,
    ''' not the request.
    ''' </summary>
    <Fact> Public Sub PulseGuides()
        Scope.PulseGuide(GuideDirections.guideNorth, 500)
        Assert.Equal("n500", Key("PulseGuide"))
        Assert.False(Scope.IsPulseGuiding)
        SetKey("IsPulseGuiding", "1")
        Assert.True(Scope.IsPulseGuiding)
    End Sub

    ''' <summary>
    ''' Both guide rates read the single GuideRate key, and either setter writes the single
    ''' SetGuideRate key, so the last setter called wins.
    ''' </summary>
    <Fact> Public Sub SetsGuideRates()
        SetKey("GuideRate", "0.004")
        Assert.Equal(0.004, Scope.GuideRateRightAscension)
        Assert.Equal(0.004, Scope.GuideRateDeclination)
        Scope.GuideRateDeclination = 0.003
        Assert.Equal("0.003", Key("SetGuideRate"))
        Scope.GuideRateRightAscension = 0.002
        Assert.Equal("0.002", Key("SetGuideRate"))
    End Sub

    ''' <summary>
    ''' Tracking is read from isTracking but written to Tracking. The rate goes out as code 1 for
    ''' lunar and comes back from GetTrackingRate.
    ''' </summary>
    <Fact> Public Sub Tracks()
        SetKey("isTracking", "1")
        Assert.True(Scope.Tracking)
        Scope.Tracking = False
        Assert.Equal("0", Key("Tracking"))
        Scope.TrackingRate = DriveRates.driveLunar
        Assert.Equal("1", Key("TrackingRate"))
        SetKey("GetTrackingRate", "1")
        Assert.Equal(DriveRates.driveLunar, Scope.TrackingRate)
        Assert.Equal(4, Scope.TrackingRates.Count)
        Assert.Equal(DriveRates.driveKing, Scope.TrackingRates(4))
    End Sub

    ''' <summary>
    ''' Refraction is read from DoesRefraction but written to SetRefraction, so setting it leaves
    ''' the getter unchanged until DoesRefraction changes.
    ''' </summary>
    <Fact> Public Sub SetsRefraction()
        SetKey("DoesRefraction", "1")
        Assert.True(Scope.DoesRefraction)
        Scope.DoesRefraction = False
        Assert.Equal("0", Key("SetRefraction"))
    End Sub

    ''' <summary>
    ''' Setting UTCDate writes the time to UTC as day/month/year with a 24-hour clock and sets
    ''' GetUtc to FromPC. Reading it sets GetUtc to FromGemini and must return the same time.
    ''' </summary>
    <Fact> Public Sub SetsAndReadsTheMountTime()
        Dim Time As New Date(2026, 12, 15, 22, 5, 0)
        Scope.UTCDate = Time
        Assert.Equal("FromPC", Key("GetUtc"))
        Assert.Equal("15/12/2026 22:05:00", Key("UTC"))
        Assert.Equal(Time, Scope.UTCDate)
        Assert.Equal("FromGemini", Key("GetUtc"))
        ' The second write runs under a culture with other date separators and must produce the
        ' same text, so the format cannot follow the current culture. The Finally restores the
        ' culture even if the setter throws.
        Dim Culture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
        Globalization.CultureInfo.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Scope.UTCDate = Time
        Finally
            Globalization.CultureInfo.CurrentCulture = Culture
        End Try
        Assert.Equal("15/12/2026 22:05:00", Key("UTC"))
    End Sub

    ''' <summary>
    ''' The current side W and the requested east differ, so a flip is asked.
    ''' </summary>
    <Fact> Public Sub FlipsTheMeridian()
        SetKey("SideOfPier", "W")
        Scope.SideOfPier = PierSide.pierEast
        Assert.Equal("1", Key("MeridianFlip"))
    End Sub

    ''' <summary>
    ''' With no EquatorialSystem key the system is J2000. Codes 1 and 0 map to the enum members with
    ''' the same values.
    ''' </summary>
    <Fact> Public Sub TellsTheCoordinateSystem()
        Assert.Equal(EquatorialCoordinateType.equJ2000, Scope.EquatorialSystem)
        SetKey("EquatorialSystem", "1")
        Assert.Equal(EquatorialCoordinateType.equLocalTopocentric, Scope.EquatorialSystem)
        SetKey("EquatorialSystem", "0")
        Assert.Equal(EquatorialCoordinateType.equOther, Scope.EquatorialSystem)
    End Sub

    ''' <summary>
    ''' SetupDialog is expected to block while its form is open, so a Windows Forms timer finds the
    ''' open SetupDialogForm and clicks its AcceptButton. Exactly one tick may find the form, which
    ''' proves the OK click closed it; the Else branch closes it anyway, so a form that stays open
    ''' cannot hang the test.
    ''' </summary>
    <Fact> Public Sub ShowsTheSetupDialog()
        Dim Clicks As Integer = 0
        Dim Clicker As New Timer With {.Interval = 200}
        AddHandler Clicker.Tick, Sub()
                                     Dim Dialog As Form = Application.OpenForms.OfType(Of SetupDialogForm)().FirstOrDefault()
                                     If Dialog Is Nothing Then Return
                                     Clicks += 1
                                     If Clicks = 1 Then Dialog.AcceptButton.PerformClick() Else Dialog.Close()
                                 End Sub
        Clicker.Start()
        Scope.SetupDialog()
        ' The timer is disposed only after SetupDialog returns, which stops any further ticks.
        Clicker.Dispose()
        Assert.Equal(1, Clicks)
    End Sub

End Class
