''' <summary>
''' Number helpers for the grids.
''' </summary>
Public Class Functions
    ''' <summary>Rounds to the given number of decimal places, halves away from zero.</summary>
    Public Shared Function Round(ByVal value As Decimal, ByVal decimals As Integer) As Decimal
        Return Math.Round(value, decimals, MidpointRounding.AwayFromZero)
    End Function
End Class
