Friend Class OrdenPorGeneracionRepository
    Inherits SqlRepositoryBase

    Friend Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Friend Function ActualizaOrdenPorGeneracionBD(carrera As String, generacion As Short) As Integer
        '=======================================================================
        Dim sp As String
        Dim parametros As Dictionary(Of String, Object)

        sp = "sp_ActualizaOrdenxGeneracion"
        parametros = New Dictionary(Of String, Object)

        ' @carrera is always sent. @generacion is added only when it is above 0, so 0 or a
        ' negative value leaves it to how the procedure handles a missing @generacion.
        parametros.Add("@carrera", carrera)
        '
        If (generacion) > 0 Then
            '
            parametros.Add("@generacion", generacion)
            '
        End If
        '
        Return CInt(_consultor.Ejecutar(sp, True, SqlHelper.Enumeradores.TipoResultado.NonQuery, parametros))
    End Function

End Class
