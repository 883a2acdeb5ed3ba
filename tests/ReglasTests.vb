''' <summary>
''' Reglas sobre las que descansan los trabajos, por CalcularFacade: las de cada facultad, el conteo
''' de exámenes, las materias pendientes y los registros que detienen el cálculo de un alumno.
''' </summary>
Public Class ReglasTests

    ''' <summary>
    ''' Materia 1: 5 (reprobada) en 2023-2024 S2 y 8 (extraordinario) en 2024-2025 S1; materia 2: 9 en
    ''' 2024-2025 S2. La última inscripción es 2024-2025 S1.
    ''' </summary>
    <Theory>
    <InlineData("015", 7.33)>
    <InlineData("020", 8)>
    <InlineData("018", 8.5)>
    Public Sub PromedioDeInscripcion_SegunLaFacultad(facultad As String, esperado As Double)
        Limpia()
        Materia(1, 1)
        Materia(2, 2)
        Alumno(1, 2022, "2024-2025", "S1")
        Kardex(1, 1, "2023-2024", "S2", "5", "R", ultima:=False)
        Kardex(1, 1, "2024-2025", "S1", "8", "A", tipoExamen:=2, oportunidad:=2)
        Kardex(1, 2, "2024-2025", "S2", "9", "A")

        Dim resultado = New CalcularFacade(Conexion, facultad).CalculaDatosFacultad(1, Carrera, 2020, 2022, 0, Ciclo("S2"))

        Assert.Equal(8.5, resultado.Promedios.General.Resultado)
        Assert.Equal(esperado, resultado.Promedios.Inscripcion.Resultado)
    End Sub

    ''' <summary>
    ''' Nivel actual 2. Materia 1 (nivel 2) reprobada; 2 (nivel 1) obligatoria sin cursar; 3 (nivel 3)
    ''' arriba del nivel; 4 optativa sin cursar; 5 inscrita. La carrera 001 es de tipo de periodo 6.
    ''' </summary>
    <Theory>
    <InlineData("015", 1, "1C 2N", 2)>
    <InlineData("009", 0, "1C 2N", 3)>
    <InlineData("018", 1, "1C 2N 2R", 2)>
    Public Sub MateriasPendientes_YNivelDeLaMateriaMasBaja(facultad As String, reprobadas As Integer, pendientes As String, nivelMasBajo As Integer)
        Limpia()
        Materia(1, 2)
        Materia(2, 1)
        Materia(3, 3)
        Materia(4, 1, obligatoria:=False)
        Materia(5, 2)
        Alumno(1, 2024)
        Kardex(1, 1, "2024-2025", "S1", "5", "R")
        Inscrita(1, 5, "2024-2025", "S2")

        Call New CalcularFacade(Conexion, facultad).CalculaDatosFacultad(1, Carrera, 2020, 2024, 0, Ciclo("S2"))

        Assert.Equal({2D, reprobadas, nivelMasBajo}, Valores("AlumnosDatosFacultad", 1, "mat_p", "mat_p_reprobadas", "semestre_mas_bajo"))
        Assert.Equal(pendientes, BaseDatos.Pendientes(1))
    End Sub

    <Fact>
    Public Sub ConteoDeExamenes_Regularizaciones()
        Limpia()
        Materia(1, 1)
        Materia(2, 1, obligatoria:=False)
        Materia(3, 1, obligatoria:=False)
        Alumno(1, 2022)
        Kardex(1, 1, "2023-2024", "S1", "5", "R", ultima:=False)
        Kardex(1, 1, "2023-2024", "S2", "5", "R", tipoExamen:=2, oportunidad:=2, ultima:=False)
        ' Ordinario en la oportunidad 3: cuenta como regularización.
        Kardex(1, 1, "2024-2025", "S1", "8", "A", oportunidad:=3)
        ' Extraordinario en la oportunidad 3: no cuenta.
        Kardex(1, 2, "2023-2024", "S1", "5", "R", tipoExamen:=2, oportunidad:=3, ultima:=False)
        Kardex(1, 2, "2024-2025", "S1", "9", "A", tipoExamen:=4, oportunidad:=4)
        Kardex(1, 3, "2024-2025", "S1", "7", "A", tipoExamen:=3)

        Call New CalcularFacade(Conexion, "020").CalculaDatosFacultad(1, Carrera, 2020, 2022, 0, Ciclo("S2"))

        Assert.Equal({1D, 1D, 1D, 2D, 1D, 1D, 0D, 1D, 16D, 16D},
                     Valores("AlumnosDatosFacultad", 1, "exam_o", "exam_e", "exam_t", "exam_r",
                             "ord_oblig", "extra_oblig", "tit_oblig", "reg_oblig", "cred_op_c", "cred_op_p"))
    End Sub

    <Fact>
    Public Sub DosRegistrosAprobatorios_LanzanErrorConLaClave()
        Limpia()
        Materia(1, 1)
        Alumno(7, 2022)
        Kardex(7, 1, "2023-2024", "S1", "8", "A")
        Kardex(7, 1, "2024-2025", "S1", "9", "A")

        Dim ex = Assert.Throws(Of ErrorCalculoAlumnoException)(
            Function() New CalcularFacade(Conexion, "020").CalculaDatosFacultad(7, Carrera, 2020, 2022, 0, Ciclo("S2")))

        Assert.Equal(7L, ex.ClaveUnica)
        Assert.Contains("2 registros aprobatorios", ex.Message)
    End Sub

End Class
