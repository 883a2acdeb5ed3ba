''' <summary>
''' Implements IOrdenPorGeneracionQuery by passing carrera and generacion unchanged to the
''' repository supplied in the constructor. The constructor does not check that repository for
''' Nothing, so a missing one fails only when ActualizaOrdenPorGeneracion is first called.
''' </summary>
Friend Class OrdenPorGeneracionQuery
    Implements IOrdenPorGeneracionQuery

    Private ReadOnly _repository As OrdenPorGeneracionRepository

    Friend Sub New(repository As OrdenPorGeneracionRepository)
        Me._repository = repository
    End Sub

    ''' <summary>
    ''' The repository's integer result is discarded.
    ''' </summary>
    Friend Sub ActualizaOrdenPorGeneracion(carrera As String, generacion As Short) Implements IOrdenPorGeneracionQuery.ActualizaOrdenPorGeneracion
        _repository.ActualizaOrdenPorGeneracionBD(carrera, generacion)
    End Sub

End Class
