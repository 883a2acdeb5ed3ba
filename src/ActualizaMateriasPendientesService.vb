' Turns each student's subject lists into rows of one in-memory table with seven columns, then
' hands the whole table to the query object in a single call. Both Actualizar overloads build a
' fresh table with CrearTabla, fill it through LlenarTabla and then call
' ActualizarMateriasPendientes. The column order set in CrearTabla must match the order of the
' values in every Rows.Add call.
Imports System.Data

Friend Class ActualizaMateriasPendientesService
    Implements IActualizaMateriasPendientesService

    Private ReadOnly _query As IActualizaMateriasPendientesQuery

    Public Sub New(query As ActualizaMateriasPendientesQuery)
        _query = query
    End Sub

    ''' <summary>
    ''' All students share one table, so the query runs once, and an empty list still sends an empty
    ''' table. If any student fails, the exception stops the loop and the query is never called.
    ''' </summary>
    Friend Sub Actualizar(alumnos As List(Of Alumno))

        Dim dt = CrearTabla()

        For Each alumno In alumnos
            LlenarTabla(alumno, dt)
        Next

        _query.ActualizarMateriasPendientes(dt)
    End Sub

    Private Sub IActualizaMateriasPendientesService_Actualizar(alumnos As List(Of Alumno)) Implements IActualizaMateriasPendientesService.Actualizar
        Actualizar(alumnos)
    End Sub

    Friend Sub Actualizar(alumno As Alumno)
        Dim dt = CrearTabla()

        LlenarTabla(alumno, dt)

        _query.ActualizarMateriasPendientes(dt)
    End Sub

    Private Sub IActualizaMateriasPendientesService_Actualizar(alumno As Alumno) Implements IActualizaMateriasPendientesService.Actualizar
        Actualizar(alumno)
    End Sub

    Private Sub LlenarTabla(alumno As Alumno, ByRef dt As DataTable)
        Try
            ' A subject that is also in pendientesCursando is left out here and written once with
            ' state C below. For example, pendientes {101, 102} with pendientesCursando {102}
            ' gives an N row for 101 and a C row for 102.
            Dim pendientes = From a In alumno.ConteoMaterias.pendientes
                            Where Not (alumno.ConteoMaterias.pendientesCursando).Contains(a)
                            Select a

            Dim pendientesReprobadas = From a In alumno.ConteoMaterias.pendientesReprobadas
                             Where Not (alumno.ConteoMaterias.pendientesCursando).Contains(a)
                             Select a

            For Each pendiente In pendientes
                dt.Rows.Add(alumno.ClaveUnica, alumno.PlanEstudio.Carrera.Clave, alumno.PlanEstudio.Plan, alumno.Generacion, pendiente, Now, "N")
            Next

            For Each pendienteReprobada In pendientesReprobadas
                dt.Rows.Add(alumno.ClaveUnica, alumno.PlanEstudio.Carrera.Clave, alumno.PlanEstudio.Plan, alumno.Generacion, pendienteReprobada, Now, "R")
            Next

            For Each pendiente In alumno.ConteoMaterias.pendientesCursando
                dt.Rows.Add(alumno.ClaveUnica, alumno.PlanEstudio.Carrera.Clave, alumno.PlanEstudio.Plan, alumno.Generacion, pendiente, Now, "C")
            Next

            ' Errores are written as they are with state E, with no filtering against the other
            ' lists.
            For Each pendiente In alumno.ConteoMaterias.errores
                dt.Rows.Add(alumno.ClaveUnica, alumno.PlanEstudio.Carrera.Clave, alumno.PlanEstudio.Plan, alumno.Generacion, pendiente, Now, "E")
            Next
        Catch ex As Exception
            Throw New ErrorCalculoAlumnoException(alumno.ClaveUnica, "No se pudo actualizar el listado de materias pendientes del alumno.")
        End Try
    End Sub

    Private Function CrearTabla() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("clave_unica", GetType(Long))
        dt.Columns.Add("clave_carrera", GetType(String))
        dt.Columns.Add("clave_plan_estudios", GetType(Integer))
        dt.Columns.Add("generacion", GetType(Integer))
        dt.Columns.Add("clave_materia", GetType(Integer))
        dt.Columns.Add("FechaVerificacion", GetType(DateTime))
        dt.Columns.Add("EstadoMateria", GetType(String))

        Return dt
    End Function
End Class
