''' <summary>
''' Holds a student's credit counters as public Short fields starting at zero.
''' </summary>
Public Class CreditosAlumno
    Public cursados As Short = 0
    Public aprobados As Short = 0
    Public optativosAprobados As Short = 0
    Public optativosCursados As Short = 0
End Class
