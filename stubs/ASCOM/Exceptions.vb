' Stand-in for the ASCOM platform's not-implemented exceptions, which no registry serves here.
Namespace ASCOM

    ''' <summary>
    ''' Inherits plain Exception, unlike the platform's DriverException-based class.
    ''' </summary>
    Public Class PropertyNotImplementedException
        Inherits Exception

        Public Sub New(ByVal PropertyName As String, ByVal AccessorSet As Boolean)
            MyBase.New("Property " & PropertyName & IIf(AccessorSet, " Write", " Read") & " is not implemented in this driver.")
        End Sub

    End Class

    Public Class MethodNotImplementedException
        Inherits Exception

        Public Sub New(ByVal Method As String)
            MyBase.New("Method " & Method & " is not implemented in this driver.")
        End Sub

    End Class

End Namespace
