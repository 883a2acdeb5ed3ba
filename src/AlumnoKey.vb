''' <summary>
''' Key of one student in one career, plan and generation. As a Structure, two keys with the same
''' values are equal, so the kardex and enrollment rows of each student group under one key.
''' </summary>
Friend Structure AlumnoKey
    Friend ReadOnly ClaveUnica As Long
    Friend ReadOnly Carrera As String
    Friend ReadOnly Plan As Short
    Friend ReadOnly Generacion As Short

    Friend Sub New(claveUnica As Long, carrera As String, plan As Short, generacion As Short)
        Me.ClaveUnica = claveUnica
        Me.Carrera = carrera
        Me.Plan = plan
        Me.Generacion = generacion
    End Sub
End Structure
