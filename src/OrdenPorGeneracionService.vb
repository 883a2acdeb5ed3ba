''' <summary>
''' Hands a career, and optionally one generation, to the injected query to update ordering by
''' generation, and reports any failure as a general exception.
''' </summary>
Friend Class OrdenPorGeneracionService
    Implements IOrdenPorGeneracionService

    Private ReadOnly Property _query As IOrdenPorGeneracionQuery
    Public Sub New(query As IOrdenPorGeneracionQuery)
        _query = query
    End Sub

    Friend Sub AsignarOrden(carrera As String, Optional generacion As Nullable(Of Int16) = Nothing) Implements IOrdenPorGeneracionService.AsignarOrden

        Try
            ' An omitted generacion is sent as 0, which orders every generation of the career.
            _query.ActualizaOrdenPorGeneracion(carrera, generacion.GetValueOrDefault())
        Catch ex As Exception
            ' Callers get only the inner message inside this text, with no InnerException or
            ' original exception type.
            Throw New Exception($"No se pudo actualizar el orden por generación. {ex.Message}")
        End Try

    End Sub
End Class
