' Programa de ejemplo: hace la parte de quien llama a CalcularFacade y escribe una línea por alumno.
Imports CalcularAlumnosDatosFacultad

Module Program

    ''' <summary>
    ''' Printed, with exit code 1, when the arguments match neither form: the calculation form takes
    ''' faculty, cycle, period and mode, and the order form takes faculty, the word orden, career
    ''' and an optional generation.
    ''' </summary>
    Const Uso As String = "uso: <facultad> <ciclo> <periodo> datos|ciclo|periodo [clave_unica]" & vbLf &
                          "     <facultad> orden <carrera> [generacion]"

    Sub Main(args As String())
        Dim connectionString = If(Environment.GetEnvironmentVariable("FACULTAD_DB"),
                                  "Host=localhost;Username=postgres;Password=postgres;Database=facultad")
        ' Zero stands for no student key given and selects the overloads that run over every
        ' student.
        Dim claveUnica As Long = 0
        Dim generacion As Short = 0
        ' The order form is tried first. "020 orden 001 2022" ranks generation 2022 of career 001,
        ' and "020 orden 001" leaves generacion at 0, which is printed as todas.
        If args.Length >= 3 AndAlso args.Length <= 4 AndAlso args(1) = "orden" AndAlso
           (args.Length = 3 OrElse Short.TryParse(args(3), generacion)) Then
            Dim facadeOrden = New CalcularFacade(connectionString, args(0))
            facadeOrden.AsignaOrdenxGeneracion(args(2), generacion)
            Console.WriteLine($"Orden asignado a la carrera {args(2)}, generación {If(generacion = 0, "todas", generacion.ToString())}")
            Return
        End If
        ' Needs four or five arguments. For example, "020 2024-2025 S2 datos 7" runs the datos
        ' mode for student 7 only, while a fifth argument that is not a Long prints the usage.
        If args.Length < 4 OrElse args.Length > 5 OrElse Not {"datos", "ciclo", "periodo"}.Contains(args(3)) OrElse
           (args.Length = 5 AndAlso Not Long.TryParse(args(4), claveUnica)) Then
            Console.WriteLine(Uso)
            Environment.ExitCode = 1
            Return
        End If

        Dim facade = New CalcularFacade(connectionString, args(0))
        ' Each event carries the accumulated results, so Last() is the student just finished; only
        ' the datos run has a status to print.
        AddHandler facade.ProgresoAlumnosDatos, Sub(progreso) Escribe(progreso.Resultados.Last(), progreso.Resultados.Last().Estatus.ToString())
        AddHandler facade.ProgresoAlumnosPromedio, Sub(progreso) Escribe(progreso.Resultados.Last(), "")
        Dim cicloEscolar = New CiclosEscolaresService(connectionString).Crear(args(1), args(2))
        Select Case args(3)
            Case "datos"
                If claveUnica = 0 Then facade.CalculaDatosFacultad(cicloEscolar) Else facade.CalculaDatosFacultad(claveUnica, cicloEscolar)
            Case "ciclo"
                If claveUnica = 0 Then facade.CalculaPromedioxCicloEscolar(cicloEscolar) Else facade.CalculaPromedioxCicloEscolar(claveUnica, cicloEscolar)
            Case "periodo"
                ' The True flag makes the period run store its averages, as the tests on
                ' PromediosXPeriodo show.
                If claveUnica = 0 Then facade.CalculaPromedioxPeriodo(cicloEscolar, True) Else facade.CalculaPromedioxPeriodo(claveUnica, cicloEscolar, True)
        End Select
    End Sub

    ''' <summary>
    ''' Writes one tab-separated line per student; a Nothing MensajeError joins as an empty last
    ''' field.
    ''' </summary>
    Private Sub Escribe(resultado As AlumnoResultPromedio, estatus As String)
        Console.WriteLine(String.Join(vbTab, resultado.ClaveUnica, resultado.Nombre, resultado.Carrera.Clave, resultado.Plan,
                                      resultado.Promedios.General.Resultado, resultado.Promedios.Certificado.Resultado,
                                      resultado.Promedios.Inscripcion.Resultado, estatus, resultado.MensajeError))
    End Sub

End Module
