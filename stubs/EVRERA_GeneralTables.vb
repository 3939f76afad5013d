' Stand-in for LORVAVEX.EVRERA.Data.GeneralTables of the outside assembly LORVAVEX.EVRERA.Data: the typed
' DataSet whose ProgressTableDataTable the default books carry.
Namespace LORVAVEX.EVRERA.Data

    Public Class GeneralTables
        Inherits System.Data.DataSet

        Public Class ProgressTableDataTable
            Inherits System.Data.DataTable

            Public Sub New()
                MyBase.New("ProgressTable")
            End Sub
        End Class
    End Class

End Namespace
