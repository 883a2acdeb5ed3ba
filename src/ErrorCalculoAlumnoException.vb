''' <summary>
''' Exception that carries the student key alongside the message, with an optional inner exception;
''' ActualizaInscritosService throws it when a status update fails.
''' </summary>
Public Class ErrorCalculoAlumnoException
    Inherits Exception

    Public ReadOnly Property ClaveUnica As Long

    Public Sub New(claveUnica As Long, mensaje As String)
        MyBase.New(mensaje)
        Me._ClaveUnica = claveUnica
    End Sub

    Public Sub New(claveUnica As Long, mensaje As String, inner As Exception)
        MyBase.New(mensaje, inner)
        Me._ClaveUnica = claveUnica
    End Sub
End Class
