Friend Class OrdenPorGeneracionService
    Implements IOrdenPorGeneracionService

    Private ReadOnly Property _query As IOrdenPorGeneracionQuery
    Public Sub New(query As IOrdenPorGeneracionQuery)
        _query = query
    End Sub

    Friend Sub AsignarOrden(carrera As String, Optional generacion As Nullable(Of Int16) = Nothing) Implements IOrdenPorGeneracionService.AsignarOrden

        Try
            ' generacion must have a value. When it is omitted, .Value throws and the call
            ' fails with the wrapped message.
            _query.RegresaOrdenXGeneracion(carrera, generacion.Value)
        Catch ex As Exception
            Throw New Exception($"No se pudo actualizar el orden por generación. {ex.Message}")
        End Try

    End Sub
End Class
