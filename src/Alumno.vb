' Holds a student's identity, study plan, kardex and enrolled-subject lists, counters, averages
' and status for a calculation. One constructor builds a fresh student from loaded data. The copy
' constructor clones a student for a NORMAL, per-cycle or per-period calculation: it keeps
' identity, levels and English data, resets counters, averages and status, and then LoadListados
' narrows the subject lists to the chosen cycle or period. ObtenerCalificacionesMateria then
' filters the copy's kardex by subject and by the same mode. System.Linq backs the query syntax
' and ToList calls.
Imports System.Linq

Friend Class Alumno

#Region "Propiedades del Alumno."

    ''' <summary>
    ''' Identity fields are read-only auto-properties, which the constructors assign through their
    ''' underscored backing fields.
    ''' </summary>
    Friend ReadOnly Property ClaveUnica As Long

    Friend ReadOnly Property Nombre As String

    Friend ReadOnly Property Generacion As Integer

    Friend ReadOnly Property RegistroPortal As Boolean

    Friend ReadOnly Property TipoIngreso As Integer

    Friend ReadOnly Property PlanEstudio As PlanEstudio

    '--------------------------------------
    Friend Property NivelActual As Short

    '-Nivel de la materia mas baja o inferior.
    Friend Property NivelMateriaMasBaja As Short

    '-Nivel de la generacion.
    Friend Property NivelGeneracion As Short
    '--------------------------------------
    Friend Property Condicion As String

    '--------------------------------------
    Friend Property ConteoCreditos As CreditosAlumno

    Friend Property ConteoMaterias As MateriasAlumno

    Friend Property ConteoExamenes As ExamenesAlumno

#End Region

    '-------------------------------------------
    Friend Property LMateriasKardex As List(Of MateriaKardex)

    Friend Property LMateriasInscritas As List(Of MateriaInscrita)

    Friend Property UltimoInglesCursado As Integer

    Friend Property InglesInscrito As Integer

    Friend Property Promedios As PromediosAlumno

    ''' <summary>
    ''' Both constructors store -1 here through an implicit Integer-to-enum conversion, which
    ''' compiles only with Option Strict off.
    ''' </summary>
    Friend Property Estatus As Actualiza_Inscritos.Enumeradores.ESTATUSS

    Public Property CicloUltimaInscripcion As String

    Public Property PeriodoUltimaInscripcion As String

#Region "CONSTRUCTOR"

    ''' <summary>
    ''' Builds a student from loaded data: the kardex and enrolled lists start empty, the counters
    ''' and averages are new, and Condicion starts as "R".
    ''' </summary>
    Public Sub New(ByVal claveUnica As Long, ByVal nombre As String, ByVal generacion As Integer,
                   ByVal registroPortal As Boolean, ByVal tipoIngreso As Integer, ByVal planEstudio As PlanEstudio,
                   ByVal cicloUltimaInscripcion As String, ByVal periodoUltimaInscripcion As String)

        Me._ClaveUnica = claveUnica
        Me._Nombre = nombre
        Me._Generacion = generacion
        Me.Condicion = "R"

        Me._RegistroPortal = registroPortal

        Me._TipoIngreso = tipoIngreso

        Me._PlanEstudio = planEstudio

        Me.LMateriasKardex = New List(Of MateriaKardex)

        Me.LMateriasInscritas = New List(Of MateriaInscrita)

        Me.ConteoCreditos = New CreditosAlumno

        Me.ConteoMaterias = New MateriasAlumno

        Me.ConteoExamenes = New ExamenesAlumno

        Me.Promedios = New PromediosAlumno

        Me.Estatus = -1

        Me.CicloUltimaInscripcion = cicloUltimaInscripcion

        Me.PeriodoUltimaInscripcion = periodoUltimaInscripcion

    End Sub

#End Region

    '------------------------------------------------------Copia un alumno CICLO - PERIODO o NORMAL
    Public Sub New(ByVal alumno As Alumno, modoCalculo As Enumeradores.MODO_CALCULO, ByVal cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar)

        ' El alumno que se va a calcular.

        Me._ClaveUnica = alumno.ClaveUnica

        Me._Nombre = alumno.Nombre

        Me._Generacion = alumno.Generacion

        Me.Condicion = alumno.Condicion

        '--------------------------------------
        Me._RegistroPortal = alumno.RegistroPortal

        Me._TipoIngreso = alumno.TipoIngreso

        Me._PlanEstudio = alumno.PlanEstudio

        '--------------------------------------
        Me.NivelActual = alumno.NivelActual

        Me.NivelGeneracion = alumno.NivelGeneracion


        ' LoadListados replaces this for every mode it handles. For any other mode value, the copy
        ' keeps sharing the source's enrolled list, and its kardex list stays Nothing.
        Me.LMateriasInscritas = alumno.LMateriasInscritas

        Me.InglesInscrito = alumno.InglesInscrito

        Me.UltimoInglesCursado = alumno.UltimoInglesCursado

        '-------------------------------------------------

        Me.ConteoCreditos = New CreditosAlumno

        Me.ConteoMaterias = New MateriasAlumno

        Me.ConteoExamenes = New ExamenesAlumno

        ' No lo copia porque va ha calcular su promedio por ciclo-periodo o acumualdo 
        Me.Promedios = New PromediosAlumno

        Me.Estatus = -1

        Me.CicloUltimaInscripcion = alumno.CicloUltimaInscripcion

        Me.PeriodoUltimaInscripcion = alumno.PeriodoUltimaInscripcion

        ' Must run after the assignments above, because it overwrites LMateriasInscritas and fills
        ' LMateriasKardex.
        LoadListados(alumno, modoCalculo, cicloEscolar)
    End Sub

    ''' <summary>
    ''' Each branch builds new List instances with ToList, so adding or removing items on the copy
    ''' doesn't change the source's lists.
    ''' </summary>
    Private Sub LoadListados(ByVal alumno As Alumno, modoCalculo As Enumeradores.MODO_CALCULO, cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar)

        Select Case modoCalculo
            Case Enumeradores.MODO_CALCULO.NORMAL

                LMateriasKardex = alumno.LMateriasKardex.ToList

                LMateriasInscritas = alumno.LMateriasInscritas.ToList

            Case Enumeradores.MODO_CALCULO.POR_CICLO

                ' POR_CICLO keeps rows from every period of the given cycle, while POR_PERIODO
                ' below keeps only rows that match both cycle and period. A row from the right
                ' cycle but another period passes the first filter and is dropped by the second.
                LMateriasKardex = (From k In alumno.LMateriasKardex Where k.Ciclo = cicloEscolar.Ciclo Select k).ToList

                LMateriasInscritas = (From i In alumno.LMateriasInscritas Where i.Ciclo = cicloEscolar.Ciclo Select i).ToList

            Case Enumeradores.MODO_CALCULO.POR_PERIODO

                '-Hace la copia de las materias kardex solamente del ciclo y periodo porque 
                '-se cambio el calculo de creditos por ciclo, periodo y acumulado. Por
                '-lo tanto se va a calular los datos de las materias solo al momento 
                '-del calculo.

                LMateriasKardex = (From k In alumno.LMateriasKardex Where
                                       (k.Ciclo = cicloEscolar.Ciclo AndAlso k.Periodo = cicloEscolar.Periodo)
                                                                           Select k).ToList

                LMateriasInscritas = (From i In alumno.LMateriasInscritas Where (i.Ciclo = cicloEscolar.Ciclo AndAlso i.Periodo = cicloEscolar.Periodo)
                                      Select i).ToList

        End Select

    End Sub

    ''' <summary>
    ''' Returns the kardex rows of one plan subject whose record type is calificacion, narrowed by
    ''' cycle, or by cycle and period, according to the mode; any other mode gets an empty list. On
    ''' a copy made in the same mode, these filters repeat what LoadListados already applied.
    ''' </summary>
    Friend Function ObtenerCalificacionesMateria(ByVal claveMateria As Integer, ByVal cicloEscolar As Calcular_Ciclo_Periodo.CicloEscolar, modoCalculo As Enumeradores.MODO_CALCULO) As List(Of MateriaKardex)

        ' The query is deferred, so each ToList below evaluates it against LMateriasKardex as the
        ' list stands at that moment.
        Dim materiasKardex = (From m In LMateriasKardex Where m.ClaveMateriaPlan = claveMateria AndAlso m.TipoRegistroKardex = Enumeradores.TIPO_REGISTRO_KARDEX.calificacion)

        Select Case modoCalculo
            Case Enumeradores.MODO_CALCULO.NORMAL

                Return materiasKardex.ToList

            Case Enumeradores.MODO_CALCULO.POR_CICLO
                '% Buscar solo las materias que pueden ser consideradas al ciclo hacer el reproceso

                Return (From m In materiasKardex Where m.Ciclo = cicloEscolar.Ciclo).ToList

            Case Enumeradores.MODO_CALCULO.POR_PERIODO

                Return (From m In materiasKardex Where m.Ciclo = cicloEscolar.Ciclo AndAlso m.Periodo = cicloEscolar.Periodo).ToList

            Case Else

                Return New List(Of MateriaKardex)

        End Select

    End Function

End Class
