''' <summary>
''' One student's result of the faculty data calculation: the averages' result plus the status.
''' </summary>
Public Class AlumnoResult
    Inherits AlumnoResultPromedio

    Public ReadOnly Property Estatus As Actualiza_Inscritos.Enumeradores.ESTATUSS

    Friend Sub New(claveUnica As Long, nombre As String, carrera As Carrera, plan As Integer, promedios As PromediosAlumno,
                   estatus As Actualiza_Inscritos.Enumeradores.ESTATUSS, mensajeError As String)
        MyBase.New(claveUnica, nombre, carrera, plan, promedios, mensajeError)
        _Estatus = estatus
    End Sub
End Class
