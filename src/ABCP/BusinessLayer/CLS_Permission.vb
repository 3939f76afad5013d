' Business-layer front for permission records that forwards lookups and creation to a private
' data-layer instance, which also holds the connection string. Save picks insert or update from
' the Id and reports any failure as a single prefixed exception.
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects

Namespace ABCP.BusinessLayer

    Public Class CLS_Permission
        Private WithEvents _CLS_Permission As New DataLayer.CLS_Permission

        Public Property ConnectionString As String
            Get
                Return _CLS_Permission.ConnectionString
            End Get
            Set(value As String)
                _CLS_Permission.ConnectionString = value
            End Set
        End Property
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_PermissionInfo
            Return _CLS_Permission.GetEntityObject(Id)
        End Function

        ''' <summary>
        ''' Finds a permission by system id and index instead of by row id.
        ''' </summary>
        Public Function GetEntityObject(ByVal SystemId As Integer, ByVal Index As Integer) As CLS_PermissionInfo
            Return _CLS_Permission.GetEntityObject(SystemId, Index)
        End Function

        ''' <summary>
        ''' Returns the data layer's result: from Insert when Id is 0, otherwise from Update. A null
        ''' argument and any data-layer error both surface as one plain Exception whose text begins
        ''' with the saving-error prefix.
        ''' </summary>
        Public Function Save(ByVal PermissionInfo As CLS_PermissionInfo) As Integer
            Try
                If Not (PermissionInfo Is Nothing) Then
                    If (PermissionInfo.Id = 0) Then 'INSERT
                        Return _CLS_Permission.Insert(PermissionInfo)
                    Else ' UPDATE
                        Return _CLS_Permission.Update(PermissionInfo)
                    End If
                Else
                    Throw New Exception("El objeto que desea validar no puede ser nulo.")
                End If
            Catch ex As Exception
                Dim strMessage As String = String.Format("Error guardando un objeto permiso en la BD: {0}.", ex.Message)
                Console.WriteLine(strMessage)
                Throw New Exception(strMessage)
            End Try
        End Function

        ''' <summary>
        ''' Builds the permission from its separate parts in the data layer instead of from a
        ''' CLS_PermissionInfo. Its result is returned unchanged.
        ''' </summary>
        Public Function CreateSystemPermission(ByVal SystemId As Integer,
                                               ByVal Index As Integer,
                                               ByVal Description As String,
                                               ByVal UserDefault As Boolean) As Integer
            Return _CLS_Permission.CreateSystemPermission(SystemId, Index, Description, UserDefault)
        End Function
    End Class


End Namespace
