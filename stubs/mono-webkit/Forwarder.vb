Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services

''' <summary>
''' Stands for an object of the given interfaces of Mono.WebBrowser: each call goes to the target's
''' public member of the same name and signature; a member the target lacks does nothing and
''' returns Nothing, False or 0. Visual Basic cannot implement IWebBrowser in a class, as its
''' CreateNewWindow event has a delegate type that returns a value.
''' </summary>
Public Class Forwarder
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Private ReadOnly m_oTarget As Object
    Private ReadOnly m_aInterfaces() As Type

    Public Sub New(ByVal oTarget As Object, ByVal oServerType As Type, ByVal ParamArray aInterfaces() As Type)
        MyBase.New(oServerType)
        m_oTarget = oTarget
        m_aInterfaces = aInterfaces
    End Sub

    Public Shared Function Create(ByVal oTarget As Object, ByVal ParamArray aInterfaces() As Type) As Object
        Return New Forwarder(oTarget, GetType(MarshalByRefObject), aInterfaces).GetTransparentProxy()
    End Function

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    Public Function CanCastTo(ByVal fromType As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return Array.Exists(m_aInterfaces, Function(t) fromType.IsAssignableFrom(t))
    End Function

    Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
        If TypeOf msg Is IConstructionCallMessage Then
            Return EnterpriseServicesHelper.CreateConstructionReturnMessage(DirectCast(msg, IConstructionCallMessage), DirectCast(GetTransparentProxy(), MarshalByRefObject))
        End If

        Dim oCall As IMethodCallMessage = DirectCast(msg, IMethodCallMessage)
        Dim oMethod As MethodInfo = m_oTarget.GetType().GetMethod(oCall.MethodName, DirectCast(oCall.MethodSignature, Type()))
        Dim oResult As Object = Nothing
        If oMethod IsNot Nothing Then
            oResult = oMethod.Invoke(m_oTarget, oCall.Args)
        Else
            Dim oType As Type = DirectCast(oCall.MethodBase, MethodInfo).ReturnType
            If oType.IsValueType AndAlso oType IsNot GetType(Void) Then oResult = Activator.CreateInstance(oType)
        End If
        Return New ReturnMessage(oResult, Nothing, 0, oCall.LogicalCallContext, oCall)
    End Function

End Class
