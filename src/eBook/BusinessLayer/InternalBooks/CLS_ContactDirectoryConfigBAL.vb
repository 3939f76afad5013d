' Business-layer wrapper for directory configuration records that forwards nearly every call to
' one data-layer object and also presents itself as an internal book through the interface
' properties and a field template. The connection string lives only on that data-layer object, so
' setting it here configures every forwarded query. Save picks insert or update from the record's
' Id. GetOrInstallDefaultDirectory returns the default configuration's Id, first finding or
' creating the book behind it and inserting the record when it is missing. GetTemplateFieldStruct
' lays out the five editable fields of the book's form.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks



Namespace eBook.BusinessLayer.InternalBooks
Public Class CLS_ContactDirectoryConfigBAL
    Inherits CLS_InternalBook
    Implements IInternalBook

#Region " Properties IInternalBook "
    Public Const m_BookName As String = "iDirectoryConfig"
    Public Const m_BookDescription As String = "Configuracion de Directorios"
    Public Const m_Version As String = "4.2.0.0"


    ''' <summary>
    ''' Used both as the Code of the default configuration record and as the name passed to
    ''' GetBookId when looking up the book behind it.
    ''' </summary>
    Public Const m_DefaultDirectory As String = "iDirectorioSistema"
    Public Const m_FixedTableName As Boolean = True

#End Region


    ''' <summary>
    ''' Created with the object and used for every query, so its connection string is the only one
    ''' this class uses.
    ''' </summary>
    Private _bookdataLayer As New CLS_ContactDirectoryConfigDAL
    Public Property ConnectionString() As String
        Get
            Return Me._bookdataLayer.ConnectionString
        End Get
        Set(value As String)
            Me._bookdataLayer.ConnectionString = value
        End Set
    End Property

#Region " Membresias "

    ''' <summary>
    ''' Builds a configuration object from a row already loaded, without a query of its own here.
    ''' </summary>
    Public Function GetDirectoryConfig(Row As DataRow) As CLS_ContactDirectoryConfigInfo
        Return Me._bookdataLayer.GetDirectoryConfig(Row)
    End Function
#End Region

#Region " Configuracion de Directorios "
    Public Function GetDirectoryConfig(Id As Integer) As CLS_ContactDirectoryConfigInfo
        Return Me._bookdataLayer.GetDirectoryConfig(Id)
    End Function
    Public Function GetDirectoryConfig(Code As String) As CLS_ContactDirectoryConfigInfo
        Return Me._bookdataLayer.GetDirectoryConfig(Code)
    End Function

    Public Function ConfigurationIsValid(ConfigurationInfo As CLS_ContactDirectoryConfigInfo) As Boolean
        Return Me._bookdataLayer.ConfigurationIsValid(ConfigurationInfo)
    End Function

    Public Function Delete(ConfigurationID As Integer) As Integer
        Return Me._bookdataLayer.Delete(ConfigurationID)
    End Function

    Public Function GetId(DirectoryCode As String) As Integer
        Return Me._bookdataLayer.GetId(DirectoryCode)
    End Function

    Public Function GetSimpleHelpTable() As DataTable
        Return Me._bookdataLayer.GetSimpleHelpTable()
    End Function

    Public Function FindBy(DirectoryConfigInfo As CLS_ContactDirectoryConfigInfo) As List(Of CLS_ContactDirectoryConfigInfo)
        Return Me._bookdataLayer.FindBy(DirectoryConfigInfo)
    End Function

    ''' <summary>
    ''' Returns the Insert or Update result; when the argument is Nothing or fails
    ''' ConfigurationIsValid, no branch returns and the function yields the Integer default 0.
    ''' </summary>
    Public Function Save(DirectoryConfigurationInfo As CLS_ContactDirectoryConfigInfo) As Integer
        Try
            If Not DirectoryConfigurationInfo Is Nothing AndAlso Me.ConfigurationIsValid(DirectoryConfigurationInfo) Then
                ' Id 0 marks a new record, so Id 0 inserts while Id 7 updates record 7.
                If DirectoryConfigurationInfo.Id = 0 Then
                    Return Me._bookdataLayer.Insert(DirectoryConfigurationInfo)
                Else
                    Return Me._bookdataLayer.Update(DirectoryConfigurationInfo)
                End If
            End If
        Catch ex As Exception
            ' Errors are written to the console and then rethrown as a plain Exception carrying
            ' only the message.
            Console.WriteLine(String.Format("CLS_DirectoryConfigurationBL.Save: {0}", ex.Message))
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only reads; creating the record is left to GetOrInstallDefaultDirectory.
    ''' </summary>
    Public Function GetDefaultDirectoryConfig() As CLS_ContactDirectoryConfigInfo
        Return GetDirectoryConfig(m_DefaultDirectory)
    End Function

    ''' <summary>
    ''' If the default record exists with Id 3, returns 3 and touches no book; a record found with
    ''' Id 0 or less counts as absent and a new one is inserted.
    ''' </summary>
    Public Function GetOrInstallDefaultDirectory() As Integer
        Dim DefaultDirectory As CLS_ContactDirectoryConfigInfo = _bookdataLayer.GetDirectoryConfig(m_DefaultDirectory)
        If Not DefaultDirectory Is Nothing Then
            If DefaultDirectory.Id > 0 Then
                Return DefaultDirectory.Id
            End If
        End If

        ' A temporary lookup object shares this instance's connection string so the book is
        ' searched in the same database.
        Dim BookId As Integer = New CLS_Conf_Bloq With {.ConnectionString = Me.ConnectionString}.GetBookId(m_DefaultDirectory)
        ' With no book registered under the default name, an end-user book structure is built from
        ' a fixed structure code and passed to VerifyBookStruct, whose result becomes the book id.
        If BookId <= 0 Then
            Dim book As New CLS_Book With {.ConnectionString = Me.ConnectionString}
            Dim endUserBL As New DefaultBooks.EndUser
            Dim bookstruct As CLS_BookStructure = endUserBL.GetEndUserBookStructure("00-00-00-019")
            BookId = book.VerifyBookStruct(bookstruct, False)
        End If

        ' The new record leaves Id at its default, so Insert treats it as new; Insert's return
        ' value is passed back to the caller.
        If BookId > 0 Then
            DefaultDirectory = New CLS_ContactDirectoryConfigInfo
            DefaultDirectory.BookId = BookId
            DefaultDirectory.Code = m_DefaultDirectory
            DefaultDirectory.Description = "Especifica los datos principales del directorio que contiene los registros."
            DefaultDirectory.Name = "DirectorioSistema"
            Return Me._bookdataLayer.Insert(DefaultDirectory)
        Else
            ' Reached when neither the lookup nor VerifyBookStruct produced a positive book id.
            Throw New Exception("El libro de configuración de directorios no es valido")
        End If

    End Function

    ''' <summary>
    ''' Same help table as the parameterless overload, but the book id is passed to the data layer.
    ''' </summary>
    Public Function GetSimpleHelpTable(Bookid As Integer) As DataTable
        Return Me._bookdataLayer.GetSimpleHelpTable(Bookid)
    End Function

#End Region

    ''' <summary>
    ''' These interface properties return the constants above, so every instance reports the same
    ''' name, description, version and fixed-table flag.
    ''' </summary>
    Public ReadOnly Property BookName As String Implements IInternalBook.BookName
        Get
            Return m_BookName
        End Get
    End Property

    Public ReadOnly Property BookDescription As String Implements IInternalBook.BookDescription
        Get
            Return m_BookDescription
        End Get
    End Property

    Public ReadOnly Property Version As String Implements IInternalBook.Version
        Get
            Return m_Version
        End Get
    End Property

    Public ReadOnly Property FixedHeaderTable As Boolean Implements IInternalBook.FixedHeaderTable
        Get
            Return m_FixedTableName
        End Get
    End Property

    ''' <summary>
    ''' Each field sits at X 5 and Y grows by 20 per row (5, 25, 45, 65, 85), stacking them in one
    ''' column; TabIndex runs 0, 5, 10, 15, 35 in that same order.
    ''' </summary>
    Public Function GetTemplateFieldStruct() As CLS_Template_Field_Collection Implements IInternalBook.GetTemplateFieldStruct
        Dim BookTemplate As New CLS_Template_Field_Collection,
        Field As New CLS_Template_Fields

        With Field
            .BaseField = 1
            .Coord_X = 5
            .Coord_Y = 5
            .Description = "Código:"
            .FieldName = "Code"
            .FieldType = Enumerations.BookFieldType.String
            .isMandatory = True
            .Letter = String.Empty
            .Read_Only = False
            .SectionType = Enumerations.BookSectionType.BodySection
            .TabIndex = 0

            BookTemplate.Add(Field)
        End With

        ' AuxField gets a fresh instance before each block, so every entry added to the collection
        ' is a separate object.
        Dim AuxField As New CLS_Template_Fields

        With AuxField
            .BaseField = 2
            .Coord_X = 5
            .Coord_Y = 25
            .Description = "Descripción:"
            .FieldName = "Description"
            .FieldType = Enumerations.BookFieldType.Text
            .isMandatory = True
            .Letter = String.Empty
            ' The code field above sets no Length, while this description field is limited to 50
            ' and the name field to 500.
            .Length = 50
            .Read_Only = False
            .SectionType = Enumerations.BookSectionType.BodySection
            .TabIndex = 5

            BookTemplate.Add(AuxField)
        End With

        AuxField = New CLS_Template_Fields

        With AuxField
            .BaseField = 3
            .Coord_X = 5
            .Coord_Y = 45
            .Description = "Nombre:"
            .FieldName = "Name"
            .FieldType = Enumerations.BookFieldType.Text
            .isMandatory = False
            .Letter = String.Empty
            .Length = 500
            .Read_Only = False
            .SectionType = Enumerations.BookSectionType.BodySection
            .TabIndex = 10

            BookTemplate.Add(AuxField)
        End With

        AuxField = New CLS_Template_Fields
        With AuxField
            .BaseField = 4
            .Coord_X = 5
            .Coord_Y = 65
            .Description = "Libro Directorio:"
            ' FieldName values match the configuration properties set in
            ' GetOrInstallDefaultDirectory (Code, Description, Name, BookId).
            .FieldName = "BookId"
            .FieldType = Enumerations.BookFieldType.Integer
            .isMandatory = True
            .Letter = "C"
            .Length = 50
            .Read_Only = False
            .SectionType = Enumerations.BookSectionType.BodySection
            .TabIndex = 15

            BookTemplate.Add(AuxField)
        End With

        AuxField = New CLS_Template_Fields
        With AuxField
            ' Unlike the first four fields, numbered 1 to 4, this one uses BaseField 0 and is not
            ' mandatory.
            .BaseField = 0
            .Coord_X = 5
            .Coord_Y = 85
            .Description = "Tipo para código:"
            .FieldName = "DefaultCodeSequence"
            .FieldType = Enumerations.BookFieldType.Integer
            .isMandatory = False
            .Letter = "T"
            .Length = 50
            .Read_Only = False
            .SectionType = Enumerations.BookSectionType.BodySection
            .TabIndex = 35

            BookTemplate.Add(AuxField)
        End With

        Return BookTemplate

    End Function


End Class
End Namespace
