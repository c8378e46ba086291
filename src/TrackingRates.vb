Imports ASCOM.Interface

'
' The tracking rates the TrackingRate setter accepts. Item counts from 1.
'
Public Class TrackingRates
    Implements ITrackingRates

    ''' <summary>
    ''' The order follows the DriveRates values 0 to 3, so Item(1) is driveSidereal and Item(4) is
    ''' driveKing.
    ''' </summary>
    Private m_Rates() As DriveRates = {DriveRates.driveSidereal, DriveRates.driveLunar, DriveRates.driveSolar, DriveRates.driveKing}

    Public ReadOnly Property Count() As Integer Implements ITrackingRates.Count
        Get
            Return m_Rates.Length
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As DriveRates Implements ITrackingRates.Item
        Get
            ' Index counts from 1, so Item(1) reads m_Rates(0); an Index of 0 or above Count falls
            ' outside the array and throws.
            Return m_Rates(Index - 1)
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Rates.GetEnumerator()
    End Function

End Class
