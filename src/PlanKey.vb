''' <summary>
''' Key of one study plan: career, plan and specialization area. Equal by value.
''' </summary>
Friend Structure PlanKey
    Friend ReadOnly Carrera As String
    Friend ReadOnly Plan As Integer
    Friend ReadOnly AreaEspecializacion As Integer

    Friend Sub New(carrera As String, plan As Integer, areaEspecializacion As Integer)
        Me.Carrera = carrera
        Me.Plan = plan
        Me.AreaEspecializacion = areaEspecializacion
    End Sub
End Structure
