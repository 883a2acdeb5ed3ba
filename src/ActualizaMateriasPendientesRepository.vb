Public Class ActualizaMateriasPendientesRepository
    Inherits SqlRepositoryBase

    Friend Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    Friend Function ActualizarMateriasPendientesBD(dt As DataTable) As Integer
        '=======================================================================

        Dim sp As String

        Dim parametros As Dictionary(Of String, Object)

        sp = "sp_ActualizaMateriasPendientes"

        parametros = New Dictionary(Of String, Object)

        parametros.Add("@datos", dt)


        ' CInt converts whatever Ejecutar returns for a NonQuery call.
        Return CInt(_consultor.Ejecutar(sp, True, SqlHelper.Enumeradores.TipoResultado.NonQuery, parametros))
        '
    End Function


End Class
