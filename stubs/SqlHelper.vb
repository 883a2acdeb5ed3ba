' Stand-in de la biblioteca SqlHelper de la facultad, que no se puede obtener: ConsultorSQL ejecuta
' en PostgreSQL, por medio de Npgsql, una función (el "procedimiento") o un texto SQL.
Imports System.Globalization
Imports System.Text.Json
Imports Npgsql
Imports NpgsqlTypes

Namespace SqlHelper

    Public NotInheritable Class Enumeradores
        Public Enum TipoResultado
            DataTable
            DataSet
            NonQuery
        End Enum
    End Class

    Public Class ConsultorSQL

        Private ReadOnly _connectionString As String

        Public Sub New(connectionString As String)
            _connectionString = connectionString
        End Sub

        ''' <summary>
        ''' Un procedimiento llama a la función de ese nombre con argumentos nombrados (la llave sin
        ''' '@'), sólo los que se dan, así los valores por omisión de la función cubren el resto. Un
        ''' texto se ejecuta como está. Los valores viajan como texto sin tipo para que PostgreSQL
        ''' los convierta al tipo que espera; un DataTable viaja como arreglo json de sus filas.
        ''' Devuelve un DataTable, un DataSet con esa tabla o el número de filas.
        ''' </summary>
        Public Function Ejecutar(consulta As String, esProcedimiento As Boolean, tipo As Enumeradores.TipoResultado,
                                 parametros As Dictionary(Of String, Object)) As Object

            Using conexion As New NpgsqlConnection(_connectionString)
                conexion.Open()
                Using comando As New NpgsqlCommand(consulta, conexion)
                    Dim argumentos As New List(Of String)
                    For Each parametro In If(parametros, New Dictionary(Of String, Object))
                        Dim nombre = parametro.Key.TrimStart("@"c)
                        argumentos.Add($"{nombre} => @{nombre}")
                        comando.Parameters.Add(New NpgsqlParameter(nombre, NpgsqlDbType.Unknown) With {.Value = ComoTexto(parametro.Value)})
                    Next
                    If esProcedimiento Then
                        comando.CommandText = $"SELECT * FROM {consulta}({String.Join(", ", argumentos)})"
                    End If

                    If tipo = Enumeradores.TipoResultado.NonQuery Then
                        Return comando.ExecuteNonQuery()
                    End If
                    Dim tabla As New DataTable
                    Using adaptador As New NpgsqlDataAdapter(comando)
                        adaptador.Fill(tabla)
                    End Using
                    If tipo = Enumeradores.TipoResultado.DataSet Then
                        Dim resultado As New DataSet
                        resultado.Tables.Add(tabla)
                        Return resultado
                    End If
                    Return tabla
                End Using
            End Using

        End Function

        Private Shared Function ComoTexto(valor As Object) As Object
            If valor Is Nothing Then
                Return DBNull.Value
            End If
            If TypeOf valor Is DataTable Then
                Dim tabla = DirectCast(valor, DataTable)
                Dim filas = From fila In tabla.Rows.Cast(Of DataRow)()
                            Select tabla.Columns.Cast(Of DataColumn)().ToDictionary(Function(c) c.ColumnName, Function(c) fila(c))
                Return JsonSerializer.Serialize(filas.ToList())
            End If
            Return Convert.ToString(valor, CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
