' Business-layer facade for module variables that forwards insert, update, delete, search and
' help-table lookups to a data-access object built in the constructor. The connection string is
' stored here and also pushed to that object, and each operation returns the data layer's result
' unchanged.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer

Namespace Estuder.BusinessLayer
    Public Class CLS_ModuleVariablesBAL
        Dim _DAL As CLS_ModuleVariablesDAL
        ''' <summary>
        ''' Local copy returned by the getter, so reading the property does not query the
        ''' data-access object.
        ''' </summary>
        Private _ConnectionString As String
        Public Property ConnectionString() As String
            Get
                Return _ConnectionString
            End Get
            Set(ByVal value As String)
                _ConnectionString = value
                ' The constructor always creates the data-access object, so this check only
                ' matters if the setter runs before construction finishes.
                If _DAL IsNot Nothing Then
                    _DAL.ConnectionString = _ConnectionString
                End If
            End Set
        End Property

        ''' <summary>
        ''' The data-access object is created here with no connection string, and it receives one
        ''' only when the ConnectionString setter is called.
        ''' </summary>
        Public Sub New()
            _DAL = New CLS_ModuleVariablesDAL
        End Sub

        Public Function Insert(ByVal ModuleVariablesInfo As CLS_ModuleVariablesInfo) As Integer
            Return _DAL.Insert(ModuleVariablesInfo)
        End Function

        Public Function Update(ByVal ModuleVariablesInfo As CLS_ModuleVariablesInfo) As Integer
            Return _DAL.Update(ModuleVariablesInfo)
        End Function

        Public Function Delete(ByVal ModuleVariablesInfo As CLS_ModuleVariablesInfo) As Integer
            Return _DAL.Delete(ModuleVariablesInfo)
        End Function

        Public Function findBy(ByVal Var As CLS_ModuleVariablesInfo) As CLS_ModuleVariablesInfo()
            Return _DAL.findBy(Var)
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return _DAL.GetSimpleHelpTable()
        End Function

        ''' <summary>
        ''' Same help table as the parameterless overload, with OptionType passed through to the
        ''' data layer to narrow the result.
        ''' </summary>
        Public Function GetSimpleHelpTable(ByVal OptionType As String) As DataTable
            Return _DAL.GetSimpleHelpTable(OptionType)
        End Function

    End Class
End Namespace
