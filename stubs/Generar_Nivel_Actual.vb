' Stand-in simple de la biblioteca Generar_Nivel_Actual de la facultad, que no se puede obtener:
' ambos niveles son (primer año del ciclo - generación) x 2 + el número del periodo (S1 = 1, S2 = 2).
Imports Calcular_Ciclo_Periodo

Namespace Generar_Nivel_Actual

    Public Class NivelesFacade

        Public Sub New(connectionString As String, facultad As String)
        End Sub

        Public Function GetNivelGeneracion(carrera As String, plan As Short, areaEspecializacion As Short, generacion As Short,
                                           cicloEscolar As CicloEscolar) As Integer
            Return (CInt(cicloEscolar.Ciclo.Substring(0, 4)) - generacion) * 2 + CInt(cicloEscolar.Periodo.Substring(1))
        End Function

        Public Function GetNivelActual(claveUnica As Long, carrera As String, plan As Short, generacion As Short, areaEspecializacion As Short,
                                       cicloEscolar As CicloEscolar) As Integer
            Return GetNivelGeneracion(carrera, plan, areaEspecializacion, generacion, cicloEscolar)
        End Function
    End Class

End Namespace
