Imports ASCOM.Interface

'
' The rates MoveAxis accepts on one axis, in degrees per second. Item counts from 1.
'
Public Class AxisRates
    Implements IAxisRates

    ' AstroGemini names no top speed, so the range ends at the slew speed Gemini ships with,
    ' 800 times the sidereal rate of 15.041 arcseconds per second.
    Private Const MaxRate As Double = 800 * 15.041 / 3600

    Private m_Rates() As Rate

    Public Sub New(ByVal Axis As TelescopeAxes)
        ' MoveAxis moves the primary and secondary axes only; the tertiary has no rate.
        If Axis = TelescopeAxes.axisTertiary Then
            m_Rates = New Rate() {}
        Else
            m_Rates = New Rate() {New Rate(0, MaxRate)}
        End If
    End Sub

    Public ReadOnly Property Count() As Integer Implements IAxisRates.Count
        Get
            Return m_Rates.Length
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As IRate Implements IAxisRates.Item
        Get
            Return m_Rates(Index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Rates.GetEnumerator()
    End Function

End Class

'
' One range of axis rates, in degrees per second.
'
Public Class Rate
    Implements IRate

    Private m_Minimum As Double
    Private m_Maximum As Double

    Public Sub New(ByVal Minimum As Double, ByVal Maximum As Double)
        m_Minimum = Minimum
        m_Maximum = Maximum
    End Sub

    Public ReadOnly Property Minimum() As Double Implements IRate.Minimum
        Get
            Return m_Minimum
        End Get
    End Property

    Public ReadOnly Property Maximum() As Double Implements IRate.Maximum
        Get
            Return m_Maximum
        End Get
    End Property

End Class
