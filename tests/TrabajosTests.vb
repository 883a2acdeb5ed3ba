''' <summary>
''' Un trabajo de CalcularFacade por prueba, sobre los datos de BaseDatos.TresAlumnos.
''' </summary>
Public Class TrabajosTests

    ''' <summary>
    ''' Runs the whole faculty and checks both the progress events and the rows written for each of
    ''' the three students.
    ''' </summary>
    <Fact>
    Public Sub CalculaDatosFacultad_GuardaCadaAlumnoYReportaElError()
        TresAlumnos()
        Dim facade = New CalcularFacade(Conexion, "020")
        Dim avances As New List(Of AlumnoResult)
        ' The facade raises the event once per student with the growing Resultados list, so taking
        ' Last() collects each result once.
        AddHandler facade.ProgresoAlumnosDatos, Sub(progreso) avances.Add(progreso.Resultados.Last())

        facade.CalculaDatosFacultad(Ciclo("S2"))

        ' Results arrive in key order, and the failing student 3 still produces an event.
        Assert.Equal({1L, 2L, 3L}, avances.Select(Function(r) r.ClaveUnica))
        Assert.Equal("Arquitectura", avances(0).Carrera.Nombre)
        Assert.Equal(Actualiza_Inscritos.Enumeradores.ESTATUSS.INSCRITO, avances(0).Estatus)
        Assert.Equal(Actualiza_Inscritos.Enumeradores.ESTATUSS.NO_INSCRITO, avances(1).Estatus)
        Assert.Null(avances(1).MensajeError)
        ' Student 3's invalid record ends up as a message on its result rather than an exception,
        ' and the run goes on.
        Assert.Contains("registros inválidos", avances(2).MensajeError)
        ' Alumno 1: el inglés queda fuera del promedio; el de inscripción (020) es el de su último periodo, S2.
        Assert.Equal({7.5D, 7.5D, 6D, 3D, 3D, 6D, 6D, 1D, 3D, 2D},
                     Valores("AlumnosDatosFacultad", 1, "prom", "prom_cert", "prom_i", "mat_cur", "mat_a",
                             "semestre_a", "semestre_g", "semestre_mas_bajo", "cve_ultima_ing", "mat_p"))
        ' 6 is subject 2's grade, the only one student 1 has in 2024-2025, so the period and cycle
        ' tables match.
        Assert.Equal({6D}, Valores("PromediosXPeriodo", 1, "prom"))
        Assert.Equal({6D}, Valores("PromedioCicloEscolar", 1, "prom"))
        ' Alumno 2: 23 / 3 se corta a 7.66; su promedio de inscripción es el de S1.
        Assert.Equal({7.66D, 8D}, Valores("AlumnosDatosFacultad", 2, "prom", "prom_i"))
        ' Subject 99, outside the plan, is marked E, and subjects 4 and 5 were never taken, so
        ' they are marked N; for student 2, subject 3 is the untaken English subject.
        Assert.Equal("4N 5N 99E", Pendientes(1))
        Assert.Equal("3N 5N", Pendientes(2))
        ' A failed student gets no AlumnosDatosFacultad row.
        Assert.Empty(Consulta("SELECT * FROM AlumnosDatosFacultad WHERE clave = @p0", 3L).Rows)
    End Sub

    <Fact>
    Public Sub CalculaDatosFacultad_DeUnAlumno()
        TresAlumnos()
        Dim facade = New CalcularFacade(Conexion, "020")
        Dim avances As New List(Of AlumnoResult)
        AddHandler facade.ProgresoAlumnosDatos, Sub(progreso) avances.Add(progreso.Resultados.Last())

        ' Recalculating one student rewrites only that student's pending subjects, so student 1
        ' has none here.
        facade.CalculaDatosFacultad(2, Ciclo("S2"))
        Assert.Equal(2L, avances.Single().ClaveUnica)
        Assert.Equal(7.66, avances.Single().Promedios.General.Resultado)
        Assert.Equal("3N 5N", Pendientes(2))
        Assert.Equal("", Pendientes(1))
        ' With the key-only overload, a failure also arrives through the event, unlike the
        ' full-key overload in ReglasTests, which throws.
        facade.CalculaDatosFacultad(3, Ciclo("S2"))
        Assert.Contains("registros inválidos", avances.Last().MensajeError)

        ' The overload with career, plan, generation and area returns the result directly and
        ' still stores pending subjects.
        Dim resultado = facade.CalculaDatosFacultad(1, Carrera, 2020, 2022, 0, Ciclo("S2"))
        Assert.Equal({7.5, 6}, {resultado.Promedios.General.Resultado, resultado.Promedios.Inscripcion.Resultado})
        Assert.Equal(Actualiza_Inscritos.Enumeradores.ESTATUSS.INSCRITO, resultado.Estatus)
        Assert.Equal("4N 5N 99E", Pendientes(1))
    End Sub

    <Fact>
    Public Sub CalculaPromedioxCicloEscolar_TrabajaSobreElPeriodoFinal()
        TresAlumnos()
        Dim facade = New CalcularFacade(Conexion, "020")
        Dim avances As New List(Of AlumnoResultPromedio)
        AddHandler facade.ProgresoAlumnosPromedio, Sub(progreso) avances.Add(progreso.Resultados.Last())

        ' Given S1, the run still counts S2 grades: student 2 averages (8 + 7 + 8) / 3 = 7.66, and
        ' student 1 gets 6 from 2024-2025 only.
        facade.CalculaPromedioxCicloEscolar(Ciclo("S1"))
        Assert.Equal({6, 7.66, 0}, avances.Select(Function(r) r.Promedios.General.Resultado))
        Assert.Contains("registros inválidos", avances(2).MensajeError)
        ' cred_cur 24 is three subjects at 8 credits each.
        Assert.Equal({7.66D, 3D, 3D, 24D}, Valores("PromedioCicloEscolar", 2, "prom", "mat_cur", "mat_a", "cred_cur"))

        ' Emptying the table first shows that the single-student run writes only its own row.
        Consulta("TRUNCATE PromedioCicloEscolar")
        facade.CalculaPromedioxCicloEscolar(2, Ciclo("S1"))
        Assert.Equal(2L, avances.Last().ClaveUnica)
        Assert.Equal({7.66D}, Valores("PromedioCicloEscolar", 2, "prom"))
        Assert.Equal(6, facade.CalculaPromedioxCicloEscolar(1, Carrera, 2020, 2022, 0, Ciclo("S1")).Promedios.General.Resultado)
        Assert.Equal(2, Consulta("SELECT * FROM PromedioCicloEscolar").Rows.Count)
    End Sub

    <Fact>
    Public Sub CalculaPromedioxPeriodo_GuardaSoloAlInsertar()
        TresAlumnos()
        Dim facade = New CalcularFacade(Conexion, "020")
        Dim avances As New List(Of AlumnoResultPromedio)
        AddHandler facade.ProgresoAlumnosPromedio, Sub(progreso) avances.Add(progreso.Resultados.Last())

        ' With False nothing is saved; in S2, student 1 has only the 6, and student 2's grades of
        ' 7 and 8 average 7.5.
        facade.CalculaPromedioxPeriodo(Ciclo("S2"), False)
        Assert.Equal({6, 7.5, 0}, avances.Select(Function(r) r.Promedios.General.Resultado))
        Assert.Contains("registros inválidos", avances(2).MensajeError)
        Assert.Empty(Consulta("SELECT * FROM PromediosXPeriodo").Rows)

        facade.CalculaPromedioxPeriodo(Ciclo("S2"), True)
        Assert.Equal({6D, 7.5D}, Consulta("SELECT prom FROM PromediosXPeriodo ORDER BY clave").Rows.Cast(Of DataRow).Select(Function(f) CDec(f(0))))
        Consulta("TRUNCATE PromediosXPeriodo")
        ' Only student 2's S1 grade, 8, counts for S1.
        Assert.Equal(8, facade.CalculaPromedioxPeriodo(2, Carrera, 2020, 2022, 0, Ciclo("S1"), False).Promedios.General.Resultado)
        Assert.Empty(Consulta("SELECT * FROM PromediosXPeriodo").Rows)
        facade.CalculaPromedioxPeriodo(2, Ciclo("S1"), True)
        Assert.Equal(2L, avances.Last().ClaveUnica)
        Assert.Equal({8D}, Valores("PromediosXPeriodo", 2, "prom"))
    End Sub

    <Fact>
    Public Sub AsignaOrdenxGeneracion_NumeraPorPromedio()
        Limpia()
        ' Each tuple is clave, average and generation, written directly so the ranking does not
        ' depend on an earlier calculation.
        For Each fila In {(1, 8.0, 2022), (2, 9.0, 2022), (3, 7.0, 2023), (4, 9.5, 2023)}
            Consulta("INSERT INTO AlumnosDatosFacultad (clave, prom, carrera, plan, generacion) VALUES (@p0, @p1, @p2, @p3, @p4)",
                     fila.Item1, fila.Item2, Carrera, 2020, fila.Item3)
        Next
        Dim facade = New CalcularFacade(Conexion, "020")
        Dim ordenes = Function() String.Join(" ", Consulta("SELECT coalesce(orden, 0) FROM AlumnosDatosFacultad ORDER BY clave").Rows.Cast(Of DataRow).Select(Function(f) f(0)))

        ' For 2022 only, clave 2 (9.0) gets order 1 and clave 1 (8.0) gets order 2; the 2023 rows
        ' stay NULL and read as 0 through coalesce.
        facade.AsignaOrdenxGeneracion(Carrera, 2022)
        Assert.Equal("2 1 0 0", ordenes())
        ' Without a generation, each generation is ranked on its own: in 2023, clave 4 (9.5) gets
        ' 1 and clave 3 (7.0) gets 2.
        facade.AsignaOrdenxGeneracion(Carrera)
        Assert.Equal("2 1 2 1", ordenes())
    End Sub

    <Fact>
    Public Sub CancelRequested_DetieneAntesDelSiguienteAlumno()
        TresAlumnos()
        Dim facade = New CalcularFacade(Conexion, "020")
        Dim avances = 0
        AddHandler facade.ProgresoAlumnosPromedio, Sub(progreso)
                                                       avances = progreso.Resultados.Count
                                                       ' Setting the flag inside the first event stops the
                                                       ' run before student 2, so only one result and one
                                                       ' stored row remain.
                                                       facade.CancelRequested = True
                                                   End Sub

        facade.CalculaPromedioxPeriodo(Ciclo("S2"), True)

        Assert.Equal(1, avances)
        Assert.Single(Consulta("SELECT * FROM PromediosXPeriodo").Rows)
    End Sub

End Class
