''' <summary>
''' A student's three averages: general, certificate (approved subjects only) and inscription.
''' </summary>
Public Class PromediosAlumno
    Public Property General As New Promedio
    Public Property Certificado As New Promedio
    Public Property Inscripcion As New Promedio
End Class
