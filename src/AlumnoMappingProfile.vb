''' <summary>
''' Turns AlumnoDTO records into Alumno objects. Map builds a Carrera and wraps it in a PlanEstudio
''' with the DTO's plan, grade, specialization area and period type, then calls the full Alumno
''' constructor. MapList maps each DTO, in order, into a new list.
''' </summary>
Friend NotInheritable Class AlumnoMappingProfile
    Public Shared Function Map(dto As AlumnoDTO) As Alumno

        Dim carrera = New Carrera(dto.ClaveCarrera, dto.NombreCarrera)

        Dim planEstudio = New PlanEstudio(dto.Plan, carrera, dto.ClaveGrado, dto.AreaEspecializacion,
                                          dto.TipoPeriodo)

        Return New Alumno(dto.ClaveUnica, dto.Nombre, dto.Generacion, dto.RegistroPortal, dto.TipoIngreso,
                          planEstudio, dto.CicloUltimaInscripcion, dto.PeriodoUltimaInscripcion)
    End Function
    '
    Friend Shared Function MapList(alumnoDTO As List(Of AlumnoDTO)) As List(Of Alumno)
        Dim lista = New List(Of Alumno)
        For Each dto In alumnoDTO
            lista.Add(Map(dto))
        Next
        Return lista
    End Function
End Class
