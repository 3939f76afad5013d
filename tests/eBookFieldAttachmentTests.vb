Imports System.IO
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports Xunit

Public Class eBookFieldAttachmentTests
    Implements IDisposable

    ''' <summary>
    ''' A new GUID-named folder per test instance keeps test files apart, and Dispose deletes it
    ''' with its contents.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ebook-area7-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Built in the constructor after Configure, so it sees the global configuration pointing at
    ''' the test database.
    ''' </summary>
    Private ReadOnly Attachments As CLS_FileFieldAttachmentBAL

    Public Sub New()
        Configure("FILEFIELDATTACH")
        Attachments = New CLS_FileFieldAttachmentBAL
        Directory.CreateDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    Private Function WriteFile(Name As String, Text As String) As String
        Dim FullName As String = Path.Combine(Folder, Name)
        File.WriteAllText(FullName, Text)
        Return FullName
    End Function

    ''' <summary>
    ''' Every field here passes validation, so a test can break exactly one field and expect exactly
    ''' one message.
    ''' </summary>
    Private Shared Function ValidInfo() As CLS_FileFieldAttachInfo
        Return New CLS_FileFieldAttachInfo With {.BookId = 3, .SectionType = "D", .RowId = 7, .FieldName = "CONTRATO", .ContentType = ".pdf",
            .FileData = {1, 2, 3}, .FileName = "contrato.pdf", .FileSize = 3, .UploadDate = Now, .UserInitials = "JPG"}
    End Function

    <Fact>
    Public Sub UploadFileInsertsReplacesAndDeletesTheFieldFile()
        ' The key is book 3, section E, row 1, field FOTO. The stored name is the file name alone,
        ' not the full path WriteFile returns.
        Assert.True(Attachments.UploadFile(3, "E", 1, "FOTO", "JPG", WriteFile("uno.txt", "primero")))
        Assert.Equal("uno.txt", Attachments.GetFileName(3, "E", 1, "FOTO"))

        ' A second upload on the same key replaces both name and bytes instead of adding a row.
        Assert.True(Attachments.UploadFile(3, "E", 1, "FOTO", "ANA", WriteFile("dos.txt", "segundo")))
        Assert.Equal("dos.txt", Attachments.GetFileName(3, "E", 1, "FOTO"))
        Assert.Equal(Encoding.UTF8.GetBytes("segundo"), Attachments.GetFileData(3, "E", 1, "FOTO"))

        ' An empty path removes the field's file and still returns True; afterwards the name is
        ' empty and the data Nothing.
        Assert.True(Attachments.UploadFile(3, "E", 1, "FOTO", "ANA", ""))
        Assert.True(String.IsNullOrEmpty(Attachments.GetFileName(3, "E", 1, "FOTO")))
        Assert.Null(Attachments.GetFileData(3, "E", 1, "FOTO"))
    End Sub

    <Fact>
    Public Sub UploadFileOfAMissingFileOrOneWithoutExtensionChangesNothing()
        Attachments.UploadFile(3, "E", 1, "FOTO", "JPG", WriteFile("uno.txt", "primero"))

        ' A path that does not exist, or a file with no extension, returns False and leaves the
        ' stored file untouched.
        Assert.False(Attachments.UploadFile(3, "E", 1, "FOTO", "JPG", Path.Combine(Folder, "no-existe.txt")))
        Assert.False(Attachments.UploadFile(3, "E", 1, "FOTO", "JPG", WriteFile("sin_extension", "x")))
        Assert.Equal("uno.txt", Attachments.GetFileName(3, "E", 1, "FOTO"))
    End Sub

    <Fact>
    Public Sub SaveInsertsThenUpdatesAndFilesAreDeletedByKeyOrId()
        Dim Info As CLS_FileFieldAttachInfo = ValidInfo()
        ' Save returns the new id on insert. Saving the same info again with that Id updates it
        ' and returns the same id.
        Info.Id = Attachments.Save(Info)
        Assert.True(Info.Id > 0)

        Info.FileName = "contrato-firmado.pdf"
        Info.FileData = {9, 9}
        Info.FileSize = 2
        Assert.Equal(Info.Id, Attachments.Save(Info))
        Assert.Equal("contrato-firmado.pdf", Attachments.GetFileName(3, "D", 7, "CONTRATO"))
        Assert.Equal(New Byte() {9, 9}, Attachments.GetFileData(3, "D", 7, "CONTRATO"))

        Dim Other As CLS_FileFieldAttachInfo = ValidInfo()
        Other.RowId = 8
        Attachments.Save(Other)
        ' DeleteFile by Id returns the number of rows removed, 1 and then 0 for the same id; the
        ' key overload removes the row-8 file.
        Assert.Equal(1, Attachments.DeleteFile(Info.Id))
        Assert.Equal(0, Attachments.DeleteFile(Info.Id))
        Assert.Equal(1, Attachments.DeleteFile(3, "D", 8, "CONTRATO"))
        Assert.True(String.IsNullOrEmpty(Attachments.GetFileName(3, "D", 8, "CONTRATO")))
    End Sub

    <Fact>
    Public Sub SaveRejectsEachInvalidValueWithItsMessage()
        ' Each case breaks one field of a valid info. Save wraps the validation text in a common
        ' prefix, e.g. BookId 0 gives the prefix followed by "Por favor, agrega un Id de libro
        ' válido".
        Dim Cases As New List(Of Tuple(Of Action(Of CLS_FileFieldAttachInfo), String)) From {
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.BookId = 0, "Por favor, agrega un Id de libro válido"),
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.ContentType = "", "No es posible subir el archivo, el formato del archivo no es válido"),
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.FieldName = Nothing, "Por favor, ingrese un nombre de campo válido"),
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.FileData = {}, "Por favor, agrega un archivo válido"),
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.FileName = "", "No es posible subir el archivo, por favor asigne un nombre de archivo válido"),
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.FileSize = 0, "No es posible subir el archivo por que su tamaño no puede ser 0"),
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.RowId = -1, "Por favor, ingrese un número de fila válido o superior a 0"),
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.SectionType = "", "No es posible subir el archivo, el tipo de sección no puede ser vacío"),
            Tuple.Create(Of Action(Of CLS_FileFieldAttachInfo), String)(Sub(i) i.UserInitials = "", "No es posible actualizar o subir el archivo sin las iniciales del usuario responsable del cambio o carga")}
        For Each Item In Cases
            Dim Info As CLS_FileFieldAttachInfo = ValidInfo()
            Item.Item1.Invoke(Info)
            Assert.Equal("Error al guardar o actualizar el attach de la ficha: " & Item.Item2, Assert.Throws(Of Exception)(Function() Attachments.Save(Info)).Message)
        Next
        ' Save(Nothing) reports the missing-file message rather than a message of its own.
        Assert.Equal("Error al guardar o actualizar el attach de la ficha: Por favor, agrega un archivo válido",
                     Assert.Throws(Of Exception)(Function() Attachments.Save(Nothing)).Message)
        ' None of the failed saves leaves a row behind.
        Assert.True(String.IsNullOrEmpty(Attachments.GetFileName(3, "D", 7, "CONTRATO")))
    End Sub

    <Fact>
    Public Sub UploadFileRejectsEachInvalidValueWithItsMessage()
        Dim Good As String = WriteFile("uno.txt", "primero")
        ' The blank-section case fails even with an empty path, so argument checks run before the
        ' empty-path removal. An empty file fails as having no data.
        Dim Cases As New List(Of Tuple(Of Func(Of Boolean), String)) From {
            Tuple.Create(Of Func(Of Boolean), String)(Function() Attachments.UploadFile(0, "E", 1, "FOTO", "JPG", Good), "Por favor, agrega un Id de libro válido"),
            Tuple.Create(Of Func(Of Boolean), String)(Function() Attachments.UploadFile(3, "", 1, "FOTO", "JPG", ""), "Por favor, agrega un tipo de sección válido"),
            Tuple.Create(Of Func(Of Boolean), String)(Function() Attachments.UploadFile(3, "E", 0, "FOTO", "JPG", Good), "Por favor, agrega un Id de fila válido"),
            Tuple.Create(Of Func(Of Boolean), String)(Function() Attachments.UploadFile(3, "E", 1, Nothing, "JPG", Good), "Por favor, agrega un nombre de columna válido"),
            Tuple.Create(Of Func(Of Boolean), String)(Function() Attachments.UploadFile(3, "E", 1, "FOTO", "", Good), "No es posible actualizar o subir el archivo sin las iniciales del usuario responsable del cambio o carga"),
            Tuple.Create(Of Func(Of Boolean), String)(Function() Attachments.UploadFile(3, "E", 1, "FOTO", "JPG", WriteFile("vacio.txt", "")), "Por favor, agrega un archivo válido")}
        For Each Item In Cases
            ' UploadFile uses its own prefix, "No es posible cargar el archivo: ", in front of
            ' each validation text.
            Assert.Equal("No es posible cargar el archivo: " & Item.Item2, Assert.Throws(Of Exception)(Function() Item.Item1.Invoke()).Message)
        Next
        Assert.True(String.IsNullOrEmpty(Attachments.GetFileName(3, "E", 1, "FOTO")))
    End Sub

    ''' <summary>A dBASE III table CLIENTES: NOMBRE C(10), SALDO N(8,2), ALTA D, ACTIVO L; its second record deleted.</summary>
    Private Sub WriteClientesDbf()
        ' The dBASE layout is a 32-byte header, one 32-byte descriptor per field, a 0x0D
        ' terminator, fixed-length records and a 0x1A end marker.
        Dim Data As New List(Of Byte)
        Dim Header(31) As Byte
        ' Byte 0 holds 3, the dBASE III version, and bytes 4 to 7 hold the record count, 3.
        Header(0) = 3
        BitConverter.GetBytes(3).CopyTo(Header, 4)
        ' The header length is 32 + 4 × 32 + 1 = 161: the header, four descriptors and the
        ' terminator byte.
        BitConverter.GetBytes(CShort(32 + 4 * 32 + 1)).CopyTo(Header, 8)
        ' The record length is 1 + 10 + 8 + 8 + 1 = 28: a deletion flag byte followed by the four
        ' field widths.
        BitConverter.GetBytes(CShort(1 + 10 + 8 + 8 + 1)).CopyTo(Header, 10)
        Data.AddRange(Header)
        For Each Field In {Tuple.Create("NOMBRE", "C"c, 10, 0), Tuple.Create("SALDO", "N"c, 8, 2), Tuple.Create("ALTA", "D"c, 8, 0), Tuple.Create("ACTIVO", "L"c, 1, 0)}
            Dim Descriptor(31) As Byte
            ' Each descriptor holds the name at offset 0, the type letter at 11, the width at 16
            ' and the decimal count at 17.
            Encoding.ASCII.GetBytes(Field.Item1).CopyTo(Descriptor, 0)
            Descriptor(11) = AscW(Field.Item2)
            Descriptor(16) = Field.Item3
            Descriptor(17) = Field.Item4
            Data.AddRange(Descriptor)
        Next
        Data.Add(&HD)
        ' Code page 1252 encodes é in one byte, so each record stays 28 bytes. The first record
        ' starts with a space (live) and the second with * (deleted); the third has blank SALDO
        ' and ALTA and ? for ACTIVO.
        Data.AddRange(Encoding.GetEncoding(1252).GetBytes(" José       -120.5020240131T" & "*Borrado       1.0020230101F" & " Ana                       ?"))
        Data.Add(&H1A)
        File.WriteAllBytes(Path.Combine(Folder, "CLIENTES.dbf"), Data.ToArray())
    End Sub

    <Fact>
    Public Sub GetDBFTableReadsTheTableWithoutDeletedRecords()
        WriteClientesDbf()
        ' The table is named without its extension and looked up in the given folder.
        Dim Table As DataTable = CLS_DBF_INTERFACE.getDBFTable("CLIENTES", Folder)

        Assert.Equal({"NOMBRE", "SALDO", "ALTA", "ACTIVO"}, Table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(2, Table.Rows.Count)
        ' Text is trimmed, SALDO reads as the Decimal -120.50, ALTA as a DateTime from yyyyMMdd,
        ' and T as True.
        Assert.Equal({"José", -120.5D, New DateTime(2024, 1, 31), True}, Table.Rows(0).ItemArray)
        ' Blank numeric and date fields and a ? logical all read as DBNull.
        Assert.Equal({"Ana", DBNull.Value, DBNull.Value, DBNull.Value}, Table.Rows(1).ItemArray)
    End Sub

    <Fact>
    Public Sub GetDBFTableGivesNothingForBlankNamesOrAMissingTable()
        WriteClientesDbf()
        ' A blank name, a Nothing folder or a table with no file all give Nothing instead of
        ' throwing.
        Assert.Null(CLS_DBF_INTERFACE.getDBFTable(" ", Folder))
        Assert.Null(CLS_DBF_INTERFACE.getDBFTable("CLIENTES", Nothing))
        Assert.Null(CLS_DBF_INTERFACE.getDBFTable("PROVEEDORES", Folder))
    End Sub

End Class
