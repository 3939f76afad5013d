' Business-layer wrapper for menu permissions that passes every call unchanged to one data-layer
' object of the same name, created with this instance. Permissions can be saved or read at three
' scopes: a user identified by initials, a position code, or a group code. The connection string
' is kept only on the data-layer object, so it should be set before any save or query.
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Windows.Forms
Imports System.Data


Namespace Estuder.BusinessLayer
    Public Class CLS_MenuPermitions
        ''' <summary>
        ''' Created at field initialization, so it exists before the constructor runs and lives as
        ''' long as this instance.
        ''' </summary>
        Dim _DAL As New DataLayer.CLS_MenuPermitions

        ''' <summary>
        ''' Reads and writes pass straight through to the data-layer object; this class keeps no
        ''' copy of the connection string.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return _DAL.ConnectionString
            End Get
            Set(ByVal value As String)
                _DAL.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' The three Save methods share one shape: a scope key, a menu item id and a granted flag,
        ''' with the Boolean result coming from the data layer.
        ''' </summary>
        Public Function SaveMenuPermition(ByVal Initials As String,
                                          ByVal ItemId As Integer,
                                          ByVal Permition As Boolean) As Boolean
            Return _DAL.SaveMenuPermition(Initials, ItemId, Permition)
        End Function

        Public Function SavePositionMenuPermition(ByVal PositionCode As String,
                                                  ByVal ItemId As Integer,
                                                  ByVal Permition As Boolean) As Boolean
            Return _DAL.SavePositionMenuPermition(PositionCode, ItemId, Permition)
        End Function

        Public Function SaveGroupMenuPermition(ByVal GroupCode As String,
                                               ByVal ItemId As Integer,
                                               ByVal Permition As Boolean) As Boolean
            Return _DAL.SaveGroupMenuPermition(GroupCode, ItemId, Permition)
        End Function

        Public Function GetMenuPermitionsByUser(ByVal Initials As String) As DataTable
            Return _DAL.GetMenuPermitionsByUser(Initials)
        End Function

        Public Function GetMenuPermitionByPositionCode(ByVal PositionCode As String) As DataTable
            Return _DAL.GetMenuPermitionByPositionCode(PositionCode)
        End Function

        Public Function GetMenuPermitionByGroupCode(ByVal GroupCode As String) As DataTable
            Return _DAL.GetMenuPermitionByGroupCode(GroupCode)
        End Function

        ''' <summary>
        ''' Takes all three scope keys in one call, so callers can ask for the user, position and
        ''' group permissions together instead of calling each Get method.
        ''' </summary>
        Public Function GetAllUserPermitions(ByVal Initials As String, ByVal PositionCode As String, ByVal GroupCode As String) As DataTable
            Return _DAL.GetAllUserPermitions(Initials, PositionCode, GroupCode)
        End Function

        ''' <summary>
        ''' Only the user's initials are passed, and the Boolean result is returned as the data
        ''' layer gives it.
        ''' </summary>
        Public Function ActivateMenuForUser(ByVal Initials As String) As Boolean
            Return _DAL.ActivateMenuForUser(Initials)
        End Function
    End Class
End Namespace
