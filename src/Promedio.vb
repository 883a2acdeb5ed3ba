''' <summary>
''' Accumulates values into a sum and a count, and reports their average truncated, not rounded, to
''' two decimals.
''' </summary>
Public Class Promedio

    Private _suma As Double = 0
    Friend _conteo As Short = 0

    Friend ReadOnly Property Suma As Double
        Get
            Return _suma
        End Get
    End Property

    Public ReadOnly Property Resultado As Double
        Get
            ' With nothing added, the result is 0 instead of a division by zero.
            If _conteo <= 0 Then Return 0

            Return Redondear(_suma / _conteo)
        End Get
    End Property

    Friend Sub Add(value As Double)
        _suma += value
        _conteo += 1
    End Sub

    Private Function Redondear(numero As String) As String
        Dim result As Decimal

        If Decimal.TryParse(numero, result) Then
            ' For example, a sum of 26 over 3 values gives 8.6666; times 100 that is 866.66,
            ' truncated to 866, then divided back to 8.66.
            Return Decimal.Divide(Math.Truncate(result * 100), 100).ToString("0.00")
        Else
            Return "0.00"
        End If
    End Function
End Class
