' Mirrors the data-layer filter-detail type of the same name at the business layer and copies
' values between the two in both directions. The constructor that takes a data-layer object fills
' this instance through ShowValuesOfObject. MapObjects goes the other way, building a new
' data-layer array from an array of business objects. Most properties sit over private backing
' fields; EnvironmentVariable and FieldHelpId are auto-implemented. A failure while copying is
' written to the console and rethrown as a new Exception that holds only the message text.
Imports LORVAVEX.MINETRA.CoreFoundation.Common.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer

Namespace eBook.BusinessLayer
Public Class CLS_TemplateFilters_Detail
#Region " Attributes "

    Private _Id As Integer
    ''' <summary>
    ''' String fields start as String.Empty, so a new instance returns empty strings rather than
    ''' Nothing until a setter stores something else.
    ''' </summary>
    Private _variableName As String = String.Empty
    Private _Concatena As String = String.Empty
    Private _FieldName As String = String.Empty
    Private _FieldDescription As String = String.Empty
    ''' <summary>
    ''' Backs the FieldBookType property; the field and property names differ.
    ''' </summary>
    Private _BookFieldType As String = String.Empty
    Private _FieldSection As String = String.Empty
    ''' <summary>
    ''' Backs the SectionType property, not a property named after the field.
    ''' </summary>
    Private _Operator As String = String.Empty
    Private _DefValue As String = String.Empty
    Private _Ask As Boolean = False
    Private _Obligatorio As Boolean = False
    Private _SoloLectura As Boolean = False
#End Region


#Region " Constructors "

    ''' <summary>
    ''' Leaves every field at its declared default: empty strings, False flags, zero Id and
    ''' FieldHelpId, and the default value of the EnvironmentVariable enum.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies every mapped value from the data-layer object; passing Nothing gives the same state
    ''' as the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal Filter As DataLayer.CLS_TemplateFilters_Detail)
        MyBase.New
        Me.ShowValuesOfObject(Filter)
    End Sub

#End Region


#Region "Properties"
    Public Property SoloLectura As Boolean
        Get
            Return _SoloLectura
        End Get
        Set(value As Boolean)
            _SoloLectura = value
        End Set
    End Property

    Public Property Obligatorio As Boolean
        Get
            Return _Obligatorio
        End Get
        Set(value As Boolean)
            _Obligatorio = value
        End Set
    End Property

    Public Property Id As Integer
        Get
            Return _Id
        End Get
        Set(value As Integer)
            _Id = value
        End Set
    End Property

    ''' <summary>
    ''' These component-model attributes only shape how designers and property grids show the
    ''' property. ReadOnly(True) stops editing there, but the setter still works from code, and the
    ''' copy methods rely on it.
    ''' </summary>
    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("NombreVariable")>
    <ComponentModel.Description("Nombre de la variable que se utilizará para identificar este filtro.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property VariableName As String
        Set(ByVal value As String)
            _variableName = value
        End Set
        Get
            Return _variableName
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("Concatenador")>
    <ComponentModel.Description("Operador booleano tipo and/or que se utilizará para concatenar este filtro con los demás.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property Concatena As String
        Set(ByVal value As String)
            _Concatena = value
        End Set
        Get
            Return _Concatena
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("NombreCampo")>
    <ComponentModel.Description("Nombre del campo de la base de datos que se utilizará para filtrar la información.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property FieldName As String
        Set(ByVal value As String)
            _FieldName = value
        End Set
        Get
            Return _FieldName
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("Descripcion")>
    <ComponentModel.Description("Obtiene o establece la descripción del filtro")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property FieldDescription As String
        Set(ByVal value As String)
            _FieldDescription = value
        End Set
        Get
            Return _FieldDescription
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("Tipo")>
    <ComponentModel.Description("Tipo de campo de minetra que corresponde al campo con el cual se hace el filtrado de la información.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property FieldBookType As String
        Set(ByVal value As String)
            _BookFieldType = value
        End Set
        Get
            Return _BookFieldType
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("Seccion")>
    <ComponentModel.Description("Sección a la cual pertenece el campo con el cual se realiza el filtrado de la información.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property SectionType As String
        Set(ByVal value As String)
            _FieldSection = value
        End Set
        Get
            Return _FieldSection
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("Operador")>
    <ComponentModel.Description("Operador que se utiliza para comparar el campo con su valor.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property [Operator] As String
        Set(ByVal value As String)
            _Operator = value
        End Set
        Get
            Return _Operator
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("ValorDefault")>
    <ComponentModel.Description("Valor default con el caul se comparará.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property DefValue As String
        Set(ByVal value As String)
            _DefValue = value
        End Set
        Get
            Return _DefValue
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("Preguntar")>
    <ComponentModel.Description("Valor booleano que indica si el valor con el cual se comparará debe preguntarse al usuario.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property Ask As Boolean
        Set(ByVal value As Boolean)
            _Ask = value
        End Set
        Get
            Return _Ask
        End Get
    End Property

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("VariableEntorno")>
    <ComponentModel.Description("Obtiene o establece la variable de entorno que se utilizará como el valor para comparar el filtro.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property EnvironmentVariable As CLS_EnvironmentVariables.eVariable

    <System.ComponentModel.Category("Data"), ComponentModel.DesignOnly(False)>
    <ComponentModel.DisplayName("Id Ayuda")>
    <ComponentModel.Description("Obtiene o establece el id de la ayuda que se utilizará en este filtro.")>
    <ComponentModel.Bindable(True)>
    <ComponentModel.ReadOnly(True)>
    <ComponentModel.Browsable(True)>
    Public Overloads Property FieldHelpId As Integer

#End Region


#Region " Properties "


#End Region


#Region " Methods "
    ''' <summary>
    ''' Assigns each data-layer value through this class's property setters, so the same fields are
    ''' filled as by external assignment. A Nothing argument is skipped silently and the current
    ''' values stay as they are.
    ''' </summary>
    Private Sub ShowValuesOfObject(ByVal Filter As DataLayer.CLS_TemplateFilters_Detail)
        Try
            If Filter IsNot Nothing Then
                With Filter
                    Me.Ask = .Ask
                    Me.Concatena = .Concatena
                    Me.DefValue = .DefValue
                    Me.FieldBookType = .FieldBookType
                    Me.FieldDescription = .FieldDescription
                    Me.FieldName = .FieldName
                    Me.Id = .Id
                    Me.Operator = .Operator
                    Me.SectionType = .SectionType
                    Me.VariableName = .VariableName
                    ' Both sides use the same enum type, so the value is copied directly without
                    ' conversion.
                    Me.EnvironmentVariable = .EnvironmentVariable
                    Me.Obligatorio = .Obligatorio
                    Me.SoloLectura = .SoloLectura
                    ' Written without Me but refers to the same instance property as the lines
                    ' above.
                    FieldHelpId = .FieldHelpId
                End With
            End If
        Catch ex As Exception
            ' The caught exception's message is formatted into the new text; the original
            ' exception is not attached as the inner exception, so its stack trace is lost to
            ' callers.
            Dim sError As String = String.Format("Ha ocurrido un error en tiempo de ejecución al traer la información del objeto.{0}Raiz:", ex.Message)
            Console.WriteLine(sError)
            Throw New Exception(sError)
        End Try
    End Sub
    ''' <summary>
    ''' Converts business objects into new data-layer objects, field by field, the reverse of
    ''' ShowValuesOfObject. A Nothing array returns Nothing. A non-empty array returns a dense array
    ''' with Nothing entries dropped, so indexes can shift. For example, {a, Nothing, b} yields two
    ''' elements, built from a and from b. An empty array, or one holding only Nothing, returns an
    ''' empty array, not Nothing.
    ''' </summary>
    Friend Shared Function MapObjects(ByVal list() As CLS_TemplateFilters_Detail) As DataLayer.CLS_TemplateFilters_Detail()
        Dim objFilter As CLS_TemplateFilters_Detail = Nothing
        Dim collectionAux() As DataLayer.CLS_TemplateFilters_Detail = Nothing
        Try
            If list IsNot Nothing Then
                ' Starts from an empty array rather than Nothing so that Length can be read on the
                ' first pass of the loop.
                collectionAux = New DataLayer.CLS_TemplateFilters_Detail() {}
                For Each objFilter In list
                    If objFilter IsNot Nothing Then
                        ' Grows the array by one: with Length n, ReDim Preserve to upper bound n
                        ' gives n+1 slots and keeps the existing entries. Because this copies the
                        ' array on every kept element, the cost grows quadratically with the input
                        ' size.
                        ReDim Preserve collectionAux(collectionAux.Length)
                        ' A fresh data-layer instance is made for each element, so the returned
                        ' objects are separate from anything the caller already holds.
                        collectionAux(collectionAux.Length - 1) = New DataLayer.CLS_TemplateFilters_Detail
                        With collectionAux(collectionAux.Length - 1)
                            .Ask = objFilter.Ask
                            .Concatena = objFilter.Concatena
                            .DefValue = objFilter.DefValue
                            .FieldBookType = objFilter.FieldBookType
                            .FieldDescription = objFilter.FieldDescription
                            .FieldName = objFilter.FieldName
                            .Id = objFilter.Id
                            .Operator = objFilter.Operator
                            .SectionType = objFilter.SectionType
                            .VariableName = objFilter.VariableName
                            .EnvironmentVariable = objFilter.EnvironmentVariable
                            .Obligatorio = objFilter.Obligatorio
                            .SoloLectura = objFilter.SoloLectura
                            .FieldHelpId = objFilter.FieldHelpId
                        End With
                    End If
                Next
            End If
            ' Reached with Nothing when the input was Nothing, otherwise with the array filled so
            ' far.
            Return collectionAux
        Catch ex As Exception
            ' Like ShowValuesOfObject, this discards the original exception after logging its
            ' message and throws a plain Exception instead.
            Dim sError As String = String.Format("Ha ocurrido un error en tiempo de ejecución al traer la información de los objetos.{0}Raiz:", ex.Message)
            Console.WriteLine(sError)
            Throw New Exception(sError)
        End Try
    End Function
#End Region

End Class
End Namespace
