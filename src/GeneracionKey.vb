''' <summary>
''' Key of one generation in one career, plan and specialization area. Equal by value.
''' </summary>
Friend Structure GeneracionKey
    Friend ReadOnly Carrera As String
    Friend ReadOnly Plan As Integer
    Friend ReadOnly AreaEspecializacion As Integer
    Friend ReadOnly Generacion As Integer

    Friend Sub New(carrera As String, plan As Integer, areaEspecializacion As Integer, generacion As Integer)
        Me.Carrera = carrera
        Me.Plan = plan
        Me.AreaEspecializacion = areaEspecializacion
        Me.Generacion = generacion
    End Sub
End Structure
