' Passes license records from callers to one shared data-layer object, and each method returns
' that object's result unchanged.
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.DataLayer

Namespace Chk_Net.BusinessLayer
Public Class CLS_LocalLicense

#Region " Variables Locales "

    Private mobjCLS_LocalLicense As New DataLayer.CLS_LocalLicense

#End Region

    Public Function GetEntityObject() As CLS_LocalLicenseInfo
        Return mobjCLS_LocalLicense.GetEntityObject()
    End Function

    Public Function Save(ByVal LocalLicenseInfo As CLS_LocalLicenseInfo) As Integer
        ' When the argument is Nothing, the data layer is never called and the function returns
        ' the Integer default, 0.
        If Not LocalLicenseInfo Is Nothing Then
            Return mobjCLS_LocalLicense.Save(LocalLicenseInfo)
        End If
    End Function

    Public Function SaveDbMinetraLocal(ByVal LicenseInfo As CLS_LicenseInfo) As Integer
        Return mobjCLS_LocalLicense.SaveDbMinetraLocal(LicenseInfo)
    End Function

End Class
End Namespace
