' Stand-in for AstroGemini 5, the program that drives the Gemini mount. It answers only the
' handshakes the driver waits on, through the same GetSetting/SaveSetting keys: it reports
' itself connected and ends slews by moving the position keys to the targets. Every other
' request stays in its key, as the real program would find it; no mount is simulated.
Module Program

    Private Const App As String = "AstroLink"
    Private Const Section As String = "AstroGemini"
    Private Stopping As Boolean

    Sub Main()
        AddHandler Console.CancelKeyPress, AddressOf OnCancel
        SaveSetting(App, Section, "Connected", "1")
        Console.WriteLine("AstroGemini stand-in connected; Ctrl+C stops it.")

        Do Until Stopping
            If Answer("SlewToTarget") Then
                Move("TargetRightAscension", "RightAscension")
                Move("TargetDeclination", "Declination")
                EndSlew("SlewToTarget", "RightAscension", "Declination")
            End If
            If Answer("SlewToAltAz") Then
                Move("TargetAzimuth", "Azimuth")
                Move("TargetAltitude", "Altitude")
                EndSlew("SlewToAltAz", "Azimuth", "Altitude")
            End If
            If Answer("AbortSlew") Then
                SaveSetting(App, Section, "Slewing", "0")
                Console.WriteLine("AbortSlew: slew ended")
            End If
            Threading.Thread.Sleep(200)
        Loop

        SaveSetting(App, Section, "Connected", "0")
        Console.WriteLine("AstroGemini stand-in disconnected.")
    End Sub

    ' True when the request flag is raised; it is cleared at once.
    Private Function Answer(ByVal Request As String) As Boolean
        If GetSetting(App, Section, Request, "0") <> "1" Then Return False
        SaveSetting(App, Section, Request, "0")
        Return True
    End Function

    Private Sub Move(ByVal Target As String, ByVal Position As String)
        SaveSetting(App, Section, Position, GetSetting(App, Section, Target, ""))
    End Sub

    Private Sub EndSlew(ByVal Request As String, ByVal First As String, ByVal Second As String)
        SaveSetting(App, Section, "Slewing", "0")
        Console.WriteLine(Request & ": now at " & GetSetting(App, Section, First, "") & " " & GetSetting(App, Section, Second, ""))
    End Sub

    Private Sub OnCancel(ByVal sender As Object, ByVal e As ConsoleCancelEventArgs)
        e.Cancel = True
        Stopping = True
    End Sub

End Module
