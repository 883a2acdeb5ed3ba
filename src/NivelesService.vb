' Adapts NivelesFacade to INivelesService: the constructor builds one facade for the given
' connection string and faculty, and both methods unpack the student's career key, plan,
' specialization area and generation as Short before delegating with the cycle. Any failure is
' rethrown as ErrorCalculoAlumnoException carrying the student's key and the original message.
Imports Calcular_Ciclo_Periodo
Imports Generar_Nivel_Actual

Friend Class NivelesService
    Implements INivelesService

    Dim _generarNiveles As NivelesFacade
    Dim _connectionString As String
    Friend Sub New(connectionString As String, facultad As String)
        _connectionString = connectionString
        _generarNiveles = New NivelesFacade(connectionString, facultad)
    End Sub

    Friend Function GetNivelGeneracion(alumno As Alumno, cicloEscolar As CicloEscolar) As Integer Implements INivelesService.GetNivelGeneracion
        Try
            ' CShort throws OverflowException for values outside -32768 to 32767, which the catch
            ' below also wraps.
            Return _generarNiveles.GetNivelGeneracion(alumno.PlanEstudio.Carrera.Clave, CShort(alumno.PlanEstudio.Plan), CShort(alumno.PlanEstudio.AreaEspecializacion), CShort(alumno.Generacion), cicloEscolar)
        Catch ex As Exception
            'Manejar error de generación de nivel correspondiente a la generación del alumno
            Throw New ErrorCalculoAlumnoException(alumno.ClaveUnica, ex.Message, ex)
        End Try
    End Function

    Friend Function GetNivelActual(alumno As Alumno, cicloEscolar As CicloEscolar) As Integer Implements INivelesService.GetNivelActual
        Try
            ' Unlike GetNivelGeneracion, the student's key comes first and generation precedes the
            ' specialization area in the argument order.
            Return _generarNiveles.GetNivelActual(alumno.ClaveUnica, alumno.PlanEstudio.Carrera.Clave, CShort(alumno.PlanEstudio.Plan), CShort(alumno.Generacion), CShort(alumno.PlanEstudio.AreaEspecializacion), cicloEscolar)
        Catch ex As Exception
            'Manejar error de generación de nivel correspondiente en el ciclo que se esta calculando.
            Throw New ErrorCalculoAlumnoException(alumno.ClaveUnica, ex.Message, ex)
        End Try
    End Function
End Class
