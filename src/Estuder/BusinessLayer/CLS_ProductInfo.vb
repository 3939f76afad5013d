' Saves the single product-info record and reports the saved version to a license service. An Id
' of 0 selects insert, and any other Id selects update. Failures from the license call are
' swallowed, while any other failure is logged to the console and rethrown with a prefix.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer

Namespace Estuder.BusinessLayer
   Public Class CLS_ProductInfo
      Public Const EstuderExeFile As String = "Estuder.exe"

      Dim _DAL As New DataLayer.CLS_ProductInfo

      Public Overloads Property ConnectionString() As String
         Get
            Return _DAL.ConnectionString
         End Get
         Set(ByVal value As String)
            _DAL.ConnectionString = value
         End Set
      End Property

      Public Function GetEntityObject() As EntityObjects.CLS_ProductInfo
         Return _DAL.GetEntityObject()
      End Function

      Public Overloads Function Save(ByVal ProductInfo As EntityObjects.CLS_ProductInfo) As Integer
         Try
            Dim ReturnValue As Integer = 0
            If ProductInfo IsNot Nothing Then
               ' For example, an entity with Id 0 is inserted, and one with Id 12 updates the
               ' existing row.
               If ProductInfo.Id = 0 Then
                  ReturnValue = _DAL.Insert(ProductInfo)
               Else
                  ReturnValue = _DAL.Update(ProductInfo)
               End If

               ' Wrapped separately, so a non-numeric CONFIG.ProjectCode (failing CInt) or an
               ' unreachable service never turns a completed save into an error.
               Try
                  Dim lic As New CLS_LicenseServiceProxy
                  lic.LicenseServiceActive()
                  lic.UpdateProjectVersion(CInt(CONFIG.ProjectCode), ProductInfo.EstuderVersion)
               Catch
               End Try

               Return ReturnValue
            Else
               ' Raised inside the outer Try, so a Nothing argument reaches the caller as
               ' "Administrador Minetra: El argumento es invalido."
               Throw New Exception("El argumento es invalido.")
            End If
         Catch ex As Exception
            Dim msg As String
            msg = String.Format("Administrador Minetra: {0}", ex.Message)
            Console.WriteLine(msg)
            Throw New Exception(msg)
         End Try
      End Function

      Public Overloads Function Save() As Integer
         Try
            ' Loads the stored record, stamps this fixed version onto it and saves it through the
            ' overload above. Any exception is turned into -1.
            Dim NewVersion As String = "5.1.0.37"
            Dim item = _DAL.GetEntityObject()
            If Not String.IsNullOrEmpty(NewVersion) Then
               item.EstuderVersion = NewVersion
               Me.Save(item)
            End If
            ' Returns the loaded entity's Id, not the value that Save(item) returned.
            Return item.Id
         Catch
            Return -1
         End Try
      End Function
   End Class
End Namespace
