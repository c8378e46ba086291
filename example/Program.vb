Imports ASCOM.AstroGeminiLink
Imports ASCOM.Interface

'
' A client's part: registers the driver with the Chooser, creates it, then reads lines.
'   Name               reads a property or calls a member that takes no argument
'   Name arg arg ...   calls a method
'   Name = value       sets a property
' An empty line or the end of input ends it. With /u it only unregisters the driver.
'
Module Program

    Sub Main(ByVal Args() As String)
        If Args.Length > 0 AndAlso Args(0) = "/u" Then
            Telescope.UnregisterASCOM(GetType(Telescope))
            Return
        End If
        Telescope.RegisterASCOM(GetType(Telescope))

        Dim Scope As Object = New Telescope
        Dim Line As String = Console.ReadLine()
        Do While Line IsNot Nothing AndAlso Line.Trim() <> ""
            Try
                Show(Run(Scope, Line.Trim()))
            Catch Ex As Exception
                Do While Ex.InnerException IsNot Nothing
                    Ex = Ex.InnerException
                Loop
                Console.WriteLine(Ex.Message)
            End Try
            Line = Console.ReadLine()
        Loop
    End Sub

    Private Function Run(ByVal Scope As Object, ByVal Line As String) As Object
        Dim Equals As Integer = Line.IndexOf("="c)
        If Equals > 0 Then
            CallByName(Scope, Line.Substring(0, Equals).Trim(), CallType.Let, Line.Substring(Equals + 1).Trim())
            Return "done"
        End If
        Dim Words() As String = Line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim Arguments(Words.Length - 2) As Object
        Array.Copy(Words, 1, Arguments, 0, Arguments.Length)
        Return If(CallByName(Scope, Words(0), CallType.Get, Arguments), "done")
    End Function

    Private Sub Show(ByVal Result As Object)
        If TypeOf Result Is IRate Then
            Console.WriteLine(Result.Minimum & " to " & Result.Maximum)
        ElseIf TypeOf Result Is IEnumerable AndAlso Not TypeOf Result Is String Then
            For Each Item As Object In Result
                Show(Item)
            Next
        Else
            Console.WriteLine(Result)
        End If
    End Sub

End Module
