''' <summary>
''' Progress of a run over students: the total, fixed at the start, and the results that accumulate
''' after each student.
''' </summary>
Public Class ProgresoProceso(Of T)

    Public ReadOnly Property Total As Integer
    Public ReadOnly Property Resultados As New List(Of T)
    ''' <summary>
    ''' Message of the last step.
    ''' </summary>
    Public ReadOnly Property Mensaje As String

    Friend Sub New(total As Integer)
        _Total = total
    End Sub

    Friend Sub Add(resultado As T, mensaje As String)
        Resultados.Add(resultado)
        _Mensaje = mensaje
    End Sub
End Class
