' Holds one enrolled-subject row as flat properties, each tagged with a MapFromAttribute naming
' the source field it corresponds to. An instance is built in one of two ways. The parameterless
' constructor leaves every property at its default, so the properties are assigned afterwards. The
' full constructor fills the properties from its arguments.
Imports MiniMapper

Friend Class MateriaInscritaDTO

#Region "Mapeo"

    <MapFromAttribute("clave_unica")>
    Public Property ClaveUnica As Long

    <MapFromAttribute("cve_carrera")>
    Public Property Carrera As String

    <MapFromAttribute("cve_plan_estudios")>
    Public Property Plan As Short

    <MapFromAttribute("generacion")>
    Public Property Generacion As Short

    <MapFromAttribute("clave_materia")>
    Public Property ClaveMateria As Integer

    ''' <summary>
    ''' ClaveMateriaPlan reads from clave_materia_revalidacion_normal, so searching for the property
    ''' name will not find the source field.
    ''' </summary>
    <MapFromAttribute("clave_materia_revalidacion_normal")>
    Public Property ClaveMateriaPlan As Integer

    <MapFromAttribute("clave_grupo")>
    Public Property ClaveGrupo As String

    <MapFromAttribute("clave_ciclo_escolar")>
    Public Property Ciclo As String

    <MapFromAttribute("periodo")>
    Public Property Periodo As String

    <MapFromAttribute("num_oportunidad")>
    Public Property NumOportunidad As Short

#End Region

    Sub New()

    End Sub

    ''' <summary>
    ''' The arguments come in the same order as the properties in the mapping region, and
    ''' claveCicloEscolar is stored in Ciclo.
    ''' </summary>
    Sub New(ByVal claveUnica As Long, ByVal carrera As String, ByVal plan As Short, ByVal generacion As Short,
            ByVal claveMateria As Integer, ByVal claveMateriaPlan As Integer, ByVal claveGrupo As String,
            ByVal claveCicloEscolar As String, ByVal periodo As String, ByVal numOportunidad As Short,
            ByVal nivel As Short, ByVal esIngles As Boolean)
        Me.ClaveUnica = claveUnica
        Me.Carrera = carrera
        Me.Plan = plan
        Me.Generacion = generacion
        Me.ClaveMateria = claveMateria
        Me.ClaveMateriaPlan = claveMateriaPlan
        Me.ClaveGrupo = claveGrupo
        Me.Ciclo = claveCicloEscolar
        Me.Periodo = periodo
        Me.NumOportunidad = numOportunidad

    End Sub

End Class
