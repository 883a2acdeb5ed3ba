''' <summary>
''' Holds a student's key, career, plan and generation as read-only values set through backing
''' fields, plus a grade that stays writable after construction; the key here is Integer rather than
''' Long.
''' </summary>
Friend Class AlumnoPonderado

    Friend ReadOnly Property claveUnica As Integer
    Friend ReadOnly Property plan As Short
    Friend ReadOnly Property generacion As Short
    Friend ReadOnly Property carrera As String
    Friend Property calificacion() As Double

    Public Sub New(ByVal claveUnica As Integer, ByVal carrera As String, ByVal plan As Short, ByVal generacion As Short, ByVal calificacion As Double)

        Me._claveUnica = claveUnica
        Me._plan = plan
        Me._generacion = generacion
        Me._carrera = carrera
        Me.calificacion = calificacion

    End Sub

End Class
