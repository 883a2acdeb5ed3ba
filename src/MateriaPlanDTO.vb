' Describes one subject as it appears in a study plan, with its name, area, department, type,
' level, weekly hours, credits and boolean flags. Each property is tagged with the source field it
' corresponds to.
Imports MiniMapper

Friend Class MateriaPlanDTO

#Region "Mapeo"
    ''' <summary>
    ''' These source names are clave_carrera and clave_plan_estudios, not the cve_ prefixed names
    ''' that the other two DTOs map from.
    ''' </summary>
    <MapFromAttribute("clave_carrera")>
    Public Property Carrera() As String

    <MapFromAttribute("clave_plan_estudios")>
    Public Property Plan() As Short

    <MapFromAttribute("clave_area_especializacion")>
    Public Property AreaEspecializacion() As Short

    <MapFromAttribute("clave_materia")>
    Public Property ClaveMateria() As Integer

    <MapFromAttribute("nombre")>
    Public Property Nombre() As String

    <MapFromAttribute("clave_area")>
    Public Property ClaveArea() As Short

    <MapFromAttribute("clave_departamento")>
    Public Property ClaveDepartamento() As Short

    <MapFromAttribute("clave_tipo")>
    Public Property ClaveTipo() As Short

    <MapFromAttribute("nivel")>
    Public Property Nivel() As Short

    <MapFromAttribute("horas_por_semana")>
    Public Property HorasPorSemana() As Short

    <MapFromAttribute("creditos")>
    Public Property Creditos() As Short

    <MapFromAttribute("materia_comun")>
    Public Property MateriaComun() As Boolean

    <MapFromAttribute("acepta_literales")>
    Public Property AceptaLiterales() As Boolean

    <MapFromAttribute("es_obligatoria")>
    Public Property EsObligatoria() As Boolean
#End Region

    Sub New()
    End Sub
End Class
