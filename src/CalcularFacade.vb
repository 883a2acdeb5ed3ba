' Runs student calculations against one database (faculty data, averages per school cycle,
' averages per period) plus generation ordering, and reports each student's outcome through
' progress events. The constructor builds every service from the same connection string and hands
' the facade's own cycle, enrolment, level and file-generator instances to the student-data
' service, so both use the same objects. Each batch method clears CancelRequested, loads students
' and plan subjects, then runs ProcesarAlumnos, which narrows subjects per plan, calls the
' calculation and raises one event per student. The overloads that return a result skip the loop
' and calculate the first loaded student directly. Every public method clears the flag on entry,
' so a cancellation counts only if it is set while a call is running.
Imports Actualiza_Inscritos
Imports Calcular_Ciclo_Periodo
Imports ELLANIA.Connection
Imports Generar_Nivel_Actual

''' <summary>
''' Apart from CancelRequested, every field of the facade is read-only after construction, so one
''' instance can serve successive calls.
''' </summary>
Public Class CalcularFacade

    ''' <summary>
    ''' String de conexión a la BD
    ''' </summary>
    ReadOnly _connectionString As String

    ''' <summary>
    ''' servicio de AlumnosDatos
    ''' </summary>
    ReadOnly _alumnosDatosService As IAlumnosDatosService

    ''' <summary>
    ''' Servicio de Actualización de materias pendientes
    ''' </summary>
    ReadOnly _actualizaMateriasPendientesService As IActualizaMateriasPendientesService

    ''' <summary>
    ''' Servicio de ciclos Escolares
    ''' </summary>
    ReadOnly _ciclosEscolaresService As ICiclosEscolaresService

    ''' <summary>
    ''' Servicio de catualización de inscritos
    ''' </summary>
    ReadOnly _actualizaInscritosService As IActualizaInscritosService

    ''' <summary>
    ''' Servicio de niveles
    ''' </summary>
    ReadOnly _nivelesService As INivelesService

    ''' <summary>
    ''' Created without a connection string and handed to the student-data service; the facade
    ''' itself makes no call on it.
    ''' </summary>
    ReadOnly _generadorArchivoService As IGeneradorArchivoService

    ''' <summary>
    ''' Reached only through AsignaOrdenxGeneracion and built over its own repository and query,
    ''' like the pending-subjects service.
    ''' </summary>
    ReadOnly _ordenPorGeneracionService As IOrdenPorGeneracionService


    ''' <summary>
    ''' Inicializa un nuevo objeto
    ''' </summary>
    Public Sub New(connectionString As String, facultad As String)

        _connectionString = connectionString
        ' The cycle, enrolment and level services created here are the same instances later passed
        ' to AlumnosDatosService, so the facade and that service share one object of each.
        _ciclosEscolaresService = New CiclosEscolaresService(connectionString)
        _actualizaInscritosService = New ActualizaInscritosService(connectionString)
        ' facultad goes only to the level service here and to AlumnosDatosService below; the other
        ' services work from the connection string alone.
        _nivelesService = New NivelesService(connectionString, facultad)
        _generadorArchivoService = New GeneradorArchivoService()

        ' Each of the three chains below is built in the same order: a repository over the
        ' connection string, a query over the repository, then a service over the query.
        Dim actualizaMateriasPendientesRepository = New ActualizaMateriasPendientesRepository(connectionString)
        Dim actualizaMateriasPendientesQuery = New ActualizaMateriasPendientesQuery(actualizaMateriasPendientesRepository)
        _actualizaMateriasPendientesService = New ActualizaMateriasPendientesService(actualizaMateriasPendientesQuery)

        Dim ordenPorGeneracionRepository = New OrdenPorGeneracionRepository(connectionString)
        Dim ordenPorGeneracionQuery = New OrdenPorGeneracionQuery(ordenPorGeneracionRepository)
        _ordenPorGeneracionService = New OrdenPorGeneracionService(ordenPorGeneracionQuery)

        Dim alumnosDatosRepository = New AlumnosDatosRepository(connectionString)
        Dim alumnosDatosQuery = New AlumnosDatosQuery(alumnosDatosRepository)
        ' Built last because it takes the services created above as dependencies.
        _alumnosDatosService = New AlumnosDatosService(facultad,
                                                           alumnosDatosQuery,
                                                           _ciclosEscolaresService,
                                                           _actualizaInscritosService,
                                                           _nivelesService,
                                                           _generadorArchivoService)

    End Sub

    ''' <summary>
    ''' Solicita la cancelación del proceso
    ''' </summary>
    Public Property CancelRequested As Boolean

    ''' <summary>
    ''' An Optional Short defaulting to Nothing makes generacion 0 when omitted, so AsignarOrden
    ''' receives 0 rather than a null value; unlike the calculation filters, this parameter is not
    ''' nullable.
    ''' </summary>
    Public Sub AsignaOrdenxGeneracion(carrera As String, Optional generacion As Short = Nothing)

        ' The flag is cleared here but never read again in this method, so a cancellation has no
        ' effect on AsignarOrden.
        CancelRequested = False
        _ordenPorGeneracionService.AsignarOrden(carrera, generacion)

    End Sub

    ''' <summary>
    ''' Batch faculty-data calculation for every student matching the optional filters; a filter
    ''' left as Nothing is passed to GetAlumnos unchanged.
    ''' </summary>
    Public Sub CalculaDatosFacultad(cicloEscolar As CicloEscolar,
                                    Optional carrera As String = Nothing,
                                    Optional plan As Short? = Nothing,
                                    Optional generacion As Short? = Nothing,
                                    Optional areaEspecializacion As Short? = Nothing)

        CancelRequested = False
        ' The Nothing in second position is the student key, so every student matching the
        ' remaining filters is loaded.
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolar, Nothing, carrera, plan, generacion, areaEspecializacion)
        ' Subjects are loaded for the whole cycle without the career or plan filters;
        ' ProcesarAlumnos later narrows them to each student's plan.
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolar, Nothing)
        ProcesarAlumnos(Of AlumnoResult)(lAlumnos,
                               lMateriasPlan,
                               cicloEscolar,
                               Sub(alumno, materias)
                                   ' Errors thrown here are caught by ProcesarAlumnos and become
                                   ' the error text of that student's AlumnoResult, so one failing
                                   ' student does not stop the batch.
                                   _alumnosDatosService.CalculaDatosfacultad(alumno, materias, cicloEscolar)
                               End Sub,
                               Function(alumno, e) New AlumnoResult(alumno.ClaveUnica,
                                                                    alumno.Nombre,
                                                                    alumno.PlanEstudio.Carrera,
                                                                    alumno.PlanEstudio.Plan,
                                                                    alumno.Promedios,
                                                                    alumno.Estatus,
                                                                    e),
                               Sub(progreso) RaiseEvent ProgresoAlumnosDatos(progreso))

        ' Runs once after the loop on the full list, so it also receives students skipped by a
        ' cancellation or whose calculation threw.
        _actualizaMateriasPendientesService.Actualizar(lAlumnos)

    End Sub

    ''' <summary>
    ''' Same flow as the batch overload but for one student key, with subjects loaded for that
    ''' student only; the result still arrives through ProgresoAlumnosDatos.
    ''' </summary>
    Public Sub CalculaDatosFacultad(claveUnica As Long, cicloEscolar As CicloEscolar)

        CancelRequested = False
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolar, claveUnica)
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolar, claveUnica)

        ProcesarAlumnos(Of AlumnoResult)(lAlumnos,
                               lMateriasPlan,
                               cicloEscolar,
                               Sub(alumno, materias)
                                   _alumnosDatosService.CalculaDatosfacultad(alumno, materias, cicloEscolar)
                               End Sub,
                               Function(alumno, e) New AlumnoResult(alumno.ClaveUnica,
                                                                    alumno.Nombre,
                                                                    alumno.PlanEstudio.Carrera,
                                                                    alumno.PlanEstudio.Plan,
                                                                    alumno.Promedios,
                                                                    alumno.Estatus,
                                                                    e),
                               Sub(progreso) RaiseEvent ProgresoAlumnosDatos(progreso))
        ' Pending subjects are updated from the list, as in the batch overload.
        _actualizaMateriasPendientesService.Actualizar(lAlumnos)

    End Sub

    ''' <summary>
    ''' Returns the result instead of raising events; nothing is caught here, so query or
    ''' calculation exceptions reach the caller and the returned result never carries an error
    ''' message.
    ''' </summary>
    Public Function CalculaDatosFacultad(claveUnica As Long,
                            carrera As String,
                            plan As Short,
                            generacion As Short,
                            areaEspecializacion As Short, cicloEscolar As CicloEscolar) As AlumnoResult

        CancelRequested = False
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolar, claveUnica, carrera, plan, generacion, areaEspecializacion)
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolar, claveUnica, carrera, plan, generacion, areaEspecializacion)
        ' The flag was cleared at the start, so this returns Nothing only if CancelRequested was
        ' set from elsewhere while the two queries ran.
        If CancelRequested Then
            Return Nothing
        End If
        ' Only the first loaded student is used, and an empty list makes this index throw.
        Dim alumno = lAlumnos(0)
        _alumnosDatosService.CalculaDatosfacultad(alumno, lMateriasPlan, cicloEscolar)
        ' Uses the single-student overload of Actualizar rather than the list overload used by the
        ' batch paths.
        _actualizaMateriasPendientesService.Actualizar(alumno)
        Return New AlumnoResult(alumno.ClaveUnica,
                                                                    alumno.Nombre,
                                                                    alumno.PlanEstudio.Carrera,
                                                                    alumno.PlanEstudio.Plan,
                                                                    alumno.Promedios,
                                                                    alumno.Estatus,
                                                                    Nothing)
    End Function

    ''' <summary>
    ''' The given cycle is first mapped to a final cycle, and that final cycle, not the one passed
    ''' in, drives every query and calculation below.
    ''' </summary>
    Public Sub CalculaPromedioxCicloEscolar(cicloEscolar As CicloEscolar,
                                            Optional carrera As String = Nothing,
                                            Optional plan As Short? = Nothing,
                                            Optional generacion As Short? = Nothing,
                                            Optional areaEspecializacion As Short? = Nothing)

        CancelRequested = False
        ' Only the passed cycle's Ciclo and TipoPeriodo are used; nothing else from it is read
        ' afterwards.
        Dim cicloEscolarFinal = _ciclosEscolaresService.GetCicloEscolarFinal(cicloEscolar.Ciclo, cicloEscolar.TipoPeriodo)
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolarFinal, Nothing, carrera, plan, generacion, areaEspecializacion)
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolarFinal, Nothing)
        ProcesarAlumnos(Of AlumnoResultPromedio)(lAlumnos,
                               lMateriasPlan,
                               cicloEscolarFinal,
                               Sub(alumno, materias)
                                   ' POR_CICLO mode with insertar fixed to True, so callers cannot
                                   ' run this calculation with insertar off; no pending-subject
                                   ' update follows, unlike CalculaDatosFacultad.
                                   _alumnosDatosService.CalculaPromedio(alumno, materias, cicloEscolarFinal, Enumeradores.MODO_CALCULO.POR_CICLO, True)
                               End Sub,
                               Function(alumno, e) New AlumnoResultPromedio(alumno.ClaveUnica,
                                                                            alumno.Nombre,
                                                                            alumno.PlanEstudio.Carrera,
                                                                            alumno.PlanEstudio.Plan,
                                                                            alumno.Promedios,
                                                                            e),
                               Sub(progreso) RaiseEvent ProgresoAlumnosPromedio(progreso))

    End Sub

    ''' <summary>
    ''' One-student variant of the per-cycle batch; its progress is reported through
    ''' ProgresoAlumnosPromedio.
    ''' </summary>
    Public Sub CalculaPromedioxCicloEscolar(claveUnica As Long, cicloEscolar As CicloEscolar)

        CancelRequested = False
        Dim cicloEscolarFinal = _ciclosEscolaresService.GetCicloEscolarFinal(cicloEscolar.Ciclo, cicloEscolar.TipoPeriodo)
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolarFinal, claveUnica)
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolarFinal, claveUnica)
        ProcesarAlumnos(Of AlumnoResultPromedio)(lAlumnos,
                               lMateriasPlan,
                               cicloEscolarFinal,
                               Sub(alumno, materias)
                                   _alumnosDatosService.CalculaPromedio(alumno, materias, cicloEscolarFinal, Enumeradores.MODO_CALCULO.POR_CICLO, True)
                               End Sub,
                               Function(alumno, e) New AlumnoResultPromedio(alumno.ClaveUnica,
                                                                            alumno.Nombre,
                                                                            alumno.PlanEstudio.Carrera,
                                                                            alumno.PlanEstudio.Plan,
                                                                            alumno.Promedios,
                                                                            e),
                               Sub(progreso) RaiseEvent ProgresoAlumnosPromedio(progreso))

    End Sub

    ''' <summary>
    ''' Returns the per-cycle average of the first student matching the filters in the final cycle;
    ''' exceptions propagate and the result's error text is always Nothing.
    ''' </summary>
    Public Function CalculaPromedioxCicloEscolar(claveUnica As Long,
                           carrera As String,
                           plan As Short,
                           generacion As Short,
                           areaEspecializacion As Short, cicloEscolar As CicloEscolar) As AlumnoResultPromedio

        CancelRequested = False
        Dim cicloEscolarFinal = _ciclosEscolaresService.GetCicloEscolarFinal(cicloEscolar.Ciclo, cicloEscolar.TipoPeriodo)
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolarFinal, claveUnica, carrera, plan, generacion, areaEspecializacion)
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolarFinal, claveUnica, carrera, plan, generacion, areaEspecializacion)
        ' True here only if the flag was set during the queries above.
        If CancelRequested Then
            Return Nothing
        End If
        ' An empty result list makes this index throw.
        Dim alumno = lAlumnos(0)
        _alumnosDatosService.CalculaPromedio(alumno, lMateriasPlan, cicloEscolarFinal, Enumeradores.MODO_CALCULO.POR_CICLO, True)
        Return New AlumnoResultPromedio(alumno.ClaveUnica,
                                                                            alumno.Nombre,
                                                                            alumno.PlanEstudio.Carrera,
                                                                            alumno.PlanEstudio.Plan,
                                                                            alumno.Promedios,
                                                                            Nothing)

    End Function

    ''' <summary>
    ''' Unlike the per-cycle methods, the passed cycle is used as is and insertar comes from the
    ''' caller.
    ''' </summary>
    Public Sub CalculaPromedioxPeriodo(cicloEscolar As CicloEscolar,
                                       insertar As Boolean,
                                       Optional carrera As String = Nothing,
                                       Optional plan As Short? = Nothing,
                                       Optional generacion As Short? = Nothing,
                                       Optional areaEspecializacion As Short? = Nothing)

        CancelRequested = False
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolar, Nothing, carrera, plan, generacion, areaEspecializacion)
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolar, Nothing)
        ProcesarAlumnos(Of AlumnoResultPromedio)(lAlumnos,
                               lMateriasPlan,
                               cicloEscolar,
                               Sub(alumno, materias)
                                   ' POR_PERIODO mode; the same insertar value is forwarded for
                                   ' every student in the batch.
                                   _alumnosDatosService.CalculaPromedio(alumno, materias, cicloEscolar, Enumeradores.MODO_CALCULO.POR_PERIODO, insertar)
                               End Sub,
                               Function(alumno, e) New AlumnoResultPromedio(alumno.ClaveUnica,
                                                                            alumno.Nombre,
                                                                            alumno.PlanEstudio.Carrera,
                                                                            alumno.PlanEstudio.Plan,
                                                                            alumno.Promedios,
                                                                            e),
                               Sub(progreso) RaiseEvent ProgresoAlumnosPromedio(progreso))

    End Sub

    ''' <summary>
    ''' Single-student variant of the per-period batch, reporting through ProgresoAlumnosPromedio.
    ''' </summary>
    Public Sub CalculaPromedioxPeriodo(claveUnica As Long, cicloEscolar As CicloEscolar, insertar As Boolean)

        CancelRequested = False
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolar, claveUnica)
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolar, claveUnica)
        ProcesarAlumnos(Of AlumnoResultPromedio)(lAlumnos,
                               lMateriasPlan,
                               cicloEscolar,
                               Sub(alumno, materias)
                                   _alumnosDatosService.CalculaPromedio(alumno, materias, cicloEscolar, Enumeradores.MODO_CALCULO.POR_PERIODO, insertar)
                               End Sub,
                               Function(alumno, e) New AlumnoResultPromedio(alumno.ClaveUnica,
                                                                            alumno.Nombre,
                                                                            alumno.PlanEstudio.Carrera,
                                                                            alumno.PlanEstudio.Plan,
                                                                            alumno.Promedios,
                                                                            e),
                               Sub(progreso) RaiseEvent ProgresoAlumnosPromedio(progreso))

    End Sub

    ''' <summary>
    ''' Returns the per-period average of the first matching student; as in the other returning
    ''' overloads, failures are not caught and no progress event is raised.
    ''' </summary>
    Public Function CalculaPromedioxPeriodo(claveUnica As Long, carrera As String, plan As Short, generacion As Short, areaEspecializacion As Short, cicloEscolar As CicloEscolar, insertar As Boolean) As AlumnoResultPromedio

        CancelRequested = False
        Dim lAlumnos = _alumnosDatosService.GetAlumnos(cicloEscolar, claveUnica, carrera, plan, generacion, areaEspecializacion)
        Dim lMateriasPlan = _alumnosDatosService.GetMateriasPlan(cicloEscolar, claveUnica, carrera, plan, generacion, areaEspecializacion)
        If CancelRequested Then
            Return Nothing
        End If
        Dim alumno = lAlumnos(0)
        _alumnosDatosService.CalculaPromedio(alumno, lMateriasPlan, cicloEscolar, Enumeradores.MODO_CALCULO.POR_PERIODO, insertar)
        Return New AlumnoResultPromedio(alumno.ClaveUnica,
                                                                            alumno.Nombre,
                                                                            alumno.PlanEstudio.Carrera,
                                                                            alumno.PlanEstudio.Plan,
                                                                            alumno.Promedios,
                                                                            Nothing)

    End Function

    ''' <summary>
    ''' Generic so that one delegate shape serves both result types, with T being AlumnoResult or
    ''' AlumnoResultPromedio.
    ''' </summary>
    Delegate Sub ProgresoAlumnosHandler(Of T)(progreso As ProgresoProceso(Of T))

    ''' <summary>
    ''' Raised by the two CalculaDatosFacultad overloads that return nothing, once per processed
    ''' student and synchronously inside the loop, so a handler can set CancelRequested to stop
    ''' before the next student.
    ''' </summary>
    Event ProgresoAlumnosDatos As ProgresoAlumnosHandler(Of AlumnoResult)

    ''' <summary>
    ''' Raised per student by the per-cycle and per-period overloads that return nothing, carrying
    ''' AlumnoResultPromedio entries.
    ''' </summary>
    Event ProgresoAlumnosPromedio As ProgresoAlumnosHandler(Of AlumnoResultPromedio)

    ''' <summary>
    ''' For each student this picks the subject set for that student's plan, runs accion, builds a
    ''' result with factory and reports progress. factory gets Nothing on success and the exception
    ''' message on failure, so each result carries its own error.
    ''' </summary>
    Private Sub ProcesarAlumnos(Of T)(alumnos As List(Of Alumno),
                                      lMateriasPlan As HashSet(Of MateriaPlan),
                                      cicloEscolar As CicloEscolar,
                                      accion As Action(Of Alumno, HashSet(Of MateriaPlan)),
                                      factory As Func(Of Alumno, String, T),
                                      progreso As Action(Of ProgresoProceso(Of T)))

        ' si se calculan muchos datos se trata de optimizar el procesamiento
        ' para ello se crea un catalogo de materias del plan por carrera-plan-especializacion
        ' con esto en el momento de hacer el calculo de materias cursadas se trabaja sobre el catalogo
        ' correspondiente al alumno en turno en lugar de estar haciendo consultas constantes a la BD
        ' reduciendo consideramente el tiempo de procesamiento
        Dim materiasPorPlanes = New Dictionary(Of PlanKey, HashSet(Of MateriaPlan))()

        ' The total is fixed at the full student count up front, so after a cancellation fewer
        ' results than this total are added; an empty list raises no event at all.
        Dim progresoProceso = New ProgresoProceso(Of T)(alumnos.Count)
        For Each alumno In alumnos
            ' Checked only before each student, so the student in progress when cancellation is
            ' requested still finishes and is reported.
            If CancelRequested Then
                Exit For
            End If
            Dim resultado As T
            Try
                ' Reuse of a cached set relies on PlanKey treating equal career key, plan and
                ' specialization area as the same key.
                Dim key = New PlanKey(alumno.PlanEstudio.Carrera.Clave, alumno.PlanEstudio.Plan, alumno.PlanEstudio.AreaEspecializacion)
                ' The filter compares each subject's Carrera with the student's Carrera.Clave. For
                ' example, 600 students spread over 3 career-plan-area combinations cause 3 passes
                ' over lMateriasPlan instead of 600. A combination with no subjects gets an empty
                ' set, not an error.
                If Not materiasPorPlanes.ContainsKey(key) Then
                    Dim materiasPlan = New HashSet(Of MateriaPlan)(lMateriasPlan.Where(Function(m) m.Carrera = alumno.PlanEstudio.Carrera.Clave AndAlso
                                                                                     m.Plan = alumno.PlanEstudio.Plan AndAlso
                                                                                     m.AreaEspecializacion = alumno.PlanEstudio.AreaEspecializacion))
                    materiasPorPlanes.Add(key, materiasPlan)
                End If
                ' Every student with the same key receives the same HashSet instance, so any
                ' change accion makes to it is seen by later students of that plan.
                accion(alumno, materiasPorPlanes(key))
                resultado = factory(alumno, Nothing)
            Catch ex As Exception
                ' If factory itself throws here, for example for a student whose PlanEstudio is
                ' Nothing, the exception leaves the loop and ends the whole batch.
                resultado = factory(alumno, ex.Message)
            End Try
            ' The second argument is always Nothing here; errors travel inside the result built by
            ' factory.
            progresoProceso.Add(resultado, Nothing)
            ' The same ProgresoProceso object is passed on every call and keeps accumulating
            ' results, so a handler that holds on to it will see later additions.
            progreso(progresoProceso)
        Next

    End Sub
End Class
