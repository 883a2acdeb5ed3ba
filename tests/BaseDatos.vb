' Las pruebas comparten la base de db/start.sh: corren una tras otra y cada una escribe sus datos.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module BaseDatos

    ''' <summary>
    ''' Same variable and default as the example program, so tests and program can point at one
    ''' database.
    ''' </summary>
    Friend ReadOnly Conexion As String = If(Environment.GetEnvironmentVariable("FACULTAD_DB"),
                                            "Host=localhost;Username=postgres;Password=postgres;Database=facultad")

    ''' <summary>
    ''' Every insert helper files students, subjects and grades under this one career and plan 2020.
    ''' </summary>
    Friend Const Carrera As String = "001"

    Friend Function Consulta(sql As String, ParamArray valores() As Object) As DataTable
        ' Values bind by position: Consulta("... @p0, @p1", "001", "Arquitectura") sends "001" as
        ' @p0. A Nothing value goes as NULL, which the optional helper arguments rely on.
        Dim parametros = Enumerable.Range(0, valores.Length).ToDictionary(Function(i) $"@p{i}", Function(i) valores(i))
        Return New SqlHelper.ConsultorSQL(Conexion).Ejecutar(sql, False, SqlHelper.Enumeradores.TipoResultado.DataTable, parametros)
    End Function

    Friend Function Ciclo(periodo As String) As Calcular_Ciclo_Periodo.CicloEscolar
        ' All test cycles are 2024-2025, so only the period changes between tests.
        Return New CiclosEscolaresService(Conexion).Crear("2024-2025", periodo)
    End Function

    ''' <summary>
    ''' Vacía la base y deja la carrera 001 con un plan (tipo de periodo 6) sin materias.
    ''' </summary>
    Friend Sub Limpia()
        ' Empties every table the tests touch in one statement, so each test starts from the same
        ' state no matter which test ran before.
        Consulta("TRUNCATE Facultad, Alumnos, Carreras, PlanesEstudios, AlumnosCarreras, MateriasPlan, Kardex, Inscripciones,
                  AlumnosDatosFacultad, PromediosXPeriodo, PromedioCicloEscolar, MateriasPendientes")
        Consulta("INSERT INTO Facultad VALUES (@p0)", False)
        Consulta("INSERT INTO Carreras VALUES (@p0, @p1)", Carrera, "Arquitectura")
        Consulta("INSERT INTO PlanesEstudios VALUES (@p0, @p1, @p2, @p3)", Carrera, 2020, "L", 6)
    End Sub

    Friend Sub Alumno(clave As Long, generacion As Short, Optional cicloUltimo As String = Nothing, Optional periodoUltimo As String = Nothing)
        Consulta("INSERT INTO Alumnos (clave_unica, nombre, ciclo_ultima_inscripcion, periodo_ultima_inscripcion) VALUES (@p0, @p1, @p2, @p3)",
                 clave, $"Alumno {clave}", cicloUltimo, periodoUltimo)
        ' Links the student to career 001, plan 2020, area 0 and the given generation.
        Consulta("INSERT INTO AlumnosCarreras VALUES (@p0, @p1, @p2, @p3, @p4)", clave, Carrera, 2020, 0, generacion)
    End Sub

    Friend Sub Materia(clave As Integer, nivel As Short, Optional obligatoria As Boolean = True, Optional area As Short = 1)
        ' Obligatory subjects get type 1 and optional ones type 2, and every subject carries 8
        ' credits, which is why two optional approvals give cred_op_c 16 in ReglasTests.
        Consulta("INSERT INTO MateriasPlan (clave_carrera, clave_plan_estudios, clave_materia, nombre, clave_area, clave_departamento, clave_tipo, nivel, creditos, es_obligatoria)
                  VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)",
                 Carrera, 2020, clave, $"Materia {clave}", area, 1, If(obligatoria, 1, 2), nivel, 8, obligatoria)
    End Sub

    ''' <summary>
    ''' The defaults describe an ordinary exam, first opportunity, last grade and grade type 1; the
    ''' grade is text, so a value like "X" can be stored.
    ''' </summary>
    Friend Sub Kardex(clave As Long, materia As Integer, ciclo As String, periodo As String, calificacion As String, estado As String,
                      Optional tipoExamen As Short = 1, Optional oportunidad As Short = 1, Optional ultima As Boolean = True,
                      Optional tipoCalificacion As Short = 1)
        Consulta("INSERT INTO Kardex (clave_unica, cve_carrera, cve_plan_estudios, clave_materia, clave_ciclo_escolar, periodo, clave_tipo_examen,
                  calificacion, estado_materia, numero_oportunidad, tipo_registro_kardex, tipo_calificacion, ultima_calificacion)
                  VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)",
                 clave, Carrera, 2020, materia, ciclo, periodo, tipoExamen, calificacion, estado, oportunidad, 1, tipoCalificacion, ultima)
    End Sub

    Friend Sub Inscrita(clave As Long, materia As Integer, ciclo As String, periodo As String)
        ' @p3 fills both subject columns, so the revalidation key always equals the enrolled
        ' subject.
        Consulta("INSERT INTO Inscripciones (clave_unica, cve_carrera, cve_plan_estudios, clave_materia, clave_materia_revalidacion_normal, clave_ciclo_escolar, periodo)
                  VALUES (@p0, @p1, @p2, @p3, @p3, @p4, @p5)", clave, Carrera, 2020, materia, ciclo, periodo)
    End Sub

    ''' <summary>
    ''' Tres alumnos de la generación 2022. El 1 (inscrito en 2024-2025 S2): materias 1 (9) y 2 (6),
    ''' inglés 3 (10) y 99, que no es del plan. El 2 (última inscripción 2024-2025 S1): 1 (8) en S1,
    ''' 2 (7) y 4 (8) en S2. El 3 tiene un registro inválido en S2.
    ''' </summary>
    Friend Sub TresAlumnos()
        ' Starts from Limpia, so the three students never depend on what an earlier test left.
        Limpia()
        Materia(1, 1)
        Materia(2, 2)
        Materia(3, 1, area:=4)
        Materia(4, 2)
        Materia(5, 3)
        Alumno(1, 2022, "2024-2025", "S2")
        Alumno(2, 2022, "2024-2025", "S1")
        Alumno(3, 2022)
        Kardex(1, 1, "2023-2024", "S1", "9", "A")
        Kardex(1, 2, "2024-2025", "S2", "6", "A")
        Kardex(1, 3, "2023-2024", "S2", "10", "A")
        ' Subject 99 has no MateriasPlan row; its grade exists only in the kardex.
        Kardex(1, 99, "2023-2024", "S1", "10", "A")
        Inscrita(1, 2, "2024-2025", "S2")
        Kardex(2, 1, "2024-2025", "S1", "8", "A")
        Kardex(2, 2, "2024-2025", "S2", "7", "A")
        Kardex(2, 4, "2024-2025", "S2", "8", "A")
        Kardex(3, 1, "2024-2025", "S2", "X", "R", tipoCalificacion:=0)
    End Sub

    ''' <summary>
    ''' Las materias pendientes guardadas de un alumno, como "materia+estado" separadas por espacio.
    ''' </summary>
    Friend Function Pendientes(clave As Long) As String
        ' ORDER BY 1 sorts the joined text, so "4N 5N 99E" comes out in text order, where "10N"
        ' would come before "4N".
        Dim filas = Consulta("SELECT clave_materia::text || estadomateria AS p FROM MateriasPendientes WHERE clave_unica = @p0 ORDER BY 1", clave)
        Return String.Join(" ", filas.Rows.Cast(Of DataRow).Select(Function(f) f("p")))
    End Function

    ''' <summary>
    ''' Columnas numéricas de la fila de un alumno en una tabla de resultados.
    ''' </summary>
    Friend Function Valores(tabla As String, clave As Long, ParamArray columnas() As String) As Decimal()
        ' Expects a clave column and at least one matching row; Rows(0) throws when the student
        ' has none, and the table name is spliced into the SQL text.
        Dim fila = Consulta($"SELECT * FROM {tabla} WHERE clave = @p0", clave).Rows(0)
        ' CDec lets callers compare with Decimal arrays such as {7.5D, 6D}.
        Return columnas.Select(Function(c) CDec(fila(c))).ToArray()
    End Function

End Module
