Namespace eBook.DataLayer
    ''' <summary>
    ''' Files attached to a program section and id (table dbEf_FileAttach). FileSize is read as the
    ''' length of the stored data; an update without FileData keeps the stored data.
    ''' </summary>
    Public Class CLS_FileAttach
        ''' <summary>
        ''' Set by New() to the global connection; every query here uses it.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' FileSize is computed in SQL from the stored bytes, so lists report sizes without loading
        ''' FileData; a null FileData counts as 0.
        ''' </summary>
        Private Const InfoColumns As String = "Id, FileName, COALESCE(octet_length(FileData), 0) AS FileSize, ContentType, ProgramSec, IdSec"

        Public Sub New()
            Me.ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        ''' <summary>
        ''' Maps a row from any query built on InfoColumns; FileData is filled only when the query
        ''' also selected it.
        ''' </summary>
        Private Shared Function ToFileAttachInfo(ByVal Row As DataRow) As EntityObjects.CLS_FileAttachInfo
            Dim Info As New EntityObjects.CLS_FileAttachInfo
            With Info
                .Id = Row("Id")
                .FileName = Common.DataLayer.CLS_DataAccess.Value(Row, "FileName")
                ' Taken from the computed FileSize column, not from FileData, which may not have
                ' been loaded.
                .FileSize = Row("FileSize")
                .ContentType = Common.DataLayer.CLS_DataAccess.Value(Row, "ContentType")
                .ProgramSec = Common.DataLayer.CLS_DataAccess.Value(Row, "ProgramSec")
                .IdSec = Row("IdSec")
                ' Without this column FileData stays Nothing, which Update reads as "keep the
                ' stored data".
                If Row.Table.Columns.Contains("FileData") Then .FileData = Common.DataLayer.CLS_DataAccess.Value(Row, "FileData")
            End With
            Return Info
        End Function

        Private Function GetFirst(ByVal Condition As String, ByVal IncludeFileData As Boolean, ByVal ParamArray Values() As Object) As EntityObjects.CLS_FileAttachInfo
            Dim Table As DataTable = Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString,
                "SELECT " & InfoColumns & If(IncludeFileData, ", FileData", "") & " FROM dbEf_FileAttach WHERE " & Condition & " ORDER BY Id LIMIT 1", Values)
            If Table.Rows.Count = 0 Then Return Nothing
            Return ToFileAttachInfo(Table.Rows(0))
        End Function

        ''' <summary>The first file attached to the program section and id; Nothing when there is none.</summary>
        Public Function GetFileAttach(ByVal ProgramSec As String, ByVal SectionId As Integer, ByVal IncludeFileData As Boolean) As EntityObjects.CLS_FileAttachInfo
            ' When several files share the section and id, only the one with the lowest Id is
            ' returned.
            Return Me.GetFirst("ProgramSec = @p0 AND IdSec = @p1", IncludeFileData, ProgramSec, SectionId)
        End Function

        Public Function GetFileAttach(ByVal Id As Integer, ByVal IncludeFileData As Boolean) As EntityObjects.CLS_FileAttachInfo
            Return Me.GetFirst("Id = @p0", IncludeFileData, Id)
        End Function

        ''' <summary>
        ''' Nothing when no file has the Id.
        ''' </summary>
        Public Function GetFileData(ByVal Id As Integer) As Byte()
            Dim Info As EntityObjects.CLS_FileAttachInfo = Me.GetFileAttach(Id, True)
            Return If(Info Is Nothing, Nothing, Info.FileData)
        End Function

        ''' <summary>
        ''' Loads the data of the first file (lowest Id) of that section and id, or Nothing when
        ''' there is none.
        ''' </summary>
        Public Function GetFileData(ByVal ProgramSec As String, ByVal IdSec As Integer) As Byte()
            Dim Info As EntityObjects.CLS_FileAttachInfo = Me.GetFileAttach(ProgramSec, IdSec, True)
            Return If(Info Is Nothing, Nothing, Info.FileData)
        End Function

        ''' <summary>
        ''' Info.Id is left unchanged; the new Id comes back through RETURNING as the result.
        ''' </summary>
        Public Function Insert(ByVal Info As EntityObjects.CLS_FileAttachInfo) As Integer
            With Info
                Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(Me.ConnectionString,
                    "INSERT INTO dbEf_FileAttach (FileName, FileData, ContentType, ProgramSec, IdSec) VALUES (@p0, @p1, @p2, @p3, @p4) RETURNING Id",
                    .FileName, .FileData, .ContentType, .ProgramSec, .IdSec))
            End With
        End Function

        ''' <summary>
        ''' Example: an Info read with GetFileAttach(Id, False) has FileData Nothing, so updating it
        ''' renames the file while the stored bytes stay. Returns the rows changed.
        ''' </summary>
        Public Function Update(ByVal Info As EntityObjects.CLS_FileAttachInfo) As Integer
            With Info
                Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString,
                    "UPDATE dbEf_FileAttach SET FileName = @p1, FileData = COALESCE(@p2, FileData), ContentType = @p3, ProgramSec = @p4, IdSec = @p5 WHERE Id = @p0",
                    .Id, .FileName, .FileData, .ContentType, .ProgramSec, .IdSec)
            End With
        End Function

        ''' <summary>
        ''' A physical delete, unlike the logical delete of CONF_BLOQ. Returns the rows removed.
        ''' </summary>
        Public Function Delete(ByVal Id As Integer) As Integer
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString, "DELETE FROM dbEf_FileAttach WHERE Id = @p0", Id)
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString,
                "SELECT Id, FileName, ProgramSec, IdSec FROM dbEf_FileAttach ORDER BY Id")
        End Function

        ''' <summary>The files that match the non-empty values of FileAttach (Id, FileName, ProgramSec, IdSec).</summary>
        Public Function FindBy(ByVal FileAttach As EntityObjects.CLS_FileAttachInfo, ByVal IncludeFile As Boolean) As List(Of EntityObjects.CLS_FileAttachInfo)
            Dim Values As New List(Of Object)
            ' The fixed TRUE condition leaves a complete WHERE clause even when Where adds no
            ' condition.
            Dim Sql As String = "SELECT " & InfoColumns & If(IncludeFile, ", FileData", "") & " FROM dbEf_FileAttach WHERE TRUE" &
                Common.DataLayer.CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"Id", FileAttach.Id}, {"FileName", FileAttach.FileName}, {"ProgramSec", FileAttach.ProgramSec},
                {"IdSec", FileAttach.IdSec}}, Values)
            Dim Result As New List(Of EntityObjects.CLS_FileAttachInfo)
            ' Rows come back in ascending Id order.
            For Each Row As DataRow In Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString, Sql & " ORDER BY Id", Values.ToArray()).Rows
                Result.Add(ToFileAttachInfo(Row))
            Next
            Return Result
        End Function

        ''' <summary>
        ''' Same search without loading FileData; FileSize still reports each file's length.
        ''' </summary>
        Public Function SimpleHelpFindBy(ByVal FileAttach As EntityObjects.CLS_FileAttachInfo) As List(Of EntityObjects.CLS_FileAttachInfo)
            Return Me.FindBy(FileAttach, False)
        End Function

        Public Function UpdatedbEf_TempCrystal(ByVal Id As Integer, ByVal FileData As Byte()) As Integer
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString,
                "UPDATE dbEf_TempCrystal SET FileData = @p0 WHERE Id = @p1", FileData, Id)
        End Function
    End Class
End Namespace
