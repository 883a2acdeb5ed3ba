Imports System.Math

''' <summary>
''' Immutable record of a subject the student is enrolled in. The interface sees only
''' ClaveMateriaPlan, Ciclo and Periodo. ClaveMateria, ClaveGrupo and NumOportunidad are reachable
''' only through this class.
''' </summary>
Friend Class MateriaInscrita
    Implements IMateriaAlumno

    ''' <summary>
    ''' Values are stored exactly as given, with no trimming or checks, unlike MateriaKardex. A
    ''' padded or Nothing string therefore passes straight through to the properties.
    ''' </summary>
    Public Sub New(claveMateria As Integer, claveMateriaPlan As Integer, claveGrupo As String, claveCicloEscolar As String, periodo As String, numOportunidad As Short)
        _ClaveMateria = claveMateria
        _ClaveMateriaPlan = claveMateriaPlan
        _ClaveGrupo = claveGrupo
        _Ciclo = claveCicloEscolar
        _Periodo = periodo
        _NumOportunidad = numOportunidad
    End Sub

    Friend ReadOnly Property ClaveMateria As Integer
    Friend ReadOnly Property ClaveMateriaPlan As Integer Implements IMateriaAlumno.ClaveMateriaPlan
    Friend ReadOnly Property ClaveGrupo As String
    Friend ReadOnly Property Ciclo As String Implements IMateriaAlumno.Ciclo
    Friend ReadOnly Property Periodo As String Implements IMateriaAlumno.Periodo
    Friend ReadOnly Property NumOportunidad As Short
End Class

''' <summary>
''' Immutable transcript entry for one subject attempt. It carries a single subject key, exposed
''' through ClaveMateriaPlan. It has no separate ClaveMateria, unlike MateriaInscrita.
''' </summary>
Friend Class MateriaKardex
    Implements IMateriaAlumno

    Public Sub New(claveMateria As Integer, ciclo As String, periodo As String, rpeProfesor As Integer, claveTipoExamen As Short, calificacion As String,
                   fechaActa As Date, estadoMateria As String, numeroOportunidad As Short, claveGrupo As String, numeroActa As String,
                   tipoRegistroKardex As Enumeradores.TIPO_REGISTRO_KARDEX, tipoCalificacion As Enumeradores.TIPO_CALIFICACION,
                   ultimaCalificacion As Boolean)
        ' The claveMateria argument is exposed as ClaveMateriaPlan.
        _ClaveMateriaPlan = claveMateria
        ' Calling ToString on a String returns the same text, so a Nothing ciclo throws here
        ' before any trimming happens.
        _Ciclo = ciclo.ToString()
        ' Periodo, calificacion, estadoMateria and claveGrupo are trimmed, so none of them may be
        ' Nothing.
        _Periodo = periodo.Trim()
        _RpeProfesor = rpeProfesor
        _ClaveTipoExamen = claveTipoExamen
        _calificacion = calificacion.Trim()
        _FechaActa = fechaActa
        _EstadoMateria = estadoMateria.Trim()
        _NumeroOportunidad = numeroOportunidad
        _ClaveGrupo = claveGrupo.Trim()
        ' numeroActa is the one text value kept untrimmed, so it may still carry padding from the
        ' source.
        _NumeroActa = numeroActa
        _TipoRegistroKardex = tipoRegistroKardex
        _TipoCalificacion = tipoCalificacion
        _UltimaCalificacionValida = ultimaCalificacion

    End Sub

    Friend ReadOnly Property ClaveMateriaPlan As Integer Implements IMateriaAlumno.ClaveMateriaPlan
    Friend ReadOnly Property Ciclo As String Implements IMateriaAlumno.Ciclo
    Friend ReadOnly Property Periodo As String Implements IMateriaAlumno.Periodo
    Friend ReadOnly Property RpeProfesor As Integer
    Friend ReadOnly Property ClaveTipoExamen As Short
    ''' <summary>
    ''' Holds the trimmed raw grade text. Calificacion converts it only when the grade type is
    ''' numeric, so non-numeric grades survive only in this field.
    ''' </summary>
    Friend ReadOnly _calificacion As String
    Friend ReadOnly Property FechaActa As Date
    Friend ReadOnly Property EstadoMateria As String
    Friend ReadOnly Property NumeroOportunidad As Short
    Friend ReadOnly Property ClaveGrupo As String
    Friend ReadOnly Property NumeroActa As String
    Friend ReadOnly Property TipoRegistroKardex As Enumeradores.TIPO_REGISTRO_KARDEX
    Friend ReadOnly Property TipoCalificacion As Enumeradores.TIPO_CALIFICACION
    Friend ReadOnly Property UltimaCalificacionValida As Boolean

    Friend ReadOnly Property Aprobada As Boolean
        Get
            ' Compares the trimmed state, so a padded "A " from the source still counts as
            ' approved.
            Return EstadoMateria = "A"
        End Get
    End Property

    ''' <summary>
    ''' For example, type NUMERICA with text "8" gives 8.0. A non-numeric type with any text gives
    ''' 0, so a caller cannot tell that case apart from a real zero by value alone.
    ''' </summary>
    Friend ReadOnly Property Calificacion As Nullable(Of Double)
        Get
            ' A non-numeric grade type gives 0, never Nothing. A numeric type needs text that CDbl
            ' can read in the current culture, or it throws.
            Return If(TipoCalificacion = Enumeradores.TIPO_CALIFICACION.NUMERICA, CDbl(_calificacion), 0)
        End Get
    End Property
End Class

''' <summary>
''' Subject as defined in a study plan. The constructor turns raw codes into typed properties, and
''' the Es* properties classify the subject from its area and department codes.
''' </summary>
Friend Class MateriaPlan

    Public Sub New(claveMateria As Integer, nombre As String, claveArea As Short, claveDepartamento As Short, claveTipo As Short, nivel As Short,
                   horasPorSemana As Short, creditos As Short, materiaComun As Boolean, aceptaLiterales As Boolean, esObligatoria As Boolean,
                   carrera As String, plan As Short, areaEspecializacion as Short)
        _ClaveMateria = claveMateria
        _Nombre = nombre
        _ClaveArea = claveArea
        _ClaveDepartamento = claveDepartamento
        ' CType to an enum does not validate the value. A code with no matching member is kept as
        ' its bare number.
        _ClaveTipo = CType(claveTipo, Enumeradores.TIPOSMATERIAS)
        _Nivel = nivel
        _HorasPorSemana = horasPorSemana
        _Creditos = creditos
        _MateriaComun = materiaComun
        _AceptaLiterales = aceptaLiterales
        _EsObligatoria = esObligatoria
        ' carrera must be numeric text within Short range, or the constructor throws.
        _Carrera = CType(carrera, Short)
        ' Plan and AreaEspecializacion arrive as Short but are exposed as Integer. The widening is
        ' implicit and cannot fail.
        _Plan = plan
        _AreaEspecializacion = areaEspecializacion
    End Sub

    Friend ReadOnly Property ClaveMateria As Integer
    Friend ReadOnly Property Nombre As String
    Friend ReadOnly Property ClaveArea As Short
    Friend ReadOnly Property ClaveDepartamento As Short
    Friend ReadOnly Property ClaveTipo As Enumeradores.TIPOSMATERIAS
    Friend ReadOnly Property Nivel As Short
    Friend ReadOnly Property HorasPorSemana As Short
    Friend ReadOnly Property Creditos As Short
    Friend ReadOnly Property MateriaComun As Boolean
    Friend ReadOnly Property AceptaLiterales As Boolean
    Friend ReadOnly Property EsObligatoria As Boolean
    Public ReadOnly Property Carrera As Short
    Public ReadOnly Property Plan As Integer
    Public ReadOnly Property AreaEspecializacion As Integer

    Public ReadOnly Property EsIngles As Boolean
        Get
            ' AndAlso binds tighter than OrElse. This means area 4 with any department, or area 9
            ' with department 3.
            Return ClaveArea = 4 OrElse ClaveArea = 9 AndAlso ClaveDepartamento = 3
        End Get
    End Property

    Public ReadOnly Property EsServicioSocial As Boolean
        Get
            ' Needs both area 5 and department 11.
            Return ClaveArea = 5 And ClaveDepartamento = 11
        End Get
    End Property
    ''' <summary>
    ''' Only area 0 counts, whatever the department. EsIngles needs area 4 or 9, EsServicioSocial
    ''' needs area 5, and this property needs area 0. At most one of the three can therefore be true
    ''' for a subject.
    ''' </summary>
    Public ReadOnly Property EsTaller As Boolean
        Get
            Return ClaveArea=0
        End Get
    End Property
    
End Class

''' <summary>
''' Study plan keyed by plan number together with a Carrera object. Note that MateriaPlan.Carrera is
''' a Short code, not this type.
''' </summary>
Friend Class PlanEstudio

    ''' <summary>
    ''' Arguments are stored unchecked. A Nothing carrera or claveGrado is accepted and surfaces
    ''' only when read.
    ''' </summary>
    Public Sub New(plan As Integer, carrera As Carrera, claveGrado As String, areaEspecializacion As Integer, tipoPeriodo As Integer)
        _Carrera = carrera
        _Plan = plan
        _ClaveGrado = claveGrado
        _AreaEspecializacion = areaEspecializacion
        _TipoPeriodo = tipoPeriodo
    End Sub

    Public ReadOnly Property Carrera As Carrera
    Public ReadOnly Property Plan As Integer
    Public ReadOnly Property ClaveGrado As String
    Public ReadOnly Property AreaEspecializacion As Integer
    Public ReadOnly Property TipoPeriodo As Integer
End Class
