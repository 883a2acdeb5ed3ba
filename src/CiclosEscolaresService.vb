''' <summary>
''' Wraps a Calcular_Ciclo_Periodo.CiclosEscolaresFacade built from the connection string. Both
''' operations are passed straight through to that facade, with no logic of their own.
''' </summary>
Public Class CiclosEscolaresService
    Implements ICiclosEscolaresService

    Private _connectionString As String
    Private _calcularCicloPeriodo As Calcular_Ciclo_Periodo.CiclosEscolaresFacade

    Public Sub New(connectionString As String)
        _connectionString = connectionString
        _calcularCicloPeriodo = New Calcular_Ciclo_Periodo.CiclosEscolaresFacade(connectionString)
    End Sub

    ''' <summary>
    ''' Returns whatever the facade builds for the given ciclo and periodo, unchanged.
    ''' </summary>
    Public Function Crear(ciclo As String, periodo As String) As Calcular_Ciclo_Periodo.CicloEscolar Implements ICiclosEscolaresService.Crear
        Return _calcularCicloPeriodo.Crear(ciclo, periodo)
    End Function

    Public Function GetCicloEscolarFinal(ciclo As String, idTipoPeriodo As Integer) As Calcular_Ciclo_Periodo.CicloEscolar Implements ICiclosEscolaresService.GetCicloEscolarFinal
        Return _calcularCicloPeriodo.GetCicloEscolarFinal(ciclo, idTipoPeriodo)
    End Function
End Class
