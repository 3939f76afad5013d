' Client proxy for the IService contract: each method passes its code and license arguments
' unchanged to the channel that ClientBase opens and returns the service's CLS_Email_Info reply,
' with no local checks or caching.
Option Strict On
Option Explicit On


Namespace MinetraConfig
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Public Class ServiceClient
    Inherits System.ServiceModel.ClientBase(Of LORVAVEX.MINETRA.CoreFoundation.MinetraConfig.IService)
    Implements LORVAVEX.MINETRA.CoreFoundation.MinetraConfig.IService
    
    Public Function GetEmail(ByVal code As String, ByVal license As String) As LORVAVEX.MINETRA.CoreFoundation.MinetraConfig.CLS_Email_Info Implements LORVAVEX.MINETRA.CoreFoundation.MinetraConfig.IService.GetEmail
        ' Blocks until the service replies; nothing here catches, so channel or service faults
        ' reach the caller.
        Return MyBase.Channel.GetEmail(code, license)
    End Function
    
    Public Function GetEmailAsync(ByVal code As String, ByVal license As String) As System.Threading.Tasks.Task(Of LORVAVEX.MINETRA.CoreFoundation.MinetraConfig.CLS_Email_Info) Implements LORVAVEX.MINETRA.CoreFoundation.MinetraConfig.IService.GetEmailAsync
        ' Returns the channel's task without awaiting it; the caller gets the result only by
        ' awaiting or inspecting that task.
        Return MyBase.Channel.GetEmailAsync(code, license)
    End Function
End Class

End Namespace
