''' <summary>
''' Appends a line with a student's unique key to the text file named by the RutaRegistroAlumnos app
''' setting. InsertarEnArchivoDeTexto skips empty keys, throws when the path is unset, and returns
''' silently when EstaAbiertoArchivo finds the file locked; only then does it open the file
''' exclusively in append mode and write.
''' </summary>
Friend Class GeneradorArchivoService
	Implements IGeneradorArchivoService

       Friend Sub InsertarEnArchivoDeTexto(ByVal claveUnica As String) Implements IGeneradorArchivoService.InsertarEnArchivoDeTexto
           If String.IsNullOrEmpty(claveUnica) Then
               Return
           End If
           Dim rutaRegistro As String = System.Configuration.ConfigurationManager.AppSettings("RutaRegistroAlumnos")

           If String.IsNullOrEmpty(rutaRegistro) Then
               Throw New InvalidOperationException("La ruta de registro no está configurada.")
           End If

           ' A locked file drops the key without any error or retry.
           If EstaAbiertoArchivo(rutaRegistro) Then
               Return
           End If

           Dim texto As String = String.Format("Clave única: {0}", claveUnica)

           Try
               Using fileStream As New System.IO.FileStream(rutaRegistro, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.None)
               Using writer As New System.Diagnostics.TextWriterTraceListener(fileStream)
                   writer.WriteLine(texto)
               End Using
               End Using
           Catch ex As Exception
               ' Manejo de errores
               Throw New ApplicationException("Error al escribir en el archivo de registro.", ex)
           End Try
       End Sub

       Private Function EstaAbiertoArchivo(rutaRegistro As String) As Boolean
           Try
               ' OpenOrCreate makes the probe create a missing file, so an absent file counts as
               ' not open; only IOException means locked, and other exceptions propagate.
               Using fileStream As New IO.FileStream(rutaRegistro, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.None)
               End Using
               Return False
           Catch ex As IO.IOException
               Return True
           End Try
       End Function
   End Class
