Imports ASCOM.AstroGeminiLink

' The tests share one registry section, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'
' Each test starts with an empty AstroLink section and plays AstroGemini's part: it writes the
' status keys AstroGemini would write and reads the requests the driver leaves.
'
Public MustInherit Class MountTest

    Protected Scope As New Telescope

    Public Sub New()
        Try
            DeleteSetting("AstroLink")
        Catch Ex As ArgumentException
        End Try
        SetKey("Connected", "1")
    End Sub

    Protected Shared Function Key(ByVal Name As String) As String
        Return GetSetting("AstroLink", "AstroGemini", Name, "")
    End Function

    Protected Shared Sub SetKey(ByVal Name As String, ByVal Value As String)
        SaveSetting("AstroLink", "AstroGemini", Name, Value)
    End Sub

    ' Runs a blocking slew, waits for its request flag, then ends the slew as AstroGemini does.
    Protected Shared Sub AnswerSlew(ByVal Request As String, ByVal Slew As Action)
        Dim Running As Task = Task.Run(Slew)
        Dim Waited As Integer = 0
        Do Until Key(Request) = "1" OrElse Waited > 5000
            Threading.Thread.Sleep(50)
            Waited += 50
        Loop
        Assert.Equal("1", Key(Request))
        Assert.False(Running.IsCompleted)
        SetKey("Slewing", "0")
        Assert.True(Running.Wait(5000))
    End Sub

End Class
