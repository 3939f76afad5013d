' Business-layer wrapper for project variables that forwards reads, saves and deletes to one
' CLS_ProjectVariableDAL created in the constructor, so ConnectionString must be set before any
' data call. Save runs ConfigurationIsValid first, then chooses insert or update by whether Id
' equals Nothing. CreateNewAccountingProjectVariables builds two month and year records through
' Save and then calls CLS_AlertasConfigBAL. The IInternalBook members describe the book as
' VariablesProyecto, version 1.0, and return a ten-field template layout for editing one record.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>
    ''' Takes base book behaviour from CLS_InternalBook and exposes the IInternalBook metadata in
    ''' the region below, while all persistence goes through m_DA.
    ''' </summary>
    Public Class CLS_ProjectVariableBAL
        Inherits CLS_InternalBook
        Implements IInternalBook
        ''' <summary>
        ''' Constant returned by FixedHeaderTable, so this book always reports a fixed header table.
        ''' </summary>
        Public Const m_FixedTableName As Boolean = True

        ''' <summary>
        ''' Data-access object owned by this instance; it holds the connection string, and every
        ''' data member here delegates to it.
        ''' </summary>
        Private m_DA As DataLayer.InternalBooks.CLS_ProjectVariableDAL

        Public Sub New()
            ' Created when the object is built, so m_DA is never Nothing and ConnectionString can
            ' be set right after construction.
            m_DA = New DataLayer.InternalBooks.CLS_ProjectVariableDAL

        End Sub

        ''' <summary>
        ''' Obtiene o establece la cadena de conexión a la base de datos
        ''' </summary>

        Public Property ConnectionString() As String
            Get
                ' Nothing is cached at this layer: the getter and setter read and write the DAL's
                ' own property.
                Return m_DA.ConnectionString
            End Get
            Set(ByVal Value As String)
                m_DA.ConnectionString = Value
            End Set
        End Property
        ''' <summary>
        ''' Obtiene estructura VariableProyecto
        ''' </summary>
        Public Function GetProjectVariable(ByVal Id As Integer) As EntityObjects.InternalBooks.CLS_ProjectVariableInfo
            ' CShort narrows the Integer key to Short before the lookup, so an Id outside -32768
            ' to 32767 throws an OverflowException before any query runs.
            Return m_DA.GetProjectVariable(CShort(Id))

        End Function
        ''' <summary>
        ''' Obtiene todos los conceptos contenidos en VariableProyecto
        ''' </summary>
        Public Function GetAllProjectVariables() As System.Collections.Generic.List(Of EntityObjects.InternalBooks.CLS_ProjectVariableInfo)
            ' Returns the DAL's list as it comes, with no filtering or sorting at this layer.
            Return m_DA.GetAllProjectVariables
        End Function

        ''' <summary>
        ''' Reports problems only by throwing. It checks the entity first, then ProgramName,
        ''' SectionName, VariableType and VariableName in that order, so the first missing field
        ''' decides the message. Only Nothing is rejected; an empty string passes.
        ''' </summary>
        Public Function ConfigurationIsValid(ByVal ProjectVariableInfo As CLS_ProjectVariableInfo) As Boolean
            If ProjectVariableInfo Is Nothing Then
                Throw New Exception("La información no fue ingresada.")
            End If

            If ProjectVariableInfo.ProgramName Is Nothing Then
                Throw New Exception("El Nombre del Programa no fue ingresado.")
            End If
            If ProjectVariableInfo.SectionName Is Nothing Then
                Throw New Exception("El Nombre de la Sección no fue ingresado.")
            End If
            If ProjectVariableInfo.VariableType Is Nothing Then
                Throw New Exception("El Tipo de la variable no fue ingresado.")
            End If
            If ProjectVariableInfo.VariableName Is Nothing Then
                Throw New Exception("La Variable no fue ingresada.")
            End If


            ' Reached only when the entity and all four names are non-Nothing; Id and the value
            ' fields are not checked.
            Return True
        End Function

        ''' <summary>
        ''' Returns the record's key as Short: the new key from Insert, the existing Id after an
        ''' update that touched rows, or -1 when Update reports no rows.
        ''' </summary>
        Public Function Save(ByVal ProjectVariableInfo As CLS_ProjectVariableInfo) As Short
            ' Any failure inside, including the exceptions thrown by ConfigurationIsValid, leaves
            ' through the Catch below with a fixed prefix added to its message.
            Try

                If ConfigurationIsValid(ProjectVariableInfo) Then
                    ' An Id equal to Nothing, the default of its type, marks a new record and is
                    ' inserted; any other Id is treated as an existing row to update.
                    If ProjectVariableInfo.Id = Nothing Then
                        Return Me.m_DA.Insert(ProjectVariableInfo)

                    Else
                        ' Update's result is narrowed to Short and compared with zero. For
                        ' example, a result of 1 returns the entity's own Id, while 0 means no row
                        ' matched and yields -1.
                        If (CShort(Me.m_DA.Update(ProjectVariableInfo)) > 0) Then
                            Return CShort(ProjectVariableInfo.Id)
                        Else
                            Return -1
                        End If

                    End If
                Else
                    Return -1
                End If
            Catch ex As System.Exception
                ' Only the message text is copied into the new exception; the original exception
                ' is not attached as its inner exception.
                Throw New System.Exception(String.Format("La información no fue guardada...{0}", ex.Message))


            End Try
        End Function

        Public Function Delete(ByVal Id As Short) As Short
            ' Passes the Short key straight to the DAL and narrows its result to Short; no
            ' validation or existence check happens here.
            Return CShort(Me.m_DA.DeleteProjectVariable(Id))

        End Function

        Public Function GetProjectVariable(ProgramName As String, SectionName As String, VariableName As String) As CLS_ProjectVariableInfo
            ' Looks a variable up by program, section and variable name rather than by Id.
            Return Me.m_DA.GetProjectVariable(ProgramName, SectionName, VariableName)
        End Function

        ''' <summary>
        ''' Seeds two numeric variables under program Mesproc with Code as the section: UltMes holds
        ''' the current month (1 to 12) and UltAno the current year. It then calls
        ''' UpdateProcessMonth for the same program and section.
        ''' </summary>
        Public Function CreateNewAccountingProjectVariables(Code As String) As Integer
            Try
                Dim ProjectVariableInfo As New CLS_ProjectVariableInfo

                ProjectVariableInfo.ProgramName = "Mesproc"
                ProjectVariableInfo.SectionName = Code
                ProjectVariableInfo.VariableName = "UltMes"
                ProjectVariableInfo.NumeroValue = Now.Date.Month

                ' VariableType is not set here: it keeps the String.Empty it starts at, which Save accepts.
                Save(ProjectVariableInfo)

                ' A new instance gives the second record its own default Id, so Save inserts it as
                ' a separate row instead of reusing the first object.
                ProjectVariableInfo = New CLS_ProjectVariableInfo

                ProjectVariableInfo.ProgramName = "Mesproc"
                ProjectVariableInfo.SectionName = Code
                ProjectVariableInfo.VariableName = "UltAno"
                ProjectVariableInfo.NumeroValue = Now.Date.Year

                ' The keys returned by both Save calls are discarded; a failed save still throws
                ' and reaches the Catch below.
                Save(ProjectVariableInfo)

                Dim alertasConfig As New CLS_AlertasConfigBAL
                ' Runs only after both variables are saved. It passes the formatted statement
                ' text, the program name Mesproc and Code to
                ' CLS_AlertasConfigBAL.UpdateProcessMonth.
                alertasConfig.UpdateProcessMonth(String.Format("UPDATE REPORTES_info SET Modified = 1", Code), "Mesproc", Code)

            Catch ex As Exception
                ' Rethrows as a plain Exception that carries only the message, so the original
                ' exception type and inner details are not kept.
                Throw New Exception(ex.Message)
            End Try
        End Function

#Region " Implementación de Interface IInternalBook "

        ''' <summary>
        ''' Fixed version string reported to IInternalBook callers.
        ''' </summary>
        Public ReadOnly Property Version() As String Implements IInternalBook.Version
            Get
                Return "1.0"
            End Get
        End Property

        Public ReadOnly Property FixedHeaderTable() As Boolean Implements IInternalBook.FixedHeaderTable
            Get
                Return m_FixedTableName
            End Get
        End Property

        Public ReadOnly Property BookName() As String Implements IInternalBook.BookName
            Get
                ' Name under which this book is identified through IInternalBook; BookDescription
                ' below gives its readable label.
                Return "VariablesProyecto"
            End Get
        End Property

        Public ReadOnly Property BookDescription() As String Implements IInternalBook.BookDescription
            Get
                Return "Variables de Proyecto"
            End Get
        End Property

        ''' <summary>
        ''' Builds a new collection on each call with ten field descriptors added in tab order.
        ''' Pro_Programa and Sec_Seccion share the top row at Y=5, and the other fields are stacked
        ''' every 20 units from Y=25 to Y=165 at X=5.
        ''' </summary>
        Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
            Dim clCatalog As CLS_Template_Field_Collection = Nothing
            Dim clTemplateFields As CLS_Template_Fields
            '  0         1         2         3         4         5         6         7         8         9         10        11        12        13        14
            '123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 123456789 
            Try

                clCatalog = New CLS_Template_Field_Collection
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields
                    ' Only this first field sets BaseField, to 1; the other nine leave it at its
                    ' default.
                    .BaseField = 1
                    .Coord_X = 5
                    .Coord_Y = 5
                    .Description = "PROGRAMA, DE LA TABLA_INFO_PROGRAMAS"
                    .FieldName = "Pro_Programa"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 0
                    .Width = 100
                End With

                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields
                    ' Placed at X=150 on the same row as Pro_Programa, which starts at X=5 with
                    ' width 100, leaving a 45-unit gap between them.
                    .Coord_X = 150
                    .Coord_Y = 5

                    .Description = "SECCION, DE LA TABLA_INFO_SECCIONES"
                    .FieldName = "Sec_Seccion"
                    .FieldType = "Cadena"
                    .isMandatory = False
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    ' TabIndex rises 0, 2, 4, 8, then by 4 up to 32, following the same
                    ' top-to-bottom order as the layout.
                    .TabIndex = 2
                    .Width = 50
                End With


                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields


                    .Coord_X = 5
                    .Coord_Y = 25
                    .Description = "NOMBRE, DE LA VARIABLE EN EL PROGRAMA"
                    .FieldName = "Pva_Variable"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 100
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 4
                    .Width = 100
                End With


                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields


                    .Coord_X = 5
                    .Coord_Y = 45
                    .Description = "Llave Principal"
                    ' Key field shown read-only; like Pva_TextoMemo, it sets no Width.
                    .FieldName = "Prva_Id"
                    .FieldType = "Cadena"
                    .isMandatory = True
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = True
                    .SectionType = "E"
                    .TabIndex = 8

                End With

                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields
                    .Coord_X = 5
                    .Coord_Y = 65
                    .Description = "TIPO DE LA VARIABLE"
                    .FieldName = "Pva_Tipo"
                    .FieldType = "Cadena"
                    .isMandatory = False
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 12
                    .Width = 112
                End With

                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields
                    .Coord_X = 5
                    .Coord_Y = 85
                    .Description = "VALOR CARACTER DE LA VARIABLE"
                    .FieldName = "Pva_VALCAR"
                    .FieldType = "Cadena"
                    .isMandatory = False
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 16
                    .Width = 112
                End With

                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields
                    .Coord_X = 5
                    .Coord_Y = 105
                    .Description = "VALOR MEMO DE LA VARIABLE"
                    .FieldName = "Pva_TextoMemo"
                    ' The memo type and Length 1000 make this the largest text field in the
                    ' layout; no Width is set for it.
                    .FieldType = "Memo"
                    .isMandatory = False
                    .Length = 1000
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 20
                End With

                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields
                    .Coord_X = 5
                    .Coord_Y = 125
                    .Description = "VALOR NÚMERICO DE LA VARIABLE"
                    .FieldName = "Pva_ValNum"
                    .FieldType = "Numérico Decimales"
                    .isMandatory = False
                    .Length = 50
                    ' Letter is "0.0" only on this decimal field; every other descriptor uses
                    ' String.Empty.
                    .Letter = "0.0"
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 24
                    .Width = 112
                End With

                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields
                    .Coord_X = 5
                    .Coord_Y = 145
                    .Description = "FECHA DE LA VARIABLE VALOR NÚMERICO?????"
                    .FieldName = "Pva_ValFec"
                    .FieldType = "Fecha"
                    .isMandatory = False
                    .Length = 50
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 28
                    .Width = 200
                End With

                clCatalog.Add(clTemplateFields)
                clTemplateFields = New CLS_Template_Fields
                With clTemplateFields


                    .Coord_X = 5
                    .Coord_Y = 165


                    .Description = "UTILIZADO PARA EMPATES"
                    .FieldName = "Pva_Pk"
                    .FieldType = "Memo"
                    .isMandatory = False
                    .Length = 255
                    .Letter = String.Empty
                    .Read_Only = False
                    .SectionType = "E"
                    .TabIndex = 32
                    .Width = 112

                End With
                clCatalog.Add(clTemplateFields)
                ' Returned with all ten descriptors in the order they were added.
                Return clCatalog
            Catch ex As Exception

                ' Logs the failure to the console and rethrows, so the caller still receives the
                ' exception.
                Console.WriteLine(String.Format("Error al recuperar la estructura del catálogo de paises. {0}", ex.Message))
                Throw ex
            End Try
        End Function

#End Region

    End Class

End Namespace
