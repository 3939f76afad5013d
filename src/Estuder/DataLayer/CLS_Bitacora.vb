Namespace Estuder.DataLayer
    ''' <summary>
    ''' The audit log in table BITACORA. Date ranges take whole days, both ends included.
    ''' </summary>
    Public Class CLS_Bitacora

        Private Const SelectEntries As String = "SELECT Id, UserId, LogType, LogMessage, StationName, LogDate FROM BITACORA " &
            "WHERE CAST(LogDate AS DATE) BETWEEN @p0 AND @p1"

        Public Property ConnectionString As String

        Public Sub New()
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        ''' <summary>Stores an entry dated now and returns its id.</summary>
        Public Function PushBitacora(ByVal UserId As Integer, ByVal LogType As EntityObjects.CLS_BitacoraInfo.eType, ByVal LogMessage As String, ByVal StationName As String) As Integer
            ' Now is this machine's local time, not the database server's; LogType is stored as
            ' its Integer value.
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO BITACORA (UserId, LogType, LogMessage, StationName, LogDate) VALUES (@p0, @p1, @p2, @p3, @p4) RETURNING Id",
                UserId, CInt(LogType), LogMessage, StationName, Now))
        End Function

        Public Function GetSimpleReport(ByVal InitialDate As Date, ByVal FinalDate As Date) As DataTable
            ' .Date drops any time part before sending; entries with the same LogDate are ordered
            ' by Id.
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, SelectEntries & " ORDER BY LogDate, Id",
                InitialDate.Date, FinalDate.Date)
        End Function

        Public Function GetSimpleReport(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal UserId As String) As DataTable
            ' UserId arrives as text and CInt converts it, so a non-numeric value throws before
            ' any query runs.
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, SelectEntries & " AND UserId = @p2 ORDER BY LogDate, Id",
                InitialDate.Date, FinalDate.Date, CInt(UserId))
        End Function

        Public Function ExisteEnBitacora(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal TipoBitacora As EntityObjects.CLS_BitacoraInfo.eType) As Boolean
            ' True when at least one entry of the type falls in the range; COUNT(*) always gives a
            ' number for CInt.
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "SELECT COUNT(*) FROM BITACORA WHERE CAST(LogDate AS DATE) BETWEEN @p0 AND @p1 AND LogType = @p2",
                InitialDate.Date, FinalDate.Date, CInt(TipoBitacora))) > 0
        End Function

        ''' <summary>The entries of the type in the range whose message contains Mensaje.</summary>
        Public Function GetBitacora(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal TipoBitacora As EntityObjects.CLS_BitacoraInfo.eType, ByVal Mensaje As String) As List(Of EntityObjects.CLS_BitacoraInfo)
            ' LIKE is case-sensitive and any % or _ in Mensaje acts as a wildcard; an empty
            ' Mensaje matches every message, while Nothing is sent as NULL, which makes the
            ' concatenation NULL and matches none.
            Dim Table As DataTable = Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                SelectEntries & " AND LogType = @p2 AND LogMessage LIKE '%' || @p3 || '%' ORDER BY LogDate, Id",
                InitialDate.Date, FinalDate.Date, CInt(TipoBitacora), Mensaje)
            Dim List As New List(Of EntityObjects.CLS_BitacoraInfo)
            For Each Row As DataRow In Table.Rows
                ' StationName is the only column here read through Value, so the others must not
                ' be NULL.
                List.Add(New EntityObjects.CLS_BitacoraInfo With {
                    .Id = CInt(Row("Id")), .UserId = CInt(Row("UserId")), .LogType = CInt(Row("LogType")),
                    .LogMessage = CStr(Row("LogMessage")), .StationName = Common.DataLayer.CLS_DataAccess.Value(Row, "StationName"),
                    .LogDate = CDate(Row("LogDate"))})
            Next
            Return List
        End Function

    End Class
End Namespace
