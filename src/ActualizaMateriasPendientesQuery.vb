''' <summary>
''' Passes a DataTable to the repository and reports success only when the stored procedure's
''' non-query result equals exactly 1; zero or any larger count returns False.
''' </summary>
Friend Class ActualizaMateriasPendientesQuery
    Implements IActualizaMateriasPendientesQuery

    Private ReadOnly _repository As ActualizaMateriasPendientesRepository

    Friend Sub New(repository As ActualizaMateriasPendientesRepository)
        Me._repository = repository
    End Sub

    Friend Function ActualizarMateriasPendientes(dt As DataTable) As Boolean Implements IActualizaMateriasPendientesQuery.ActualizarMateriasPendientes
        '
        Return _repository.ActualizarMateriasPendientesBD(dt) = 1
        '
    End Function

End Class
