' Stand-in for the ASCOM platform's Helper.Util, which no registry serves here: sexagesimal
' conversions that read and write the same text whatever the culture, and a wait.
Namespace ASCOM.Helper

    Public Class Util

        Public Function DMSToDegrees(ByVal DMS As String) As Double
            Return FromSexagesimal(DMS)
        End Function

        Public Function HMSToHours(ByVal HMS As String) As Double
            Return FromSexagesimal(HMS)
        End Function

        Public Function HoursToHMS(ByVal Hours As Double, ByVal HrsDelim As String, ByVal MinDelim As String, ByVal SecDelim As String, ByVal SecDecimalDigits As Integer) As String
            Return ToSexagesimal(Hours, HrsDelim, MinDelim, SecDelim, SecDecimalDigits)
        End Function

        Public Function DegreesToDMS(ByVal Degrees As Double, ByVal DegDelim As String, ByVal MinDelim As String, ByVal SecDelim As String, ByVal SecDecimalDigits As Integer) As String
            Return ToSexagesimal(Degrees, DegDelim, MinDelim, SecDelim, SecDecimalDigits)
        End Function

        Public Sub WaitForMilliseconds(ByVal Milliseconds As Integer)
            Threading.Thread.Sleep(Milliseconds)
        End Sub

        ' "+45:30:00", "-10 15 00" or "05h30m": the first number is units, then minutes and
        ' seconds; any character other than a digit or a point separates them.
        Private Shared Function FromSexagesimal(ByVal Text As String) As Double
            Dim Parts() As String = Text.Split(Text.Where(Function(c) Not Char.IsDigit(c) AndAlso c <> "."c).ToArray(), StringSplitOptions.RemoveEmptyEntries)
            Dim Value As Double = 0
            For i As Integer = 0 To Math.Min(Parts.Length, 3) - 1
                Value += Double.Parse(Parts(i), CultureInfo.InvariantCulture) / 60 ^ i
            Next
            If Text.Trim().StartsWith("-") Then Value = -Value
            Return Value
        End Function

        ' Rounds to whole units of the last seconds digit first, so that carries reach the
        ' minutes and units and no field shows 60.
        Private Shared Function ToSexagesimal(ByVal Value As Double, ByVal UnitDelim As String, ByVal MinDelim As String, ByVal SecDelim As String, ByVal SecDecimalDigits As Integer) As String
            Dim Steps As Double = 10 ^ SecDecimalDigits
            Dim Rounded As Double = Math.Round(Math.Abs(Value) * 3600 * Steps)
            Dim Units As Double = Math.Floor(Rounded / (3600 * Steps))
            Dim Total As Double = Rounded - Units * 3600 * Steps
            Dim Minutes As Double = Math.Floor(Total / (60 * Steps))
            Dim Seconds As Double = (Total - Minutes * 60 * Steps) / Steps
            Dim SecondsFormat As String = "00" & If(SecDecimalDigits > 0, "." & New String("0"c, SecDecimalDigits), "")
            Return If(Value < 0 AndAlso Rounded > 0, "-", "") & Units.ToString("00", CultureInfo.InvariantCulture) & UnitDelim &
                Minutes.ToString("00", CultureInfo.InvariantCulture) & MinDelim & Seconds.ToString(SecondsFormat, CultureInfo.InvariantCulture) & SecDelim
        End Function

    End Class

End Namespace
