' Recomputes one student's enrollment status for a school cycle through a status facade built on
' each call for the given faculty, and returns only the new status; any failure is rethrown as
' ErrorCalculoAlumnoException with the student's key and message.
Imports Actualiza_Inscritos
Imports Calcular_Ciclo_Periodo

Friend Class ActualizaInscritosService
    Implements IActualizaInscritosService

    Private _connectionString As String

    Public Sub New(connectionString As String)
        _connectionString = connectionString
    End Sub

    Public Function ActualizaInscritos(alumno As Alumno, cicloEscolar As CicloEscolar, facultad As String) As Actualiza_Inscritos.Enumeradores.ESTATUSS Implements IActualizaInscritosService.ActualizaInscritos
        Try
            '
            Dim estatusAsFac = New Actualiza_Inscritos.EstatusAlumnosFacade(_connectionString, facultad)

            ' CShort throws on values outside the Short range, and the Catch below converts that
            ' failure as well.
            Return estatusAsFac.ActualizaEstadoAlumnos(CStr(alumno.ClaveUnica), alumno.PlanEstudio.Carrera.Clave, CShort(alumno.PlanEstudio.Plan), CShort(alumno.Generacion), CShort(alumno.PlanEstudio.AreaEspecializacion), cicloEscolar).NuevoEstatus

        Catch ex As Exception
            Throw New ErrorCalculoAlumnoException(alumno.ClaveUnica, ex.Message)
        End Try
    End Function
End Class
