''' <summary>
''' Holds a student's exam counters by kind, plus a second set that counts only obligatory subjects;
''' all start at zero.
''' </summary>
Public Class ExamenesAlumno
    Public ordinarios As Short = 0
    Public extraOrdinarios As Short = 0
    Public titulos As Short = 0
    Public regularizaciones As Short = 0

    Public ordinariosObligatorios As Short = 0
    Public extraordinariosObligatorios As Short = 0
    Public titulosObligatorios As Short = 0
    Public regularizacionesObligatorias As Short = 0
End Class
