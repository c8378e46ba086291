Imports ASCOM.Interface

'
' The rules the driver's members rest on.
'
Public Class RuleTests
    Inherits MountTest

    ''' <summary>
    ''' Once the Connected key reads 0, every action and every reading below must throw an Exception
    ''' with exactly this message. Assert.Throws(Of Exception) accepts only that exact type, not a
    ''' subclass.
    ''' </summary>
    <Fact> Public Sub ConnectedOnlyMembersThrowWhileDisconnected()
        ' The base constructor wrote Connected as 1. Clearing it here is what makes every member
        ' below find AstroGemini disconnected.
        SetKey("Connected", "0")
        Dim Members As Action() = {
            Sub() Scope.AbortSlew(), Sub() Scope.FindHome(), Sub() Scope.Park(), Sub() Scope.SetPark(), Sub() Scope.Unpark(),
            Sub() Scope.MoveAxis(TelescopeAxes.axisPrimary, 1), Sub() Scope.PulseGuide(GuideDirections.guideNorth, 1),
            Sub() Scope.SlewToAltAz(1, 1), Sub() Scope.SlewToAltAzAsync(1, 1), Sub() Scope.SlewToCoordinates(1, 1),
            Sub() Scope.SlewToCoordinatesAsync(1, 1), Sub() Scope.SlewToTarget(), Sub() Scope.SlewToTargetAsync(),
            Sub() Scope.SyncToAltAz(1, 1), Sub() Scope.SyncToCoordinates(1, 1), Sub() Scope.SyncToTarget(),
            Sub() Scope.DoesRefraction = True, Sub() Scope.GuideRateDeclination = 1, Sub() Scope.GuideRateRightAscension = 1,
            Sub() Scope.SideOfPier = PierSide.pierEast, Sub() Scope.TargetDeclination = 1, Sub() Scope.TargetRightAscension = 1,
            Sub() Scope.Tracking = True, Sub() Scope.TrackingRate = DriveRates.driveLunar, Sub() Scope.UTCDate = Date.Now}
        ' Getters return different types, so each one is boxed in a Func(Of Object). That lets all
        ' of them go through one Assert.Throws loop.
        Dim Readings As Func(Of Object)() = {
            Function() Scope.Altitude, Function() Scope.AtHome, Function() Scope.AtPark, Function() Scope.Azimuth,
            Function() Scope.Declination, Function() Scope.GuideRateDeclination, Function() Scope.GuideRateRightAscension,
            Function() Scope.IsPulseGuiding, Function() Scope.RightAscension, Function() Scope.SideOfPier,
            Function() Scope.SiderealTime, Function() Scope.Slewing, Function() Scope.TargetDeclination,
            Function() Scope.TargetRightAscension, Function() Scope.Tracking, Function() Scope.TrackingRate, Function() Scope.UTCDate}
        For Each Member As Action In Members
            Assert.Equal("The scope is not connected", Assert.Throws(Of Exception)(Member).Message)
        Next
        For Each Reading As Func(Of Object) In Readings
            Assert.Equal("The scope is not connected", Assert.Throws(Of Exception)(Reading).Message)
        Next
        ' The site is stored all the same, but AstroGemini is not asked to apply it.
        Scope.SiteLatitude = 10
        Assert.Equal(10.0, Scope.SiteLatitude)
        ' Key falls back to an empty string, so an empty result means no SetGeoPosition request
        ' was ever written.
        Assert.Equal("", Key("SetGeoPosition"))
    End Sub

    ''' <summary>
    ''' Declinations are written as sign, degrees, minutes and seconds. Zero counts as north and
    ''' gets a +. -0.5 degrees is 30 arcminutes south, so it becomes -00:30:00 and reads back as
    ''' -0.5 to six places.
    ''' </summary>
    <Fact> Public Sub NorthDeclinationsGetAPlusAndSouthKeepTheirMinus()
        Scope.TargetDeclination = 0
        Assert.Equal("+00:00:00", Key("TargetDeclination"))
        Scope.TargetDeclination = -0.5
        Assert.Equal("-00:30:00", Key("TargetDeclination"))
        Assert.Equal(-0.5, Scope.TargetDeclination, 6)
        ' SlewToCoordinatesAsync and SyncToCoordinates must format the declination the same way as
        ' the TargetDeclination setter, and write it to the same key.
        Scope.SlewToCoordinatesAsync(1, 20)
        Assert.Equal("+20:00:00", Key("TargetDeclination"))
        Scope.SyncToCoordinates(1, -20)
        Assert.Equal("-20:00:00", Key("TargetDeclination"))
    End Sub

    ''' <summary>
    ''' Each DriveRates value is written to TrackingRate as its integer code. It is read back from
    ''' the separate GetTrackingRate key, which the test fills in as AstroGemini would.
    ''' </summary>
    <Fact> Public Sub TrackingRatesTravelAsCodes()
        Dim Rates As DriveRates() = {DriveRates.driveSidereal, DriveRates.driveLunar, DriveRates.driveSolar, DriveRates.driveKing}
        For Code As Integer = 0 To 3
            Scope.TrackingRate = Rates(Code)
            Assert.Equal(CStr(Code), Key("TrackingRate"))
            SetKey("GetTrackingRate", CStr(Code))
            Assert.Equal(Rates(Code), Scope.TrackingRate)
        Next
        ' Code 7 lies outside 0 to 3 and is expected to read back as driveSidereal rather than
        ' throw.
        SetKey("GetTrackingRate", "7")
        Assert.Equal(DriveRates.driveSidereal, Scope.TrackingRate)
    End Sub

    ''' <summary>
    ''' MoveSpeed holds the absolute rate and Move holds a direction letter. The primary axis writes
    ''' W for a negative rate (E for a positive one, as in MovesAnAxis), and the secondary axis
    ''' writes N or S.
    ''' </summary>
    <Fact> Public Sub MovesAndPulsesWriteTheirDirectionLetters()
        Scope.MoveAxis(TelescopeAxes.axisPrimary, -2.5)
        Assert.Equal("2.5", Key("MoveSpeed"))
        Assert.Equal("W", Key("Move"))
        Scope.MoveAxis(TelescopeAxes.axisSecondary, 1)
        Assert.Equal("N", Key("Move"))
        Scope.MoveAxis(TelescopeAxes.axisSecondary, -1)
        Assert.Equal("S", Key("Move"))
        ' A tertiary move still writes its speed, 3, but Move keeps the S from the previous call,
        ' so no letter is written for this axis.
        Scope.MoveAxis(TelescopeAxes.axisTertiary, 3)
        Assert.Equal("3", Key("MoveSpeed"))
        Assert.Equal("S", Key("Move"))
        ' The request is the lower-case first letter of the direction followed by the duration, so
        ' guideSouth with 100 gives s100.
        Scope.PulseGuide(GuideDirections.guideSouth, 100)
        Assert.Equal("s100", Key("PulseGuide"))
        Scope.PulseGuide(GuideDirections.guideEast, 200)
        Assert.Equal("e200", Key("PulseGuide"))
        Scope.PulseGuide(GuideDirections.guideWest, 300)
        Assert.Equal("w300", Key("PulseGuide"))
    End Sub

    ''' <summary>
    ''' Diameter 40 and Obstruction 30 give the full circle of radius 0.02 m less a central circle
    ''' of radius 0.006 m. So Obstruction works as a percentage of the diameter: 30% of 40 mm is 12
    ''' mm across, or a 6 mm radius.
    ''' </summary>
    <Fact> Public Sub ApertureAreaLeavesOutTheObstruction()
        SaveSetting("AstroGemini", "5.0", "Diameter", "40")
        SaveSetting("AstroGemini", "5.0", "Obstruction", "30")
        Assert.Equal(0.02 ^ 2 * Math.PI - 0.006 ^ 2 * Math.PI, Scope.ApertureArea, 9)
    End Sub

    ''' <summary>
    ''' A flip is requested only when a known current side differs from the requested one. East to
    ''' east writes nothing and east to west writes MeridianFlip=1. A SideOfPier key of ? reads as
    ''' pierUnknown, and then no flip is requested.
    ''' </summary>
    <Fact> Public Sub MeridianFlipIsAskedOnlyFromTheOppositeSide()
        SetKey("SideOfPier", "E")
        Scope.SideOfPier = PierSide.pierEast
        Assert.Equal("", Key("MeridianFlip"))
        Scope.SideOfPier = PierSide.pierWest
        Assert.Equal("1", Key("MeridianFlip"))
        SetKey("MeridianFlip", "")
        SetKey("SideOfPier", "?")
        Assert.Equal(PierSide.pierUnknown, Scope.SideOfPier)
        Scope.SideOfPier = PierSide.pierWest
        Assert.Equal("", Key("MeridianFlip"))
    End Sub

    ''' <summary>
    ''' These members run while connected and must throw the not-implemented exceptions, not the
    ''' plain Exception used for a disconnected scope.
    ''' </summary>
    <Fact> Public Sub UnsupportedMembersSaySo()
        Assert.Throws(Of ASCOM.MethodNotImplementedException)(Sub() Scope.CommandBlind("x"))
        Assert.Throws(Of ASCOM.MethodNotImplementedException)(Function() Scope.CommandBool("x"))
        Assert.Throws(Of ASCOM.MethodNotImplementedException)(Function() Scope.CommandString("x"))
        Assert.Throws(Of ASCOM.MethodNotImplementedException)(Function() Scope.DestinationSideOfPier(1, 1))
        Assert.Throws(Of ASCOM.PropertyNotImplementedException)(Function() Scope.DeclinationRate)
        Assert.Throws(Of ASCOM.PropertyNotImplementedException)(Sub() Scope.RightAscensionRate = 1)
        Assert.Throws(Of ASCOM.PropertyNotImplementedException)(Function() Scope.SlewSettleTime)
    End Sub

End Class
