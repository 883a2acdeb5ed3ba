''' <summary>
''' Holds subject counts and lists of subject keys, which the service writes as rows with states N,
''' R, C and E.
''' </summary>
Friend Class MateriasAlumno
    Public cursadas As Short = 0
    Public aprobadas As Short = 0
    Public aprobadasObligatorias As Short = 0
    Public cursadasObligatorias As Short = 0

    Public pendientes As New List(Of Integer)
    Public pendientesReprobadas As New List(of Integer)
    Public pendientesCursando As New List(Of Integer)
    Public errores As New List(Of Integer)
End Class
