Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Configuration
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher

''' <summary>
''' The operations send their typed faults with a number as fault code (New FaultCode(4545)).
''' Mono's SOAP writer takes only an XML name as a fault code and would drop such a fault, so this
''' behaviour, named in Web.config, sends the same fault (reason, ABCSISFault detail and the
''' operation's fault action) with the code written as "_4545".
''' </summary>
Public Class CodigoFalla
    Inherits BehaviorExtensionElement
    Implements IServiceBehavior, IErrorHandler

    Public Overrides ReadOnly Property BehaviorType() As Type
        Get
            Return GetType(CodigoFalla)
        End Get
    End Property

    Protected Overrides Function CreateBehavior() As Object
        Return New CodigoFalla
    End Function

    Public Sub ApplyDispatchBehavior(ByVal description As ServiceDescription, ByVal host As ServiceHostBase) Implements IServiceBehavior.ApplyDispatchBehavior
        For Each canal As ChannelDispatcher In host.ChannelDispatchers
            canal.ErrorHandlers.Add(Me)
        Next
    End Sub

    Public Sub AddBindingParameters(ByVal description As ServiceDescription, ByVal host As ServiceHostBase, ByVal endpoints As ObjectModel.Collection(Of ServiceEndpoint), ByVal parameters As BindingParameterCollection) Implements IServiceBehavior.AddBindingParameters
    End Sub

    Public Sub Validate(ByVal description As ServiceDescription, ByVal host As ServiceHostBase) Implements IServiceBehavior.Validate
    End Sub

    Public Sub ProvideFault(ByVal [error] As Exception, ByVal version As MessageVersion, ByRef fault As Message) Implements IErrorHandler.ProvideFault
        Dim falla As FaultException(Of ABCSISFault) = TryCast([error], FaultException(Of ABCSISFault))
        If falla Is Nothing OrElse Not Char.IsDigit(falla.Code.Name(0)) Then Return
        Dim accion As String = OperationContext.Current.IncomingMessageHeaders.Action
        For Each operacion As DispatchOperation In OperationContext.Current.EndpointDispatcher.DispatchRuntime.Operations
            If operacion.Action = accion Then
                For Each contrato As FaultContractInfo In operacion.FaultContractInfos
                    If contrato.Detail Is GetType(ABCSISFault) Then
                        fault = Message.CreateMessage(version, MessageFault.CreateFault(New FaultCode("_" & falla.Code.Name), falla.Reason, falla.Detail), contrato.Action)
                    End If
                Next
            End If
        Next
    End Sub

    Public Function HandleError(ByVal [error] As Exception) As Boolean Implements IErrorHandler.HandleError
        Return False
    End Function
End Class
