Imports LORVAVEX.EVRERA.Data
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Interfaz genérica (Contract) para el acceso a los libros por defecto
    ''' </summary>
    Public Interface IDefaultBooks

        ''' <summary>
        ''' Tabla de progreso del sistema
        ''' </summary>
        Property ProgressTable As GeneralTables.ProgressTableDataTable

        ''' <summary>
        ''' Retorna la estructura de un libro por defecto
        ''' </summary>
        Function GetDefaultBookStruct() As List(Of CLS_BookStructure)

    End Interface

    ''' <summary>
    ''' Interfaz genérica (Contract) para todas las acciones de la Politica
    ''' </summary>
    Public Interface IPolicy

        ''' <summary>
        ''' Habilita o deshabilita (parciamente o en su totalidad) la politica de seguridad del sistema
        ''' </summary>
        Sub ChangePermissionPolice(ByVal Enabled As Boolean)

    End Interface

    Namespace DefaultBooks
        ''' <summary>
        ''' Clase base para todos los libros
        ''' </summary>
        Public MustInherit Class CLS_BaseDefaultBook

            ''' <summary>
            ''' Obtiene nombre del libro solicitado
            ''' </summary>
            Public MustOverride ReadOnly Property Book_Name As String

            ''' <summary>
            ''' Ampliacion necesaria para verificar las campos ayuda y sus permisos
            ''' </summary>
            Public MustOverride Sub VerifyHelpinFields()

        End Class
    End Namespace

    ''' <summary>
    ''' Enumeraciones utilizadas en toda la capa logica
    ''' </summary>
    Public Module Mod_Enums

        ''' <summary>
        ''' Obtiene los tipos de secciones posibles dentro de un reporte
        ''' </summary>
        Public Enum eSectionType
            ''' <summary>
            ''' Values follow declaration order, so Header is 0 and Detail is 1; inserting or
            ''' reordering members changes the number each name maps to.
            ''' </summary>
            Header
            Detail
        End Enum

        ''' <summary>
        ''' Obtiene lista de controles (DevExpress) soportados para entrada y modificacion de datos
        ''' </summary>
        Public Enum eTemplateComplementaryControlTypes
            ''' <summary>
            ''' An unassigned variable of this type defaults to 0, which is DataGrid, so an unset
            ''' control type reads as a grid rather than as no control.
            ''' </summary>
            DataGrid
            Label
        End Enum

        ''' <summary>
        ''' Obtiene el origen de los datos de un control
        ''' </summary>
        Public Enum eControlSourceTypes
            ''' <summary>
            ''' None is 0 and therefore the default of any unassigned field of this type; moving it
            ''' would make that default a real data source.
            ''' </summary>
            None
            Report
            Book
            View
        End Enum

    End Module

End Namespace
