''' <summary>
''' One student's result of an average calculation. MensajeError is Nothing when the calculation
''' succeeded, else the exception's message.
''' </summary>
Public Class AlumnoResultPromedio

    Public ReadOnly Property ClaveUnica As Long
    Public ReadOnly Property Nombre As String
    Public ReadOnly Property Carrera As Carrera
    Public ReadOnly Property Plan As Integer
    Public ReadOnly Property Promedios As PromediosAlumno
    Public ReadOnly Property MensajeError As String

    Friend Sub New(claveUnica As Long, nombre As String, carrera As Carrera, plan As Integer, promedios As PromediosAlumno, mensajeError As String)
        _ClaveUnica = claveUnica
        _Nombre = nombre
        _Carrera = carrera
        _Plan = plan
        _Promedios = promedios
        _MensajeError = mensajeError
    End Sub
End Class
