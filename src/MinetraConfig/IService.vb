Namespace MinetraConfig
    ''' <summary>
    ''' Contract of the configuration service. GetEmailAsync is the task form of GetEmail: both are the
    ''' one operation GetEmail on the wire. The caller's .config names the endpoint with
    ''' contract="MinetraConfig.IService".
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="MinetraConfig.IService")>
    Public Interface IService

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/GetEmail", ReplyAction:="http://tempuri.org/IService/GetEmailResponse")>
        Function GetEmail(ByVal code As String, ByVal license As String) As CLS_Email_Info

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService/GetEmail", ReplyAction:="http://tempuri.org/IService/GetEmailResponse"),
         CLS_TaskOperationBehavior()>
        Function GetEmailAsync(ByVal code As String, ByVal license As String) As System.Threading.Tasks.Task(Of CLS_Email_Info)

    End Interface

    ''' <summary>
    ''' Mono's WCF has no task-based operations: it keeps GetEmailAsync as an operation of its own and
    ''' cannot read a Task from the reply. There this gives GetEmailAsync a formatter that writes the
    ''' request and reads the reply with GetEmail's formatter and hands the settings back as a completed
    ''' task (the call itself blocks). .NET merges the two into the operation GetEmail, and then this
    ''' does nothing.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Method)>
    Friend Class CLS_TaskOperationBehavior
        Inherits Attribute
        Implements System.ServiceModel.Description.IOperationBehavior

        Public Sub ApplyClientBehavior(ByVal operationDescription As System.ServiceModel.Description.OperationDescription, ByVal clientOperation As System.ServiceModel.Dispatcher.ClientOperation) Implements System.ServiceModel.Description.IOperationBehavior.ApplyClientBehavior
            If clientOperation.Name = "GetEmailAsync" Then
                clientOperation.Formatter = New TaskFormatter With {.GetEmailOperation = clientOperation.Parent.Operations("GetEmail")}
            End If
        End Sub

        Public Sub AddBindingParameters(ByVal operationDescription As System.ServiceModel.Description.OperationDescription, ByVal bindingParameters As System.ServiceModel.Channels.BindingParameterCollection) Implements System.ServiceModel.Description.IOperationBehavior.AddBindingParameters
        End Sub

        Public Sub ApplyDispatchBehavior(ByVal operationDescription As System.ServiceModel.Description.OperationDescription, ByVal dispatchOperation As System.ServiceModel.Dispatcher.DispatchOperation) Implements System.ServiceModel.Description.IOperationBehavior.ApplyDispatchBehavior
        End Sub

        Public Sub Validate(ByVal operationDescription As System.ServiceModel.Description.OperationDescription) Implements System.ServiceModel.Description.IOperationBehavior.Validate
        End Sub

        Private Class TaskFormatter
            Implements System.ServiceModel.Dispatcher.IClientMessageFormatter

            Public GetEmailOperation As System.ServiceModel.Dispatcher.ClientOperation

            Public Function SerializeRequest(ByVal messageVersion As System.ServiceModel.Channels.MessageVersion, ByVal parameters() As Object) As System.ServiceModel.Channels.Message Implements System.ServiceModel.Dispatcher.IClientMessageFormatter.SerializeRequest
                Return GetEmailOperation.Formatter.SerializeRequest(messageVersion, parameters)
            End Function

            Public Function DeserializeReply(ByVal message As System.ServiceModel.Channels.Message, ByVal parameters() As Object) As Object Implements System.ServiceModel.Dispatcher.IClientMessageFormatter.DeserializeReply
                Return System.Threading.Tasks.Task.FromResult(CType(GetEmailOperation.Formatter.DeserializeReply(message, parameters), CLS_Email_Info))
            End Function
        End Class
    End Class
End Namespace
