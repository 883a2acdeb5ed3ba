''' <summary>
''' Converts MateriaInscritaDTO rows into MateriaInscrita objects by passing the subject key, plan
''' subject key, group, cycle, period and attempt number positionally to the constructor. MapList
''' maps each DTO, in order, into a new list.
''' </summary>
Friend NotInheritable Class MateriaInscritaMappingProfile
    Public Shared Function Map(dto As MateriaInscritaDTO) As MateriaInscrita
        Return New MateriaInscrita(
            dto.ClaveMateria,
            dto.ClaveMateriaPlan,
            dto.ClaveGrupo,
            dto.Ciclo,
            dto.Periodo,
            dto.NumOportunidad
            )
    End Function
    '
    Friend Shared Function MapList(LMateriaInscritaDTO As List(Of MateriaInscritaDTO)) As List(Of MateriaInscrita)
        Dim lista = New List(Of MateriaInscrita)
        For Each dto In LMateriaInscritaDTO
            lista.Add(Map(dto))
        Next
        Return lista
    End Function
End Class
