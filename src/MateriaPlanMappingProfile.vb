''' <summary>
''' Converts MateriaPlanDTO rows into MateriaPlan objects by passing fourteen DTO fields
''' positionally, so their order must match the MateriaPlan constructor's parameters. MapList maps
''' every DTO of the input list, in order, into a new list.
''' </summary>
Friend NotInheritable Class MateriaPlanMappingProfile
    Public Shared Function Map(dto As MateriaPlanDTO) As MateriaPlan
        Return New MateriaPlan(
            dto.ClaveMateria,
            dto.Nombre,
            dto.ClaveArea,
            dto.ClaveDepartamento,
            dto.ClaveTipo,
            dto.Nivel,
            dto.HorasPorSemana,
            dto.Creditos,
            dto.MateriaComun,
            dto.AceptaLiterales,
            dto.EsObligatoria,
            dto.Carrera,
            dto.Plan,
            dto.AreaEspecializacion
            )
    End Function
    '
    Friend Shared Function MapList(LMateriasPlanDTO As List(Of MateriaPlanDTO)) As List(Of MateriaPlan)
        Dim lista = New List(Of MateriaPlan)
        For Each dto In LMateriasPlanDTO
            lista.Add(Map(dto))
        Next
        Return lista
    End Function
End Class
