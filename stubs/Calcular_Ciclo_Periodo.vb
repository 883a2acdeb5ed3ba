' Stand-in simple de la biblioteca Calcular_Ciclo_Periodo de la facultad, que no se puede obtener:
' ciclos "YYYY-YYYY" con los periodos S1 y S2, del tipo de periodo 1.
Namespace Calcular_Ciclo_Periodo

    Public Class CicloEscolar

        Public ReadOnly Property Ciclo As String
        Public ReadOnly Property Periodo As String
        Public ReadOnly Property PeriodoMaximo As String
        Public ReadOnly Property TipoPeriodo As Integer

        Friend Sub New(ciclo As String, periodo As String, tipoPeriodo As Integer)
            _Ciclo = ciclo
            _Periodo = periodo
            _PeriodoMaximo = periodo
            _TipoPeriodo = tipoPeriodo
        End Sub
    End Class

    Public Class CiclosEscolaresFacade

        ''' <summary>
        ''' Periodos del tipo 1, en orden; el último es el final del ciclo.
        ''' </summary>
        Private Shared ReadOnly PeriodosSemestrales As String() = {"S1", "S2"}

        Public Sub New(connectionString As String)
        End Sub

        Public Function Crear(ciclo As String, periodo As String) As CicloEscolar
            If Not PeriodosSemestrales.Contains(periodo) Then
                Throw New ArgumentException($"Periodo desconocido: {periodo}")
            End If
            Return New CicloEscolar(ciclo, periodo, 1)
        End Function

        Public Function GetCicloEscolarFinal(ciclo As String, idTipoPeriodo As Integer) As CicloEscolar
            If idTipoPeriodo <> 1 Then
                Throw New ArgumentException($"Tipo de periodo desconocido: {idTipoPeriodo}")
            End If
            Return Crear(ciclo, PeriodosSemestrales.Last())
        End Function
    End Class

End Namespace
