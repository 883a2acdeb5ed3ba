' Computes the academic data of students in one faculty. GetAlumnos loads students and sets their
' generation and current levels, GetMateriasPlan loads the plan subjects, and CalculaDatosfacultad
' runs the whole calculation for one student. That calculation sets progress fields, then walks
' each plan subject against the student's kardex to count subjects, credits, exams and pending
' subjects and to build the averages. It saves the main record, then computes and stores a period
' average, plus a cycle average in period S2, each on a new Alumno built for that mode. The
' faculty code switches several rules, and calculation errors are raised as
' ErrorCalculoAlumnoException with the student's key.
Imports Calcular_Ciclo_Periodo
Imports Actualiza_Inscritos


Friend Class AlumnosDatosService
    Implements IAlumnosDatosService

    Private ReadOnly _query As AlumnosDatosQuery
    Private ReadOnly _ciclosEscolaresService As ICiclosEscolaresService
    Private ReadOnly _actualizaInscritosService As IActualizaInscritosService
    Private ReadOnly _nivelesService As INivelesService
    Private ReadOnly _generadorArchivoService As IGeneradorArchivoService
    ''' <summary>
    ''' Faculty code compared against Enumeradores.MEDICINA, HABITAT and DERECHO to switch
    ''' faculty-specific rules for level, inscription average and pending subjects.
    ''' </summary>
    Private ReadOnly _facultad As String
    ''' <summary>
    ''' Whether English subjects count toward the general and certificate averages; read once when
    ''' the service is built, so a later change in the query is not seen by this instance.
    ''' </summary>
    Private ReadOnly _inglesEnPromedio As Boolean

    Sub New(
        facultad As String,
        query As IAlumnosDatosQuery,
        ciclosEscolaresService As ICiclosEscolaresService,
        actualizaInscritosService As IActualizaInscritosService,
        nivelesService As INivelesService,
        generadorArchivoService As IGeneradorArchivoService
    )
        _facultad = facultad
        _query = query
        _ciclosEscolaresService = ciclosEscolaresService
        _actualizaInscritosService = actualizaInscritosService
        _nivelesService = nivelesService
        _generadorArchivoService = generadorArchivoService
        _inglesEnPromedio = _query.PermiteInglesEnPromedio
    End Sub

    Friend Function GetAlumnos(cicloEscolar As CicloEscolar,
                             Optional claveUnica As String = Nothing,
                             Optional carrera As String = Nothing,
                             Optional plan? As Short = Nothing,
                             Optional generacion? As Short = Nothing,
                             Optional areaEspecializacion? As Short = Nothing) As List(Of Alumno) Implements IAlumnosDatosService.GetAlumnos

        ' Levels are set on the returned students in place, so the caller gets the same objects
        ' the query produced.
        Dim lAlumnos = _query.GetAlumnos(cicloEscolar, claveUnica, carrera, plan, generacion, areaEspecializacion)
        ' Students sharing career, plan, specialization area and generation share one generation
        ' level, so 100 students from 3 generations cost 3 calls to GetNivelGeneracion instead of
        ' 100.
        Dim dictGeneraciones = New Dictionary(Of GeneracionKey, Integer)() 'Diccionario para evitar repetir ejecuciones
        For Each alumno In lAlumnos
            Dim generacionKey = New GeneracionKey(alumno.PlanEstudio.Carrera.Clave, alumno.PlanEstudio.Plan, alumno.PlanEstudio.AreaEspecializacion, alumno.Generacion)
            If Not dictGeneraciones.ContainsKey(generacionKey) Then
                dictGeneraciones.Add(generacionKey, _nivelesService.GetNivelGeneracion(alumno, cicloEscolar))
            End If
            alumno.NivelGeneracion = CShort(dictGeneraciones(generacionKey))
            ' The current level is not cached because it depends on each student, not on the
            ' generation.
            alumno.NivelActual = _nivelesService.GetNivelActual(alumno, cicloEscolar)
        Next
        Return lAlumnos
    End Function

    Friend Function GetMateriasPlan(cicloEscolar As CicloEscolar,
                                  Optional claveUnica As String = Nothing,
                                  Optional carrera As String = Nothing,
                                  Optional plan As Short? = Nothing,
                                  Optional generacion As Short? = Nothing,
                                  Optional areaEspecializacion As Short? = Nothing) As HashSet(Of MateriaPlan) Implements IAlumnosDatosService.GetMateriasPlan
        Return _query.GetMateriasPlan(_facultad, cicloEscolar, claveUnica, carrera, plan, generacion, areaEspecializacion)
    End Function

    ''' <summary>
    ''' Movilidad students skip every calculation and only get their status updated. For the rest,
    ''' the main record must be saved before the cycle and period averages are computed and stored.
    ''' </summary>
    Friend Sub CalculaDatosfacultad(ByRef alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan), cicloEscolar As CicloEscolar) Implements IAlumnosDatosService.CalculaDatosfacultad

        If alumno.PlanEstudio.Carrera.Clave <> Enumeradores.MOVILIDAD Then
            CargarInformacionAvance(alumno, lMateriasPlan)
            ' The main record is inserted first. If it is not saved, the student fails here and
            ' neither the averages nor the status are stored.
            If Not RecorridoMateriasPlanEstudios(alumno, cicloEscolar, lMateriasPlan, True) Then
                Throw New ErrorCalculoAlumnoException(alumno.ClaveUnica, "No se pudieron guardar los datos de facultad del alumno.")
            End If
            ' Only period S2 produces and stores a cycle average; the returned value is not used
            ' here, because the insert happens inside the call.
            HayQueCalcularPromedioCiclo(alumno, lMateriasPlan, cicloEscolar)
            HayQueCalcularPromedioPeriodo(alumno, lMateriasPlan, cicloEscolar, True)
        End If

        ' Runs for every student, including movilidad, and always last, after any averages have
        ' been stored.
        alumno.Estatus = _actualizaInscritosService.ActualizaInscritos(alumno, cicloEscolar, _facultad)
    End Sub

    Private Function HayQueCalcularPromedioCiclo(alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan), cicloEscolar As CicloEscolar) As Promedio

        ' Any other period returns an empty Promedio and writes nothing.
        If cicloEscolar.Periodo <> "S2" Then Return New Promedio()

        ' The average is calculated on a new Alumno built for the cycle mode, so the Promedios and
        ' counts of the student passed in are not replaced by cycle figures.
        Dim promedioAlumno = New Alumno(alumno, Enumeradores.MODO_CALCULO.POR_CICLO, cicloEscolar)
        Me.CalculaPromedio(promedioAlumno, lMateriasPlan, cicloEscolar, Enumeradores.MODO_CALCULO.POR_CICLO, True)

        Return promedioAlumno.Promedios.General

    End Function

    Private Function HayQueCalcularPromedioPeriodo(alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan), cicloEscolar As CicloEscolar, insertar As Boolean) As Promedio

        ' Shared by the stored period average and by Derecho's inscription average, which passes
        ' insertar False so nothing is written.
        Dim promedioAlumno = New Alumno(alumno, Enumeradores.MODO_CALCULO.POR_PERIODO, cicloEscolar)
        Me.CalculaPromedio(promedioAlumno, lMateriasPlan, cicloEscolar, Enumeradores.MODO_CALCULO.POR_PERIODO, insertar)

        Return promedioAlumno.Promedios.General

    End Function

    ''' <summary>
    ''' Replaces the student's Promedios with those of the given mode. Movilidad students are left
    ''' unchanged.
    ''' </summary>
    Friend Sub CalculaPromedio(alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan), cicloEscolar As CicloEscolar,
                               modoCalculo As Enumeradores.MODO_CALCULO, insertar As Boolean) Implements IAlumnosDatosService.CalculaPromedio

        If alumno.PlanEstudio.Carrera.Clave = Enumeradores.MOVILIDAD Then Return
        CargarInformacionAvance(alumno, lMateriasPlan)
        RecorridoMateriasPlanEstudiosCicloOPeriodo(alumno, cicloEscolar, lMateriasPlan, insertar, modoCalculo)

    End Sub

    Private Sub CargarInformacionAvance(Alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan))
        Try
            ' Only English subjects are used to find the last English taken and enrolled, while
            ' the lowest level ignores English.
            Dim lMateriasInglesPlan = New HashSet(Of MateriaPlan)((From m In lMateriasPlan Where m.EsIngles Select m).ToList)
            Alumno.NivelMateriaMasBaja = CalcularNivelMateriaMasBaja(Alumno, lMateriasPlan)
            Alumno.UltimoInglesCursado = UltimoInglesCursado(Alumno.LMateriasKardex, lMateriasInglesPlan)
            Alumno.InglesInscrito = UltimoInglesInscrito(Alumno.LMateriasInscritas, lMateriasInglesPlan)
        Catch ex As Exception
            Throw New ErrorCalculoAlumnoException(Alumno.ClaveUnica, "No se pudo obtener la información de avance del alumno.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the lowest plan level among non-English subjects that appear in the kardex, or 0
    ''' when none do.
    ''' </summary>
    Private Function CalcularNivelMateriaMasBaja(Alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan)) As Short

        Dim nivelMateriaMasBaja = (From m In lMateriasPlan
                                   Where (From k In Alumno.LMateriasKardex
                                          Select k.ClaveMateriaPlan).Contains(m.ClaveMateria) AndAlso Not m.EsIngles
                                   Select m.Nivel).DefaultIfEmpty(CShort(0)).Min

        'Esto está mal, la no se debe validar si es o no Ambos, debería ser el plan a contemplar 
        'para quienes nos se le calculó su promedio. En Rectoría se está validando que sea 
        'facultad=009 carrera=001 y el tipo de ciclo sea igual a seis, pero cuando se calculan los promedios
        'se está validando el plan del alumno (Ambos)
        If _facultad = Enumeradores.MEDICINA AndAlso Alumno.PlanEstudio.Carrera.Clave = "001" AndAlso
            Alumno.PlanEstudio.TipoPeriodo = 6 Then
            ' Maps the level as n + (n - 1), so a lowest level of 3 becomes 5.
            nivelMateriaMasBaja = CShort(nivelMateriaMasBaja + (nivelMateriaMasBaja - 1))
        End If

        Return nivelMateriaMasBaja
    End Function

    ''' <summary>
    ''' Returns the key of the kardex English subject with the highest plan level. On equal levels
    ''' the earlier kardex record wins, because the ordering keeps the input order.
    ''' </summary>
    Private Function UltimoInglesCursado(lMateriasKardex As List(Of MateriaKardex), lMateriasIngles As HashSet(Of MateriaPlan)) As Integer

        Return (From k In lMateriasKardex
                Join m In lMateriasIngles On k.ClaveMateriaPlan Equals m.ClaveMateria
                Select ClaveMateriaPlan = k.ClaveMateriaPlan, Nivel = m.Nivel
                Order By Nivel Descending
               ).Select(Function(x) x.ClaveMateriaPlan).FirstOrDefault()

    End Function


    ''' <summary>
    ''' Same rule as UltimoInglesCursado, applied to the enrolled subjects instead of the kardex.
    ''' </summary>
    Private Function UltimoInglesInscrito(lMateriasInscritas As List(Of MateriaInscrita), lMateriasIngles As HashSet(Of MateriaPlan)) As Integer

        Return (From i In lMateriasInscritas
                Join m In lMateriasIngles On i.ClaveMateriaPlan Equals m.ClaveMateria
                Select ClaveMateriaPlan = i.ClaveMateriaPlan, Nivel = m.Nivel
                Order By Nivel Descending
               ).Select(Function(x) x.ClaveMateriaPlan).FirstOrDefault()

    End Function

    Private Sub BuscarMateriaKardex(alumno As Alumno, cicloEscolar As CicloEscolar, materiaPlan As MateriaPlan, lCalificaciones As List(Of MateriaKardex), ByRef promediosAlumno As PromediosAlumno)
        ' With no grades in the current mode, the subject can only be pending for lack of
        ' enrollment, because it is treated as not in the kardex.
        If Not lCalificaciones.Any() Then
            ValidaMateriaPendiente(alumno, cicloEscolar, materiaPlan, False, False)
            Exit Sub
        End If
        'Verificar que sólo exista una materia aprobada
        Dim lAprobadas = (From c In lCalificaciones
                                Where c.Aprobada).ToList

        ' Validation runs before any counting, so a subject with an invalid record or more than
        ' one passing record stops the student before any counter changes.
        ValidarCalificaciones(alumno.ClaveUnica, materiaPlan.Nombre, lCalificaciones, lAprobadas)

        ' Every subject with at least one grade record counts as taken, whether or not it was
        ' passed.
        AgregarMateriaCursada(alumno.ClaveUnica, materiaPlan, alumno.ConteoMaterias, alumno.ConteoCreditos)

        'agregando materia al conteo de aprobadas
        Dim pasoMateria = lAprobadas.Any
        If pasoMateria Then
            AgregarMateriaAprobada(materiaPlan, alumno.ConteoMaterias, alumno.ConteoCreditos)
        End If

        IncrementaExamenes(lCalificaciones, materiaPlan.EsObligatoria, alumno.ConteoExamenes)
        ActualizarPromedios(alumno, materiaPlan, lCalificaciones, pasoMateria, promediosAlumno)
        ValidaMateriaPendiente(alumno, cicloEscolar, materiaPlan, pasoMateria, True)

    End Sub

    Private Sub ActualizarPromedios(alumno As Alumno, materiaPlan As MateriaPlan, lCalificaciones As List(Of MateriaKardex), pasoMateria As Boolean, ByRef promediosAlumno As PromediosAlumno)
        ' English subjects enter the general and certificate averages only when the faculty allows
        ' it; the inscription average applies the same rule on its own.
        If Not materiaPlan.EsIngles OrElse (materiaPlan.EsIngles And _inglesEnPromedio) Then
            Dim calificacionFinal = ObtenerCalificacionFinal(lCalificaciones)
            ' Only the final valid grade counts here. A subject without one adds nothing to the
            ' general or certificate averages, though it still reaches the inscription average.
            If calificacionFinal IsNot Nothing Then
                promediosAlumno.General.Add(calificacionFinal.Value)
                Console.WriteLine(materiaPlan.ClaveMateria & vbTab & materiaPlan.Nombre & vbTab & calificacionFinal)
                If pasoMateria Then
                    ' The certificate average only takes grades of passed subjects.
                    promediosAlumno.Certificado.Add(calificacionFinal.Value)
                End If
            End If
        End If
        ActualizarPromedioInscripcion(alumno, materiaPlan, lCalificaciones, promediosAlumno)
    End Sub

    Private Sub ActualizarPromedioInscripcion(alumno As Alumno, materiaPlan As MateriaPlan, lCalificaciones As List(Of MateriaKardex), ByRef promediosAlumno As PromediosAlumno)

        ' In Habitat, every numeric or letter record counts toward the inscription average, not
        ' just the final one. For example, a failed 5 followed by a passing 8 adds both 5 and 8
        ' there, while the general average gets only the final 8.
        If _facultad = Enumeradores.HABITAT Then
            For Each cal In lCalificaciones
                If {Enumeradores.TIPO_CALIFICACION.NUMERICA, Enumeradores.TIPO_CALIFICACION.LETRA}.Contains(cal.TipoCalificacion) Then
                    If Not materiaPlan.EsIngles OrElse (materiaPlan.EsIngles AndAlso _inglesEnPromedio) Then
                        promediosAlumno.Inscripcion.Add(cal.Calificacion.Value)
                    End If
                End If
            Next
        Else
            ' Other faculties use the general average as the inscription average. For Derecho,
            ' RecorridoMateriasPlanEstudios replaces it afterwards.
            promediosAlumno.Inscripcion = promediosAlumno.General
        End If

    End Sub

    Private Sub ValidarCalificaciones(claveUnica As Long, nombreMateria As String, lCalificaciones As List(Of MateriaKardex), lAprobadas As List(Of MateriaKardex))
        ' Collects exam type and cycle of every record marked invalid, so the error message names
        ' all of them at once.
        Dim registrosIncorrectos = From c In lCalificaciones
                                   Where c.TipoCalificacion = Enumeradores.TIPO_CALIFICACION.INCORRECTA
                                   Select $"(Tipo Examen:{c.ClaveTipoExamen} CicloEscolar:{c.Ciclo} {c.Periodo})"
        If registrosIncorrectos.Any Then
            Dim incorrectos = String.Join(", ", registrosIncorrectos.ToArray)
            Throw New ErrorCalculoAlumnoException(claveUnica, $"La materia {nombreMateria}, tiene registros inválidos: {incorrectos}")
        End If

        If lAprobadas.Count > 1 Then
            Throw New ErrorCalculoAlumnoException(claveUnica, $"La materia {nombreMateria}, tiene {lAprobadas.Count} registros aprobatorios")
        End If
    End Sub
    Private Function ObtenerCalificacionFinal(lCalificaciones As List(Of MateriaKardex)) As Double?

        ' Picks the record flagged as last valid grade, of grade-record type, with a numeric or
        ' letter grade. If none qualifies, the result is Nothing.
        Dim lmateriaKardexFinal = From c In lCalificaciones
                                  Where c.UltimaCalificacionValida AndAlso
                                        c.TipoRegistroKardex = Enumeradores.TIPO_REGISTRO_KARDEX.calificacion AndAlso
                                        {Enumeradores.TIPO_CALIFICACION.NUMERICA, Enumeradores.TIPO_CALIFICACION.LETRA}.Contains(c.TipoCalificacion)
                                  Select c.Calificacion
        Return lmateriaKardexFinal.FirstOrDefault()

    End Function

    ''' <summary>
    ''' Passed subjects add their credits to the approved total and, if optional, to optional
    ''' approved credits; obligatory ones also raise the obligatory count.
    ''' </summary>
    Friend Sub AgregarMateriaAprobada(materiaPlan As MateriaPlan, ByRef conteoMaterias As MateriasAlumno, ByRef conteoCreditos As CreditosAlumno)
        conteoMaterias.aprobadas += 1
        conteoCreditos.aprobados += materiaPlan.Creditos

        If materiaPlan.ClaveTipo = Enumeradores.TIPOSMATERIAS.OPTATIVA Then
            conteoCreditos.optativosAprobados += materiaPlan.Creditos
        End If

        If materiaPlan.EsObligatoria Then
            conteoMaterias.aprobadasObligatorias += 1
        End If

    End Sub

    ''' <summary>
    ''' Mirrors AgregarMateriaAprobada for taken subjects, with the same optional-credit and
    ''' obligatory rules.
    ''' </summary>
    Private Sub AgregarMateriaCursada(claveUnica As Long, materiaPlan As MateriaPlan, ByRef conteoMaterias As MateriasAlumno, ByRef conteoCreditos As CreditosAlumno)
        Try

            conteoMaterias.cursadas += 1
            conteoCreditos.cursados += materiaPlan.Creditos
            If materiaPlan.ClaveTipo = Enumeradores.TIPOSMATERIAS.OPTATIVA Then
                conteoCreditos.optativosCursados += materiaPlan.Creditos
            End If
            If materiaPlan.EsObligatoria Then
                conteoMaterias.cursadasObligatorias += 1
            End If
        Catch ex As Exception
            Throw New ErrorCalculoAlumnoException(claveUnica, "Ocurrió un error al tratar de contabilizar las materias cursadas.")
        End Try

    End Sub

    ''' <summary>
    ''' Runs the normal calculation over the student's full kardex, stores the averages on the
    ''' student and inserts the main record. Returns False only when the insert reports failure.
    ''' </summary>
    Private Function RecorridoMateriasPlanEstudios(alumno As Alumno,
                                                   cicloEscolar As CicloEscolar,
                                                   lMateriasPlan As HashSet(Of MateriaPlan),
                                     calcularPromedioActual As Boolean) As Boolean

        Dim promediosAlumno = New PromediosAlumno()
        CalcularDatosPromedio(alumno, cicloEscolar, lMateriasPlan,
                              Enumeradores.MODO_CALCULO.NORMAL, promediosAlumno)

        ' Derecho's inscription average is the period average of the student's last inscription,
        ' computed before the insert so it is saved with the record.
        If _facultad = Enumeradores.DERECHO Then
            PromedioDeInscripcionDerecho(alumno, lMateriasPlan, promediosAlumno)
        End If

        alumno.Promedios = promediosAlumno
        If Not _query.InsertarAlumnosDatosFacultad(alumno, cicloEscolar) Then
            Return False
        End If

        Return True
    End Function

    Private Sub PromedioDeInscripcionDerecho(alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan), ByRef promediosAlumno As PromediosAlumno)
        Try
            ' Both the cycle and the period of the last inscription are needed to build that
            ' cycle; without either the average is left empty.
            If alumno.CicloUltimaInscripcion IsNot Nothing AndAlso alumno.PeriodoUltimaInscripcion IsNot Nothing Then
                Dim cicloEscolar = _ciclosEscolaresService.Crear(alumno.CicloUltimaInscripcion, alumno.PeriodoUltimaInscripcion)
                promediosAlumno.Inscripcion = HayQueCalcularPromedioPeriodo(alumno, lMateriasPlan, cicloEscolar, False)
            Else
                promediosAlumno.Inscripcion = New Promedio()
            End If
        Catch ex As Exception
            Throw New ErrorCalculoAlumnoException(alumno.ClaveUnica, "No se pudo calcular el promedio de inscripción del alumno.")
        End Try
    End Sub

    Private Sub RecorridoMateriasPlanEstudiosCicloOPeriodo(alumno As Alumno,
                                                           cicloEscolar As CicloEscolar,
                                                           lMateriasPlan As HashSet(Of MateriaPlan),
                                                           insertar As Boolean,
                                                           modoCalculo As Enumeradores.MODO_CALCULO)

        Dim promediosAlumno = New PromediosAlumno()
        CalcularDatosPromedio(alumno, cicloEscolar, lMateriasPlan, modoCalculo, promediosAlumno)

        ' Only period and cycle modes write anything; the cycle insert uses just the cycle, with
        ' no period.
        If insertar Then
            If modoCalculo = Enumeradores.MODO_CALCULO.POR_PERIODO Then
                _query.InsertaPromediosxPeriodo(alumno, promediosAlumno.General.Resultado, cicloEscolar)
            ElseIf modoCalculo = Enumeradores.MODO_CALCULO.POR_CICLO Then
                _query.InsertarPromedioCicloEscolar(alumno, promediosAlumno.General.Resultado, cicloEscolar.Ciclo)
            End If
        End If

        alumno.Promedios = promediosAlumno

    End Sub

    ''' <summary>
    ''' Works in two passes. The first selects the subjects to process and may change the student's
    ''' condition; the second counts and averages them. Grades are therefore read twice for each
    ''' selected subject.
    ''' </summary>
    Private Sub CalcularDatosPromedio(alumno As Alumno,
                                      cicloEscolar As CicloEscolar,
                                      lMateriasPlan As HashSet(Of MateriaPlan),
                                      modoCalculo As Enumeradores.MODO_CALCULO,
                                      ByRef promediosAlumno As PromediosAlumno)
        Dim lMateriasPlanSeleccionadas = New List(Of MateriaPlan)()
        'Encontrar materias incorrectas
        BuscaRegistrosIncorrectos(alumno, lMateriasPlan)
        'Recorrer materias plan
        For Each materiaPlan In lMateriasPlan

            ' Laboratory subjects are skipped entirely: they are not counted, averaged or checked
            ' as pending.
            If materiaPlan.ClaveTipo = Enumeradores.TIPOSMATERIAS.LABORATORIO Then
            Else
                'Obtener las calificaciones del alumno
                Dim lCalificaciones = alumno.ObtenerCalificacionesMateria(materiaPlan.ClaveMateria, cicloEscolar, modoCalculo)
                ' In cycle or period mode, subjects the student neither enrolled in nor was graded
                ' for in that cycle or period are dropped, so they are also never checked as
                ' pending.
                If {Enumeradores.MODO_CALCULO.POR_CICLO, Enumeradores.MODO_CALCULO.POR_PERIODO}.Contains(modoCalculo) _
                    AndAlso Not MateriaCursadaOEnCurso(alumno.LMateriasInscritas, lCalificaciones, cicloEscolar, materiaPlan, modoCalculo) Then
                    'No cargará las materias no cursadas ni en curso
                    Continue For
                End If

                ValidarCondicionAlumno(alumno.Condicion, lCalificaciones)
                lMateriasPlanSeleccionadas.Add(materiaPlan)
            End If
        Next
        For Each materiaPlan In lMateriasPlanSeleccionadas
            'Obtener las calificaciones del alumno
            Dim lCalificaciones = alumno.ObtenerCalificacionesMateria(materiaPlan.ClaveMateria, cicloEscolar, modoCalculo)
            BuscarMateriaKardex(alumno, cicloEscolar, materiaPlan, lCalificaciones, promediosAlumno)
        Next
    End Sub

    Private Sub ValidarCondicionAlumno(ByRef condicion As String, lCalificaciones As List(Of MateriaKardex))
        ' Only a student in condition "R" with grades for this subject can change. The condition
        ' becomes "I" unless some grade passed or the only record has exam type "12".
        If Not condicion = "R" OrElse Not lCalificaciones.Count > 0 Then
            Exit Sub
        End If

        Dim aproboMateria = lCalificaciones.Any(Function(m) m.Aprobada)
        Dim cursandoOrdinario = lCalificaciones.Count = 1 AndAlso lCalificaciones(0).ClaveTipoExamen = "12"
        If Not aproboMateria AndAlso Not cursandoOrdinario Then condicion = "I"
    End Sub

    Private Function ExisteMateria(Of T As IMateriaAlumno)(lista As List(Of T), claveMateria As String, ciclo As String, periodo As String) As Boolean
        ' An empty or Nothing period matches any period of the cycle.
        Return lista.Any(Function(m) m.ClaveMateriaPlan = claveMateria AndAlso m.Ciclo = ciclo AndAlso
                                     (String.IsNullOrEmpty(periodo) OrElse m.Periodo = periodo))
    End Function
    Private Sub IncrementaExamenes(lCalificaciones As List(Of MateriaKardex), obligatoria As Boolean, ByRef numExamenes As ExamenesAlumno)
        For Each Examen In lCalificaciones
            ' An ordinary exam at opportunity 3 or higher counts as a regularization, not as an
            ' ordinary exam.
            Dim esRegularizacion = Examen.ClaveTipoExamen = Enumeradores.TEXAMEN.REGU OrElse (Examen.ClaveTipoExamen = Enumeradores.TEXAMEN.ORDINARIO AndAlso Examen.NumeroOportunidad >= 3)
            If esRegularizacion Then
                numExamenes.regularizaciones += 1
                If obligatoria Then
                    numExamenes.regularizacionesObligatorias += 1
                End If
                Continue For
            End If
            ' Extraordinary and title exams at opportunity 3 or higher are not counted at all.
            If Examen.NumeroOportunidad < 3 Then
                Select Case Examen.ClaveTipoExamen
                    'Ordinarios
                    Case Enumeradores.TEXAMEN.ORDINARIO
                        numExamenes.ordinarios += 1
                        If obligatoria Then
                            numExamenes.ordinariosObligatorios += 1
                        End If
                    Case Enumeradores.TEXAMEN.EXTRA
                        numExamenes.extraOrdinarios += 1
                        If obligatoria Then
                            numExamenes.extraordinariosObligatorios += 1
                        End If
                    Case Enumeradores.TEXAMEN.TITULO 'Titulos
                        numExamenes.titulos += 1
                        If obligatoria Then
                            numExamenes.titulosObligatorios += 1
                        End If
                End Select
            End If
        Next
    End Sub

    Private Sub ValidaMateriaPendiente(alumno As Alumno, cicloEscolar As CicloEscolar, materiaPlan As MateriaPlan, aprobada As Boolean, materiaEnKardex As Boolean)

        Try
            ' Subjects above the student's current level are never pending.
            If materiaPlan.Nivel > alumno.NivelActual Then Exit Sub
            Dim esMateriaInscrita = alumno.LMateriasInscritas.Any(Function(m) m.ClaveMateriaPlan = materiaPlan.ClaveMateria AndAlso materiaPlan.Nivel <= alumno.NivelActual)
            ' A subject is pending when it was graded and not passed, or when it is obligatory
            ' with no grade and no enrollment.
            Dim pendienteReprobada = materiaEnKardex AndAlso Not aprobada
            Dim pendienteSinInscripcion = materiaPlan.EsObligatoria AndAlso Not materiaEnKardex AndAlso Not esMateriaInscrita
            If pendienteReprobada OrElse pendienteSinInscripcion Then
                alumno.ConteoMaterias.pendientes.Add(materiaPlan.ClaveMateria)
                ' Checks the full kardex rather than the mode's filtered grades, so a subject with
                ' records outside the current cycle still counts as being taken.
                If (From k In alumno.LMateriasKardex
                    Select k.ClaveMateriaPlan).Contains(materiaPlan.ClaveMateria) Then
                    alumno.ConteoMaterias.pendientesCursando.Add(materiaPlan.ClaveMateria)
                End If
                ' Habitat and Derecho add only failed subjects to pendientesReprobadas. Faculties
                ' other than Habitat, Derecho and Medicina add only obligatory subjects with no
                ' grade and no enrollment, and Medicina adds neither.
                If pendienteReprobada AndAlso {Enumeradores.HABITAT, Enumeradores.DERECHO}.Contains(_facultad) Then
                    alumno.ConteoMaterias.pendientesReprobadas.Add(materiaPlan.ClaveMateria)
                ElseIf pendienteSinInscripcion AndAlso Not {Enumeradores.HABITAT, Enumeradores.DERECHO, Enumeradores.MEDICINA}.Contains(_facultad) Then
                    alumno.ConteoMaterias.pendientesReprobadas.Add(materiaPlan.ClaveMateria)
                End If
            End If
        Catch ex As Exception
            Throw New ErrorCalculoAlumnoException(alumno.ClaveUnica, "No se pudo  validar si el alumno posee materias pendientes.")
        End Try
    End Sub

    Private Sub BuscaRegistrosIncorrectos(alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan))
        ' Lists kardex subjects that are not in the plan, once per kardex record, so a subject
        ' with several records appears several times.
        Dim MateriasIncorrectos = (From k In alumno.LMateriasKardex
                                   Where Not (From m In lMateriasPlan
                                        Select m.ClaveMateria).Contains(k.ClaveMateriaPlan)
                                   Select k.ClaveMateriaPlan).ToList
        alumno.ConteoMaterias.errores = MateriasIncorrectos
    End Sub

    Private Function MateriaCursadaOEnCurso(lMateriasInscritas As List(Of MateriaInscrita),
                                    lCalificaciones As List(Of MateriaKardex), cicloEscolar As CicloEscolar, materiaPlan As MateriaPlan, modoCalculo As Enumeradores.MODO_CALCULO) As Boolean
        ' Cycle mode clears the period so any period of the cycle matches. For a cycle with
        ' periods S1 and S2, cycle mode matches records in both, while period mode with S2 matches
        ' only S2.
        Dim periodo As String = If(modoCalculo = Enumeradores.MODO_CALCULO.POR_CICLO, String.Empty, cicloEscolar.Periodo)
        Return ExisteMateria(lMateriasInscritas, materiaPlan.ClaveMateria, cicloEscolar.Ciclo, periodo) _
    OrElse ExisteMateria(lCalificaciones, materiaPlan.ClaveMateria, cicloEscolar.Ciclo, periodo)
    End Function

End Class
