' Stand-in de la biblioteca MiniMapper de la facultad, que no se puede obtener: llena objetos desde
' las filas de un DataTable según el atributo MapFrom de cada propiedad.
Imports System.Reflection

Namespace MiniMapper

    ''' <summary>
    ''' Nombre de la columna que llena la propiedad.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Property)>
    Public Class MapFromAttribute
        Inherits Attribute

        Public ReadOnly Property Columna As String

        Public Sub New(columna As String)
            _Columna = columna
        End Sub
    End Class

    Public Module Mapeador

        ''' <summary>
        ''' Un T por fila: cada propiedad marcada toma el valor de su columna convertido a su tipo;
        ''' un DBNull la deja como está.
        ''' </summary>
        Public Function MapList(Of T As New)(tabla As DataTable) As List(Of T)
            Dim lista As New List(Of T)
            For Each fila As DataRow In tabla.Rows
                Dim objeto As New T
                For Each propiedad In GetType(T).GetProperties()
                    Dim mapeo = propiedad.GetCustomAttribute(Of MapFromAttribute)()
                    If mapeo IsNot Nothing AndAlso Not fila.IsNull(mapeo.Columna) Then
                        propiedad.SetValue(objeto, Convert.ChangeType(fila(mapeo.Columna), propiedad.PropertyType))
                    End If
                Next
                lista.Add(objeto)
            Next
            Return lista
        End Function

    End Module

End Namespace
