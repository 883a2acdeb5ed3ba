' Holds one kardex entry: subject, cycle, group, professor, exam type, grade, act data and status
' flags. Each property is tagged with the source field it corresponds to. Only a parameterless
' constructor exists, so every value is assigned one property at a time after creation. Any
' property left unassigned keeps its type default.
Imports MiniMapper

Friend Class MateriaKardexDTO

#Region "Mapeo"
    <MapFromAttribute("clave_unica")>
    Public Property ClaveUnica() As Long
    <MapFromAttribute("cve_carrera")>
    Public Property Carrera() As String
    <MapFromAttribute("cve_plan_estudios")>
    Public Property Plan() As Short
    <MapFromAttribute("generacion")>
    Public Property Generacion() As Short
    <MapFromAttribute("clave_materia")>
    Public Property ClaveMateria() As Integer
    <MapFromAttribute("clave_ciclo_escolar")>
    Public Property Ciclo() As String
    <MapFromAttribute("periodo")>
    Public Property Periodo() As String
    <MapFromAttribute("rpe_profesor")>
    Public Property RpeProfesor() As Integer
    <MapFromAttribute("clave_tipo_examen")>
    Public Property ClaveTipoExamen() As Short
    ''' <summary>
    ''' The grade is kept as a String, unlike the numeric key fields around it.
    ''' </summary>
    <MapFromAttribute("calificacion")>
    Public Property Calificacion() As String
    <MapFromAttribute("fecha_acta")>
    Public Property FechaActa() As Date
    <MapFromAttribute("estado_materia")>
    Public Property EstadoMateria() As String
    ''' <summary>
    ''' The source field here is numero_oportunidad, while MateriaInscritaDTO maps its attempt
    ''' number from num_oportunidad.
    ''' </summary>
    <MapFromAttribute("numero_oportunidad")>
    Public Property NumeroOportunidad() As Short
    <MapFromAttribute("clave_grupo")>
    Public Property ClaveGrupo() As String
    <MapFromAttribute("numero_acta")>
    Public Property NumeroActa() As String
    <MapFromAttribute("tipo_registro_kardex")>
    Public Property TipoRegistroKardex() As Short
    <MapFromAttribute("tipo_calificacion")>
    Public Property TipoCalificacion() As Short
    <MapFromAttribute("ultima_calificacion")>
    Public Property UltimaCalificacion() As Boolean
#End Region

    Sub New()

    End Sub


End Class
