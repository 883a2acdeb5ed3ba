''' <summary>
''' Shared constants and enumerations: faculty keys as three-character strings, a test switch, and
''' enums for calculation mode, data tables, exam types, subject types, grade types and kardex
''' record kinds.
''' </summary>
Public Module Enumeradores

    'Constantes de claves de Facultades
    Friend Const DERECHO As String = "020"
    Friend Const ECONOMIA As String = "019"
    Friend Const ESTOMA As String = "011"
    Friend Const MEDICINA As String = "009"
    Friend Const HABITAT As String = "015"
    Friend Const CONTADURIA As String = "018"
    Friend Const ENFERMERIA As String = "010"
    Friend Const CIENCIAS_INFORMACION As String = "081"
    Friend Const FEPZH As String = "092"
    Friend Const PRUEBAS As Boolean = False 'True: no actualiza los datos en las tablas.
    Friend Const MOVILIDAD As String = "888"
    Friend Const PSICOLOGIA As String = "021"

    Friend Enum MODO_CALCULO
        NORMAL = 0
        POR_CICLO = 1
        POR_PERIODO = 2
    End Enum

    Friend Enum TABLAS_DATOS
        MATERIASXPLAN = 0
        KARDEX = 1
        INSCRIPCIONES = 2
    End Enum

    Friend Enum TEXAMEN
        ORDINARIO = 1
        EXTRA = 2
        TITULO = 3
        REGU = 4
    End Enum

    ''' <summary>
    ''' Values are explicit and not contiguous (8 is unused), so code matching stored numbers cannot
    ''' assume a continuous range.
    ''' </summary>
    Friend Enum TIPOSMATERIAS
        OBLIGATORIA = 1
        OPTATIVA = 2
        COND_TALLER = 3
        ELECT_COMP = 4
        ELECT_COMP_OPC = 5
        ELECT_LIBRE = 6
        ELECT_PROF = 7
        OBLIGATORIAS_LAB = 9
        LABORATORIO = 10
    End Enum

    ''' <summary>
    ''' INCORRECTA is 0, so a TIPO_CALIFICACION variable never assigned defaults to it.
    ''' </summary>
    Friend Enum TIPO_CALIFICACION
        INCORRECTA = 0
        NUMERICA = 1
        LETRA = 2
        ACREDITACION = 3
    End Enum
    ''' <summary>
    ''' Because desconocido is 0, an uninitialized variable reads as unknown rather than as either
    ''' known kind.
    ''' </summary>
    Friend Enum TIPO_REGISTRO_KARDEX
        calificacion = 1
        registro_administrativo = 2
        desconocido = 0
    End Enum

End Module
