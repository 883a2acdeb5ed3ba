' Stand-in simple de la biblioteca Actualiza_Inscritos de la facultad, que no se puede obtener: el
' nuevo estatus es INSCRITO cuando la base tiene una materia inscrita del alumno en ese ciclo y
' periodo, si no NO_INSCRITO.
Imports Calcular_Ciclo_Periodo

Namespace Actualiza_Inscritos

    Public NotInheritable Class Enumeradores
        Public Enum ESTATUSS
            NO_INSCRITO = 0
            INSCRITO = 1
        End Enum
    End Class

    Public Class EstatusAlumno
        Public Property NuevoEstatus As Enumeradores.ESTATUSS
    End Class

    Public Class EstatusAlumnosFacade

        Private ReadOnly _consultor As SqlHelper.ConsultorSQL

        Public Sub New(connectionString As String, facultad As String)
            _consultor = New SqlHelper.ConsultorSQL(connectionString)
        End Sub

        Public Function ActualizaEstadoAlumnos(claveUnica As String, carrera As String, plan As Short, generacion As Short, areaEspecializacion As Short,
                                               cicloEscolar As CicloEscolar) As EstatusAlumno
            Dim parametros = New Dictionary(Of String, Object) From {
                {"@clave_unica", claveUnica},
                {"@ciclo", cicloEscolar.Ciclo},
                {"@periodo", cicloEscolar.Periodo}
            }
            Dim inscritas As DataTable = _consultor.Ejecutar("SELECT 1 FROM Inscripciones WHERE clave_unica = @clave_unica AND clave_ciclo_escolar = @ciclo AND periodo = @periodo",
                                                             False, SqlHelper.Enumeradores.TipoResultado.DataTable, parametros)
            Return New EstatusAlumno With {
                .NuevoEstatus = If(inscritas.Rows.Count > 0, Enumeradores.ESTATUSS.INSCRITO, Enumeradores.ESTATUSS.NO_INSCRITO)
            }
        End Function
    End Class

End Namespace
