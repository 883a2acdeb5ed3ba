Imports Actualiza_Inscritos
Imports Calcular_Ciclo_Periodo

''' <summary>
''' Filters are passed positionally and are nullable. The service interface exposes the same
''' filters as optional parameters.
''' </summary>
Friend Interface IAlumnosDatosQuery
    Function GetAlumnos(cicloEscolar As CicloEscolar, claveUnica As String, carrera As String, plan As Nullable(Of Short),
                        generacion As Nullable(Of Short), areaEspecializacion As Nullable(Of Short)) As List(Of Alumno)
    ''' <summary>
    ''' Unlike the service version, this method takes facultad explicitly.
    ''' </summary>
    Function GetMateriasPlan(facultad As String, cicloEscolar As CicloEscolar, claveUnica As String, carrera As String, plan As Nullable(Of Short),
                             generacion As Nullable(Of Short), areaEspecializacion As Nullable(Of Short)) As HashSet(Of MateriaPlan)
    Function PermiteInglesEnPromedio() As Boolean

    Function InsertarAlumnosDatosFacultad(alumno As Alumno, CicloEscolar As CicloEscolar) As Boolean 'Método para inserción masiva a la tabla AlumnosDatosFacultad
    ''' <summary>
    ''' The general average is passed as text, not as a number.
    ''' </summary>
    Function InsertaPromediosxPeriodo(alumno As Alumno, promedioGeneral As String, cicloEscolar As CicloEscolar) As Boolean 'Método para inserción masiva a la Tabla PromediosXPeriodo.
    Function InsertarPromedioCicloEscolar(alumno As Alumno, promGeneral As String, ciclo As String) As Boolean 'Método para inserción masiva a la Tabla PromedioCicloEscolar.

End Interface

Friend Interface IActualizaMateriasPendientesQuery
    Function ActualizarMateriasPendientes(dt As Data.DataTable) As Boolean 'Método para actualización a materias Pendientes.
End Interface

Friend Interface INivelesService
    Function GetNivelGeneracion(alumno As Alumno, cicloEscolar As CicloEscolar) As Integer
    Function GetNivelActual(alumno As Alumno, cicloEscolar As CicloEscolar) As Integer
End Interface

Friend Interface IOrdenPorGeneracionQuery
    ''' <summary>
    ''' generacion is required here, while AsignarOrden declares it optional.
    ''' </summary>
    Sub ActualizaOrdenPorGeneracion(carrera As String, generacion As Int16)
End Interface

Friend Interface IOrdenPorGeneracionService
    ''' <summary>
    ''' An omitted generacion is passed on as 0, which means every generation.
    ''' </summary>
    Sub AsignarOrden(carrera As String, Optional generacion As Nullable(Of Int16) = Nothing)
End Interface

Friend Interface ICiclosEscolaresService
    Function Crear(ciclo As String, periodo As String) As CicloEscolar
    Function GetCicloEscolarFinal(ciclo As String, idTipoPeriodo As Integer) As CicloEscolar
End Interface

Friend Interface IActualizaInscritosService
    ''' <summary>
    ''' This returns ESTATUSS from Actualiza_Inscritos, not a type from this module's
    ''' Enumeradores.
    ''' </summary>
    Function ActualizaInscritos(alumno As Alumno, cicloEscolar As CicloEscolar, facultad As String) As Actualiza_Inscritos.Enumeradores.ESTATUSS
End Interface

Friend Interface IAlumnosDatosService
    Function GetAlumnos(cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar, Optional claveUnica As String = Nothing, Optional carrera As String = Nothing, Optional plan As Short? = Nothing,
                        Optional generacion As Short? = Nothing, Optional areaEspecializacion As Short? = Nothing) As List(Of Alumno)
    Function GetMateriasPlan(cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar, Optional claveUnica As String = Nothing, Optional carrera As String = Nothing, Optional plan As Short? = Nothing,
                             Optional generacion As Short? = Nothing, Optional areaEspecializacion As Short? = Nothing) As HashSet(Of MateriaPlan)
    ''' <summary>
    ''' alumno is ByRef, so an implementation may replace the caller's reference rather than
    ''' only modifying the object.
    ''' </summary>
    Sub CalculaDatosfacultad(ByRef alumno As CalcularAlumnosDatosFacultad.Alumno, lMateriasPlan As HashSet(Of MateriaPlan), cicloEscolar As CicloEscolar)
    ''' <summary>
    ''' modoCalculo takes the MODO_CALCULO values NORMAL, POR_CICLO or POR_PERIODO.
    ''' </summary>
    Sub CalculaPromedio(alumno As Alumno, lMateriasPlan As HashSet(Of MateriaPlan), cicloEscolar As CicloEscolar, modoCalculo As Enumeradores.MODO_CALCULO, insertar As Boolean)
End Interface

Friend Interface IActualizaMateriasPendientesService
    ''' <summary>
    ''' There are two overloads, one for a list and one for a single student.
    ''' </summary>
    Sub Actualizar(alumnos As List(Of Alumno))
    Sub Actualizar(alumno As Alumno)
End Interface

''' <summary>
''' A student's subject, from the kardex or enrolled, in one cycle and period.
''' </summary>
Friend Interface IMateriaAlumno
    ReadOnly Property ClaveMateriaPlan As Integer
    ReadOnly Property Ciclo As String
    ReadOnly Property Periodo As String
End Interface

Friend Interface IGeneradorArchivoService
    ''' <summary>
    ''' GeneradorArchivoService ignores an empty key.
    ''' </summary>
    Sub InsertarEnArchivoDeTexto(claveUnica As String)
End Interface
