''' <summary>
''' Wraps the database calls used to calculate student data. SqlRepositoryBase builds one
''' ConsultorSQL from a connection string, and every method of AlumnosDatosRepository sends its work
''' through that object. Four read methods call stored procedures with cycle and period plus
''' optional filters, and they return DataTables that AlumnosDatosQuery maps and groups. Three
''' insert methods pass fields of an already computed Alumno to stored procedures and return the raw
''' DataTable or DataSet, whose first cell the caller checks for success. Two further methods run
''' inline SQL text with no parameters.
''' </summary>
Public MustInherit Class SqlRepositoryBase
    ''' <summary>
    ''' There is one ConsultorSQL per repository instance; it is created once in the constructor and
    ''' shared by every query and insert of derived classes.
    ''' </summary>
    Protected ReadOnly _consultor As SqlHelper.ConsultorSQL

    Protected Sub New(connectionString As String)
        _consultor = New SqlHelper.ConsultorSQL(connectionString)
    End Sub
End Class

Friend Class AlumnosDatosRepository
    Inherits SqlRepositoryBase

    ''' <summary>
    ''' The connection string goes straight to the base class, which owns the ConsultorSQL.
    ''' </summary>
    Friend Sub New(connectionString As String)
        MyBase.New(connectionString)
    End Sub

    ''' <summary>
    ''' Fetches the student rows that GetAlumnos maps to AlumnoDTO; when it returns no rows, the
    ''' kardex and enrollment queries are not run.
    ''' </summary>
    Friend Function ConsultarDatosAlumnoBD(claveUnica As String, carrera As String, plan As Short?, generacion As Short?, areaEspecializacion As Short?, cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar) As DataTable

        Dim nombreSP As String
        Dim parameters As Dictionary(Of String, Object)

        nombreSP = "sp_InfoAlumnosCalculaDatos"

        ' Cycle and period are always sent, while each of the remaining filters is added only when
        ' it has a value.
        parameters = New Dictionary(Of String, Object) From {
            {"@ciclo", cicloEscolar.Ciclo},
            {"@periodo", cicloEscolar.Periodo}
        }


        ' An empty string and Nothing both count as not supplied, so the parameter is left out of
        ' the call entirely; for example, claveUnica = "" with plan = 3 and no other filters sends
        ' only @ciclo, @periodo and @plan.
        If Not String.IsNullOrEmpty(claveUnica) Then
            parameters.Add("@clave_unica", claveUnica)
        End If
        If Not String.IsNullOrEmpty(carrera) Then
            parameters.Add("@carrera", carrera)
        End If
        If plan IsNot Nothing Then
            parameters.Add("@plan", plan)
        End If
        If generacion IsNot Nothing Then
            parameters.Add("@generacion", generacion)
        End If
        If areaEspecializacion IsNot Nothing Then
            parameters.Add("@area_especializacion", areaEspecializacion)
        End If

        ' The True flag goes with a stored procedure name, whereas the inline queries below pass
        ' False with SQL text; the result is requested as a DataTable.
        Return _consultor.Ejecutar(nombreSP, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)

    End Function

    ''' <summary>
    ''' Uses the same filter handling and Periodo as ConsultarDatosAlumnoBD, against the procedure
    ''' whose rows GetMateriasPlan maps to MateriaPlanDTO.
    ''' </summary>
    Friend Function GetInfoPlanEstudios(claveUnica As String, carrera As String, plan As Short?, generacion As Short?, areaEspecializacion As Short?,
                                        cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar) As DataTable

        Dim nombreSP As String
        Dim parameters As Dictionary(Of String, Object)

        nombreSP = "sp_InfoPlanEstudiosCalculaDatos"

        parameters = New Dictionary(Of String, Object) From {
            {"@ciclo", cicloEscolar.Ciclo},
            {"@periodo", cicloEscolar.Periodo}
        }


        If Not String.IsNullOrEmpty(claveUnica) Then
            parameters.Add("@clave_unica", claveUnica)
        End If
        If Not String.IsNullOrEmpty(carrera) Then
            parameters.Add("@carrera", carrera)
        End If
        If plan IsNot Nothing Then
            parameters.Add("@plan", plan)
        End If
        If generacion IsNot Nothing Then
            parameters.Add("@generacion", generacion)
        End If
        If areaEspecializacion IsNot Nothing Then
            parameters.Add("@area_especializacion", areaEspecializacion)
        End If

        Return _consultor.Ejecutar(nombreSP, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)

    End Function

    ''' <summary>
    ''' Returns the kardex rows for the filtered students, which GetAlumnos groups by clave,
    ''' carrera, plan and generacion.
    ''' </summary>
    Friend Function GetInfoKardex(claveUnica As String, carrera As String, plan As Short?, generacion As Short?, areaEspecializacion As Short?,
                                  cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar) As DataTable

        Dim nombreSP As String
        Dim parameters As Dictionary(Of String, Object)

        nombreSP = "sp_InfoKardexCalculaDatos"

        ' Unlike the student and plan queries, the period sent here is PeriodoMaximo instead of
        ' Periodo, and GetInfoInscripciones does the same.
        parameters = New Dictionary(Of String, Object) From {
            {"@ciclo", cicloEscolar.Ciclo},
            {"@periodo", cicloEscolar.PeriodoMaximo}
        }


        If Not String.IsNullOrEmpty(claveUnica) Then
            parameters.Add("@clave_unica", claveUnica)
        End If
        If Not String.IsNullOrEmpty(carrera) Then
            parameters.Add("@carrera", carrera)
        End If
        If plan IsNot Nothing Then
            parameters.Add("@plan", plan)
        End If
        If generacion IsNot Nothing Then
            parameters.Add("@generacion", generacion)
        End If
        If areaEspecializacion IsNot Nothing Then
            parameters.Add("@area_especializacion", areaEspecializacion)
        End If


        Return _consultor.Ejecutar(nombreSP, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)

    End Function

    ''' <summary>
    ''' Returns the enrollment rows for the filtered students, built from the same parameter set as
    ''' GetInfoKardex, including PeriodoMaximo.
    ''' </summary>
    Friend Function GetInfoInscripciones(claveUnica As String, carrera As String, plan As Short?, generacion As Short?, areaEspecializacion As Short?,
                                         cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar) As DataTable

        Dim nombreSP As String
        Dim parameters As Dictionary(Of String, Object)

        nombreSP = "sp_InfoInscripcionesCalculaDatos"


        parameters = New Dictionary(Of String, Object) From {
            {"@ciclo", cicloEscolar.Ciclo},
            {"@periodo", cicloEscolar.PeriodoMaximo}
        }

        If Not String.IsNullOrEmpty(claveUnica) Then
            parameters.Add("@clave_unica", claveUnica)
        End If
        If Not String.IsNullOrEmpty(carrera) Then
            parameters.Add("@carrera", carrera)
        End If
        If plan IsNot Nothing Then
            parameters.Add("@plan", plan)
        End If
        If generacion IsNot Nothing Then
            parameters.Add("@generacion", generacion)
        End If
        If areaEspecializacion IsNot Nothing Then
            parameters.Add("@area_especializacion", areaEspecializacion)
        End If

        Return _consultor.Ejecutar(nombreSP, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)

    End Function

    ''' <summary>
    ''' Sends every computed average and count of one student to the insert procedure, and
    ''' InsertarAlumnosDatosFacultad reads the first cell of the returned table as the outcome.
    ''' Promedios, ConteoMaterias, ConteoCreditos, ConteoExamenes and PlanEstudio are all read here,
    ''' so they must be filled before the call.
    ''' </summary>
    Friend Function InsertarAlumnosDatosFacultadBD(alumno As Alumno) As DataTable

        Dim nombreSP As String
        Dim parameters As Dictionary(Of String, Object)

        nombreSP = "Inserta_AlumnosDatosFacultad9"

        ' Pending subject collections are sent as their Count, and the generation level is capped
        ' at 99, so a NivelGeneracion of 105 is sent as 99 while 12 is sent unchanged.
        parameters = New Dictionary(Of String, Object) From {
            {"@clave", alumno.ClaveUnica},
            {"@semestre_a", alumno.NivelActual},
            {"@prom_i", alumno.Promedios.Inscripcion.Resultado},
            {"@prom", alumno.Promedios.General.Resultado},
            {"@prom_cert", alumno.Promedios.Certificado.Resultado},
            {"@mat_cur", alumno.ConteoMaterias.cursadas},
            {"@mat_a", alumno.ConteoMaterias.aprobadas},
            {"@mat_p_reprobadas", alumno.ConteoMaterias.pendientesReprobadas.Count},
            {"@mat_p", alumno.ConteoMaterias.pendientes.Count},
            {"@cred_cur", alumno.ConteoCreditos.cursados},
            {"@cred_a", alumno.ConteoCreditos.aprobados},
            {"@cred_op_p", alumno.ConteoCreditos.optativosAprobados},
            {"@cred_op_c", alumno.ConteoCreditos.optativosCursados},
            {"@exam_o", alumno.ConteoExamenes.ordinarios},
            {"@exam_e", alumno.ConteoExamenes.extraOrdinarios},
            {"@exam_t", alumno.ConteoExamenes.titulos},
            {"@exam_r", alumno.ConteoExamenes.regularizaciones},
            {"@cond", alumno.Condicion},
            {"@mat_cur_ob", alumno.ConteoMaterias.cursadasObligatorias},
            {"@mat_apr_ob", alumno.ConteoMaterias.aprobadasObligatorias},
            {"@ord_oblig", alumno.ConteoExamenes.ordinariosObligatorios},
            {"@extra_oblig", alumno.ConteoExamenes.extraordinariosObligatorios},
            {"@tit_oblig", alumno.ConteoExamenes.titulosObligatorios},
            {"@reg_oblig", alumno.ConteoExamenes.regularizacionesObligatorias},
            {"@semestre_g", If(alumno.NivelGeneracion <= 99, alumno.NivelGeneracion, 99)},
            {"@semestre_mas_bajo", alumno.NivelMateriaMasBaja},
            {"@carrera", alumno.PlanEstudio.Carrera.Clave},
            {"@plan", alumno.PlanEstudio.Plan},
            {"@cve_ultima_ing", alumno.UltimoInglesCursado},
            {"@cve_ing_cur", alumno.InglesInscrito},
            {"@generacion", alumno.Generacion}
        }

        Return _consultor.Ejecutar(nombreSP, True, SqlHelper.Enumeradores.TipoResultado.DataTable, parameters)

    End Function

    ''' <summary>
    ''' Stores one student's average for a single period; the average arrives already formatted as a
    ''' string and is passed through unchanged. The result is a DataSet, and only its first table is
    ''' read by InsertaPromediosxPeriodo.
    ''' </summary>
    Friend Function InsertarPromediosxPeriodoBD(alumno As Alumno, promedioGeneral As String, cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar) As DataSet

        Dim nombreSP As String
        Dim parameters As Dictionary(Of String, Object)

        nombreSP = "Inserta_AlumnosPromedioxSemestre3"

        parameters = New Dictionary(Of String, Object) From {
            {"clave", alumno.ClaveUnica},
            {"prom", promedioGeneral},
            {"ciclo", cicloEscolar.Ciclo},
            {"periodo", cicloEscolar.Periodo},
            {"plan", alumno.PlanEstudio.Plan},
            {"carrera", alumno.PlanEstudio.Carrera.Clave},
            {"generacion", alumno.Generacion},
            {"@nivel", alumno.NivelActual}
        }

        Return _consultor.Ejecutar(nombreSP, True, SqlHelper.Enumeradores.TipoResultado.DataSet, parameters)

    End Function

    ''' <summary>
    ''' Stores one student's average for a whole school cycle, given as a string, together with
    ''' subject, credit and exam counts. Compared with InsertarAlumnosDatosFacultadBD, it sends no
    ''' obligatory-subject counts and only the failed-pending count.
    ''' </summary>
    Friend Function InsertarPromedioCicloEscolarBD(alumno As Alumno, promGeneral As String, ciclo As String) As DataSet

        Dim nombreSP As String
        Dim parameters As Dictionary(Of String, Object)

        nombreSP = "Inserta_AlumnosPromedioxCicloEscolar4"

        parameters = New Dictionary(Of String, Object) From {
            {"@clave", alumno.ClaveUnica},
            {"@prom", promGeneral},
            {"@mat_cur", alumno.ConteoMaterias.cursadas},
            {"@mat_a", alumno.ConteoMaterias.aprobadas},
            {"@materias_p_reprobadas", alumno.ConteoMaterias.pendientesReprobadas.Count},
            {"@cred_cur", alumno.ConteoCreditos.cursados},
            {"@cred_a", alumno.ConteoCreditos.aprobados},
            {"@cred_op_p", alumno.ConteoCreditos.optativosAprobados},
            {"@cred_op_c", alumno.ConteoCreditos.optativosCursados},
            {"@exam_o", alumno.ConteoExamenes.ordinarios},
            {"@exam_e", alumno.ConteoExamenes.extraOrdinarios},
            {"@exam_t", alumno.ConteoExamenes.titulos},
            {"@exam_r", alumno.ConteoExamenes.regularizaciones},
            {"@ciclo", ciclo},
            {"@plan", alumno.PlanEstudio.Plan},
            {"@carrera", alumno.PlanEstudio.Carrera.Clave},
            {"@generacion", alumno.Generacion},
            {"@nivel", alumno.NivelActual}
        }

        Return _consultor.Ejecutar(nombreSP, True, SqlHelper.Enumeradores.TipoResultado.DataSet, parameters)

    End Function

    ''' <summary>
    ''' Lists the clave, career and specialization area of students in AlumnosTipoAlumnoInscripcion,
    ''' paired with their AlumnosCarreras rows of the same career and plan.
    ''' </summary>
    Friend Function ObtenerAlumnosConInscripcionBD() As DataTable

        Dim consulta As String

        consulta = "SELECT  
	                                   ATI.clave_unica, 
	                                   ATI.clave_carrera, 
	                                   AC.clave_area_especializacion
                                   FROM AlumnosTipoAlumnoInscripcion ATI
                                   LEFT JOIN AlumnosCarreras AC ON ATI.clave_unica = AC.clave_unica
                                   WHERE
	                                   ATI.clave_carrera = AC.clave_carrera 
                                   And ATI.clave_plan_estudios = AC.clave_plan_estudios"

        ' False marks the text as plain SQL, and Nothing is passed because the query takes no
        ' parameters.
        Return _consultor.Ejecutar(consulta, False, SqlHelper.Enumeradores.TipoResultado.DataTable, Nothing)

    End Function

    ''' <summary>
    ''' Reads the ingles_en_promedio column from every Facultad row; PermiteInglesEnPromedio uses
    ''' only the first row.
    ''' </summary>
    Friend Function InglesEnPromedio() As DataTable

        Dim consulta As String

        consulta = "SELECT ingles_en_promedio from Facultad"

        Return _consultor.Ejecutar(consulta, False, SqlHelper.Enumeradores.TipoResultado.DataTable, Nothing)

    End Function

End Class
