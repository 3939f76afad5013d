Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects

Namespace Chk_Net.DataLayer
    ''' <summary>
    ''' The local licence (table LOCALLICENSE, the record saved last) and the local copy of the DbMinetra licence
    ''' record (table DBMINETRALICENSE, keyed by the DbMinetra Id).
    ''' </summary>
    Public Class CLS_LocalLicense

        ''' <summary>
        ''' Taken from the global configuration when the instance is created, not at each call.
        ''' </summary>
        Public Property ConnectionString As String = CLS_DataAccess.DefaultConnectionString()

        ''' <summary>The local licence saved last (the highest Id), or Nothing when none is stored.</summary>
        Public Function GetEntityObject() As CLS_LocalLicenseInfo
            ' DESC with LIMIT 1 keeps the row with the highest Id, so older saved licences are
            ' ignored.
            Dim Table As DataTable = CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT Id, SerialKey, LicenseKey, ExpirationDate FROM LOCALLICENSE ORDER BY Id DESC LIMIT 1")
            If Table.Rows.Count = 0 Then Return Nothing
            Dim Row As DataRow = Table.Rows(0)
            ' ExpirationDate comes back through Value; a NULL becomes Nothing, which assigned to a
            ' Date gives its default value rather than an error.
            Return New CLS_LocalLicenseInfo With {
                .Id = CInt(Row("Id")),
                .SerialKey = CLS_DataAccess.Value(Row, "SerialKey"),
                .LicenseKey = CLS_DataAccess.Value(Row, "LicenseKey"),
                .ExpirationDate = CLS_DataAccess.Value(Row, "ExpirationDate")}
        End Function

        ''' <summary>Id 0 inserts, any other Id updates. Returns the record's Id, or 0 when no record has it.</summary>
        Public Function Save(ByVal LocalLicenseInfo As CLS_LocalLicenseInfo) As Integer
            With LocalLicenseInfo
                ' An Id of 0 means not stored yet: the new Id from RETURNING is written back into
                ' the caller's object, so saving the same object again updates that row instead of
                ' inserting another.
                If .Id = 0 Then
                    .Id = CInt(CLS_DataAccess.ExecuteScalar(ConnectionString,
                        "INSERT INTO LOCALLICENSE (SerialKey, LicenseKey, ExpirationDate) VALUES (@p0, @p1, @p2) RETURNING Id",
                        .SerialKey, .LicenseKey, .ExpirationDate))
                ElseIf CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                        "UPDATE LOCALLICENSE SET SerialKey = @p0, LicenseKey = @p1, ExpirationDate = @p2 WHERE Id = @p3",
                        .SerialKey, .LicenseKey, .ExpirationDate, .Id) = 0 Then
                    ' The update touched no row, so no LOCALLICENSE record has this Id; the object
                    ' keeps its Id but the caller gets 0.
                    Return 0
                End If
                ' Reached after an insert or an update that changed a row.
                Return .Id
            End With
        End Function

        ''' <summary>Stores the DbMinetra licence record, replacing the copy with the same Id. Returns its Id.</summary>
        Public Function SaveDbMinetraLocal(ByVal LicenseInfo As DbMinetraWS.CLS_LicenseInfo) As Integer
            With LicenseInfo
                ' Upsert keyed on the DbMinetra Id, which is stored as given rather than
                ' generated; ON CONFLICT (Id) needs a unique key on Id. The update part reuses @p1
                ' to @p20 so both branches write the same values, and Status and LicenseType are
                ' stored as Integers. The row count is not checked.
                CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                    "INSERT INTO DBMINETRALICENSE (Id, SerialKey, ClientId, CreationDate, ExpirationDate, MaximumProjects, MaximumUsers, " &
                    "Status, VerificationDate, LicenseType, LicenseKey, Initial, SecurityCode, Email, SecretQuestion, SecretAnswer, " &
                    "IsLibrary, LibraryName, Comment, IsMaster, Consecutivo) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, " &
                    "@p10, @p11, @p12, @p13, @p14, @p15, @p16, @p17, @p18, @p19, @p20) ON CONFLICT (Id) DO UPDATE SET " &
                    "SerialKey = @p1, ClientId = @p2, CreationDate = @p3, ExpirationDate = @p4, MaximumProjects = @p5, MaximumUsers = @p6, " &
                    "Status = @p7, VerificationDate = @p8, LicenseType = @p9, LicenseKey = @p10, Initial = @p11, SecurityCode = @p12, " &
                    "Email = @p13, SecretQuestion = @p14, SecretAnswer = @p15, IsLibrary = @p16, LibraryName = @p17, Comment = @p18, " &
                    "IsMaster = @p19, Consecutivo = @p20",
                    .Id, .SerialKey, .ClientId, .CreationDate, .ExpirationDate, .MaximumProjects, .MaximumUsers,
                    CInt(.Status), .VerificationDate, CInt(.LicenseType), .LicenseKey, .Initial, .SecurityCode, .Email,
                    .SecretQuestion, .SecretAnswer, .IsLibrary, .LibraryName, .Comment, .IsMaster, .Consecutivo)
                ' The Id passed in, not read back from the database.
                Return .Id
            End With
        End Function

    End Class
End Namespace
