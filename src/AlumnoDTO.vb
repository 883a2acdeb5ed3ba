Imports MiniMapper

''' <summary>
''' One student in one career, plan and generation, as sp_InfoAlumnosCalculaDatos returns it.
''' </summary>
Friend Class AlumnoDTO

#Region "Mapeo"
    ''' <summary>
    ''' Each attribute names the result column that MapList copies into the property after
    ''' Convert.ChangeType to its type, so an integer column still fills a Short; a NULL column
    ''' leaves the property at its default of 0, Nothing or False.
    ''' </summary>
    <MapFromAttribute("clave_unica")>
    Public Property ClaveUnica() As Long
    <MapFromAttribute("nombre")>
    Public Property Nombre() As String
    <MapFromAttribute("generacion")>
    Public Property Generacion() As Short
    <MapFromAttribute("registro_portal")>
    Public Property RegistroPortal() As Boolean
    <MapFromAttribute("tipo_ingreso")>
    Public Property TipoIngreso() As Integer
    <MapFromAttribute("clave_carrera")>
    Public Property ClaveCarrera() As String
    <MapFromAttribute("nombre_carrera")>
    Public Property NombreCarrera() As String
    <MapFromAttribute("clave_plan_estudios")>
    Public Property Plan() As Short
    <MapFromAttribute("clave_grado")>
    Public Property ClaveGrado() As String
    <MapFromAttribute("clave_area_especializacion")>
    Public Property AreaEspecializacion() As Short
    <MapFromAttribute("tipo_periodo")>
    Public Property TipoPeriodo() As Integer
    <MapFromAttribute("ciclo_ultima_inscripcion")>
    Public Property CicloUltimaInscripcion() As String
    <MapFromAttribute("periodo_ultima_inscripcion")>
    Public Property PeriodoUltimaInscripcion() As String
#End Region

    ''' <summary>
    ''' MapList's New constraint needs this parameterless constructor to create one object per row.
    ''' </summary>
    Sub New()
    End Sub
End Class
