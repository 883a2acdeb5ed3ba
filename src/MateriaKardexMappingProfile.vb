''' <summary>
''' Converts MateriaKardexDTO rows into MateriaKardex objects, passing fields positionally in the
''' constructor's order, so changing either signature means rechecking that order. The record-type
''' and grade-type values are cast with CType to TIPO_REGISTRO_KARDEX and TIPO_CALIFICACION; Alumno
''' later keeps only rows whose record type is calificacion. MapList maps each DTO, in order, into a
''' new list.
''' </summary>
Friend NotInheritable Class MateriaKardexMappingProfile

    Public Shared Function Map(dto As MateriaKardexDTO) As MateriaKardex

        Return New MateriaKardex(dto.ClaveMateria,
                                      dto.Ciclo,
                                      dto.Periodo,
                                      dto.RpeProfesor, dto.ClaveTipoExamen, dto.Calificacion,
                                      dto.FechaActa, dto.EstadoMateria, dto.NumeroOportunidad,
                                      dto.ClaveGrupo, dto.NumeroActa,
                                      CType(dto.TipoRegistroKardex, Enumeradores.TIPO_REGISTRO_KARDEX),
                                      CType(dto.TipoCalificacion, Enumeradores.TIPO_CALIFICACION),
                                      dto.UltimaCalificacion)
    End Function
    '
    Friend Shared Function MapList(LMateriaKardexDTO As List(Of MateriaKardexDTO)) As List(Of MateriaKardex)
        Dim lista = New List(Of MateriaKardex)
        For Each dto In LMateriaKardexDTO
            lista.Add(Map(dto))
        Next
        Return lista
    End Function
End Class
