' Business-layer facade for the bitacora records. Every member forwards straight to one private
' DataLayer.CLS_Bitacora instance, so ConnectionString must be set before any push or query
' reaches the database. Entries are written with PushBitacora. They are read back as a DataTable
' report, an existence check or a typed list, filtered by date range, type and message.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Estuder.BusinessLayer
    Public Class CLS_Bitacora

        ''' <summary>
        ''' Created with the object and never replaced. ConnectionString reads and writes straight
        ''' through to it, so this class keeps no connection state of its own.
        ''' </summary>
        Private m_LocalLayer As New DataLayer.CLS_Bitacora

        Public Property ConnectionString() As String
            Get
                Return m_LocalLayer.ConnectionString
            End Get
            Set(ByVal value As String)
                m_LocalLayer.ConnectionString = value
            End Set
        End Property

        Public Function PushBitacora(ByVal UserId As Integer, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String, ByVal StationName As String) As Integer
            Return m_LocalLayer.PushBitacora(UserId, LogType, LogMessage, StationName)
        End Function

        ''' <summary>
        ''' Fills StationName with the local machine name from Windows Forms, so entries pushed
        ''' without an explicit station are tagged with the computer running the code.
        ''' </summary>
        Public Function PushBitacora(ByVal UserId As Integer, ByVal LogType As CLS_BitacoraInfo.eType, ByVal LogMessage As String) As Integer
            Return m_LocalLayer.PushBitacora(UserId, LogType, LogMessage, Windows.Forms.SystemInformation.ComputerName)
        End Function

        Public Function GetSimpleReport(ByVal InitialDate As Date, ByVal FinalDate As Date) As DataTable
            Return m_LocalLayer.GetSimpleReport(InitialDate, FinalDate)
        End Function

        Public Function GetSimpleReport(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal UserId As String) As DataTable
            Return m_LocalLayer.GetSimpleReport(InitialDate, FinalDate, UserId)
        End Function

        Public Function ExisteEnBitacora(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal TipoBitacora As CLS_BitacoraInfo.eType) As Boolean
            Return m_LocalLayer.ExisteEnBitacora(InitialDate, FinalDate, TipoBitacora)
        End Function

        Public Function GetBitacora(ByVal InitialDate As Date, ByVal FinalDate As Date, ByVal TipoBitacora As CLS_BitacoraInfo.eType, ByVal Mensaje As String) As List(Of CLS_BitacoraInfo)
            Return m_LocalLayer.GetBitacora(InitialDate, FinalDate, TipoBitacora, Mensaje)
        End Function

    End Class
End Namespace
