''' <summary>
''' Builds students' academic records for a school cycle and optional filters, and writes their
''' computed results back to the database. It reads student rows, kardex rows and enrollment rows
''' through the shared AlumnosDatosRepository, and maps each table to DTO lists with MiniMapper. It
''' then groups kardex and enrollment DTOs by an AlumnoKey of clave, carrera, plan and generacion,
''' and attaches each group to the matching Alumno. The insert methods turn the first cell returned
''' by the stored procedure into a Boolean: a value of 1 counts as success, and anything else,
''' including no result at all, counts as failure.
''' </summary>
Friend Class AlumnosDatosQuery
    Implements IAlumnosDatosQuery

    Private ReadOnly _repository As AlumnosDatosRepository

    Friend Sub New(repository As AlumnosDatosRepository)
        _repository = repository
    End Sub


    Friend Function GetAlumnos(cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar, claveUnica As String, carrera As String, plan As Short?,
                               generacion As Short?, areaEspecializacion As Short?) As List(Of Alumno) Implements IAlumnosDatosQuery.GetAlumnos

        Dim alumnos As List(Of Alumno)

        'Recuperamos toda la información implicada
        Dim dt As DataTable
        Dim dtKardex As DataTable
        Dim dtInscripciones As DataTable

        alumnos = New List(Of Alumno)
        dt = _repository.ConsultarDatosAlumnoBD(claveUnica, carrera, plan, generacion, areaEspecializacion, cicloEscolar)

        ' When no student matches, the kardex and enrollment queries are skipped and an empty list
        ' is returned, so callers get a list rather than Nothing.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return alumnos
        End If
        ' The same filters and cycle are passed as for the student query, but the repository sends
        ' PeriodoMaximo rather than Periodo for these two queries.
        dtKardex = _repository.GetInfoKardex(claveUnica, carrera, plan, generacion, areaEspecializacion, cicloEscolar)
        dtInscripciones = _repository.GetInfoInscripciones(claveUnica, carrera, plan, generacion, areaEspecializacion, cicloEscolar)

        Dim alumnosDTO As List(Of AlumnoDTO) = MiniMapper.MapList(Of AlumnoDTO)(dt)

        Dim kardexPorAlumno As Dictionary(Of AlumnoKey, List(Of MateriaKardexDTO)) = AgruparKardex(dtKardex)
        Dim inscripcionesPorAlumno As Dictionary(Of AlumnoKey, List(Of MateriaInscritaDTO)) = AgruparInscripciones(dtInscripciones)

        Return ConstruirAlumnos(alumnosDTO, kardexPorAlumno, inscripcionesPorAlumno)

    End Function

    ''' <summary>
    ''' Maps kardex rows to DTOs and buckets them per student key; a student with several careers or
    ''' plans gets one bucket per combination.
    ''' </summary>
    Private Function AgruparKardex(dt As DataTable) As Dictionary(Of AlumnoKey, List(Of MateriaKardexDTO))

        Dim kardexDTO As List(Of MateriaKardexDTO) = MiniMapper.MapList(Of MateriaKardexDTO)(dt)

        ' Lookups in ConstruirAlumnos build fresh AlumnoKey instances, so matching depends on
        ' AlumnoKey's own equality and hashing.
        Return kardexDTO.GroupBy(Function(k) New AlumnoKey(k.ClaveUnica, k.Carrera, k.Plan, k.Generacion)).ToDictionary(Function(g) g.Key, Function(g) g.ToList())
    End Function

    Private Function AgruparInscripciones(dt As DataTable) As Dictionary(Of AlumnoKey, List(Of MateriaInscritaDTO))

        Dim inscritasDTO = MiniMapper.MapList(Of MateriaInscritaDTO)(dt)

        Return inscritasDTO.GroupBy(Function(i) New AlumnoKey(i.ClaveUnica, i.Carrera, i.Plan, i.Generacion)).ToDictionary(Function(g) g.Key, Function(g) g.ToList())
    End Function

    Private Function ConstruirAlumnos(alumnosDTO As List(Of AlumnoDTO), kardexPorAlumno As Dictionary(Of AlumnoKey, List(Of MateriaKardexDTO)),
                      inscripcionesPorAlumno As Dictionary(Of AlumnoKey, List(Of MateriaInscritaDTO))) As List(Of Alumno)
        Dim alumnosFinal As New List(Of Alumno)()

        For Each alDto In alumnosDTO
            Dim al As Alumno = AlumnoMappingProfile.Map(alDto)
            ' This key must use the same four fields as the grouping keys; here the career comes
            ' from ClaveCarrera, and areaEspecializacion is not part of it, so rows that differ
            ' only by area fall into one group.
            Dim key = New AlumnoKey(alDto.ClaveUnica, alDto.ClaveCarrera, alDto.Plan, alDto.Generacion)

            ' A student with no kardex or enrollment rows keeps whatever lists
            ' AlumnoMappingProfile.Map left on it.
            If kardexPorAlumno.ContainsKey(key) Then
                al.LMateriasKardex = MateriaKardexMappingProfile.MapList(kardexPorAlumno(key))
            End If
            If inscripcionesPorAlumno.ContainsKey(key) Then
                al.LMateriasInscritas = MateriaInscritaMappingProfile.MapList(inscripcionesPorAlumno(key))
            End If
            alumnosFinal.Add(al)
        Next
        Return alumnosFinal
    End Function

    Friend Function GetMateriasPlan(facultad As String, cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar, claveUnica As String, carrera As String, plan As Short?, generacion As Short?, areaEspecializacion As Short?) As HashSet(Of MateriaPlan) Implements IAlumnosDatosQuery.GetMateriasPlan

        Dim dt As DataTable

        dt = _repository.GetInfoPlanEstudios(claveUnica, carrera, plan, generacion, areaEspecializacion, cicloEscolar)

        Dim dto = MiniMapper.MapList(Of MateriaPlanDTO)(dt)

        ' Duplicates collapse according to MateriaPlan's equality, so the set can hold fewer items
        ' than the table has rows.
        Return New HashSet(Of MateriaPlan)(MateriaPlanMappingProfile.MapList(dto))

    End Function

    Friend Function PermiteInglesEnPromedio() As Boolean Implements IAlumnosDatosQuery.PermiteInglesEnPromedio

        Dim dt As DataTable

        dt = _repository.InglesEnPromedio()

        ' Expects at least one row from Facultad and reads only the first; the column value is
        ' converted implicitly to Boolean.
        Return dt.Rows(0)("ingles_en_promedio")

    End Function

    Friend Function InsertarAlumnosDatosFacultad(alumno As Alumno, CicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar) As Boolean Implements IAlumnosDatosQuery.InsertarAlumnosDatosFacultad

        Dim dt As DataTable
        dt = _repository.InsertarAlumnosDatosFacultadBD(alumno)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return False
        End If
        ' Only a first cell equal to 1 counts as success; for example, 0 or 2 returns False.
        If dt.Rows(0)(0) = 1 Then
            Return True
        End If

        Return False

    End Function

    Friend Function InsertaPromediosxPeriodo(alumno As Alumno, promedioGeneral As String, cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar) As Boolean Implements IAlumnosDatosQuery.InsertaPromediosxPeriodo

        Dim resultado As DataSet
        resultado = _repository.InsertarPromediosxPeriodoBD(alumno, promedioGeneral, cicloEscolar)

        ' Only the first table of the returned DataSet is inspected, using the same rule of 1 for
        ' success.
        If resultado IsNot Nothing AndAlso resultado.Tables(0).Rows.Count > 0 Then
            If resultado.Tables(0).Rows(0)(0) = 1 Then
                Return True
            End If
        End If

        Return False

    End Function

    Friend Function InsertarPromedioCicloEscolar(alumno As Alumno, promGeneral As String, ciclo As String) As Boolean Implements IAlumnosDatosQuery.InsertarPromedioCicloEscolar

        Dim resultado As DataSet
        resultado = _repository.InsertarPromedioCicloEscolarBD(alumno, promGeneral, ciclo)

        ' Same success rule as InsertaPromediosxPeriodo, except that the cycle arrives as a plain
        ' string instead of a CicloEscolar.
        If resultado IsNot Nothing AndAlso resultado.Tables(0).Rows.Count > 0 Then
            If resultado.Tables(0).Rows(0)(0) = 1 Then
                Return True
            End If
        End If

        Return False

    End Function


End Class
