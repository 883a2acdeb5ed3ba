''' <summary>
''' Holds a degree program's key and name, both set once in the constructor.
''' </summary>
Public Class Carrera

    Public ReadOnly Property Clave As String
    Public ReadOnly Property Nombre As String

    Public Sub New(clave As String, nombre As String)
        _Clave = clave
        _Nombre = nombre
    End Sub
End Class
