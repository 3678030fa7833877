' Stands in for the interface side of the browser engine (mono-webkit) that Mono's WebBrowser loads
' when MONO_BROWSER_ENGINE=webkit: Mono creates Mono.WebKit.WebBrowser and uses it as
' Mono.WebBrowser.IWebBrowser, and the pages as IDocument, IElement and the rest. VB cannot implement
' IWebBrowser (its CreateNewWindow event's delegate returns a value), so Mono gets a proxy that hands
' each call to the member of the same name and parameters on Engine, Document or Element; a member
' they lack throws NotSupportedException, an event they lack is taken and never raised.

<Engine>
Public Class WebBrowser
    Inherits ContextBoundObject
End Class

<AttributeUsage(AttributeTargets.Class)>
Public Class EngineAttribute
    Inherits ProxyAttribute

    Public Overrides Function CreateInstance(serverType As Type) As MarshalByRefObject
        Return CType(Proxy.Wrap(New Engine, serverType), MarshalByRefObject)
    End Function
End Class

Friend Class Proxy
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Private Shared ReadOnly Wrapped As New ConditionalWeakTable(Of Object, Object)
    Private ReadOnly Target As Object

    Private Sub New(target As Object, type As Type)
        MyBase.New(type)
        Me.Target = target
    End Sub

    ' One proxy per object, so that Mono sees the same element twice as the same.
    Friend Shared Function Wrap(target As Object, type As Type) As Object
        Return Wrapped.GetValue(target, Function(t) New Proxy(t, type).GetTransparentProxy())
    End Function

    Public Overrides Function Invoke(msg As IMessage) As IMessage
        Dim construction = TryCast(msg, Activation.IConstructionCallMessage)
        If construction IsNot Nothing Then Return Services.EnterpriseServicesHelper.CreateConstructionReturnMessage(construction, CType(GetTransparentProxy(), MarshalByRefObject))
        Dim c = CType(msg, IMethodCallMessage)
        Dim member = Target.GetType().GetMethod(c.MethodName, CType(c.MethodSignature, Type()))
        If member Is Nothing Then
            If c.MethodName.StartsWith("add_") OrElse c.MethodName.StartsWith("remove_") Then Return New ReturnMessage(Nothing, Nothing, 0, c.LogicalCallContext, c)
            Return New ReturnMessage(New NotSupportedException("mono-webkit stand-in: " & c.MethodBase.DeclaringType.Name & "." & c.MethodName), c)
        End If
        Try
            Dim result = member.Invoke(Target, c.Args.Select(AddressOf Unwrap).ToArray())
            Dim type = CType(c.MethodBase, Reflection.MethodInfo).ReturnType
            If result IsNot Nothing AndAlso type.IsInterface AndAlso type.Assembly Is GetType(IWebBrowser).Assembly Then result = Wrap(result, type)
            Return New ReturnMessage(result, Nothing, 0, c.LogicalCallContext, c)
        Catch ex As Reflection.TargetInvocationException
            Return New ReturnMessage(ex.InnerException, c)
        End Try
    End Function

    ' The object behind a proxy passed back in (e.g. to Equals).
    Private Shared Function Unwrap(arg As Object) As Object
        Dim proxy = If(RemotingServices.IsTransparentProxy(arg), TryCast(RemotingServices.GetRealProxy(arg), Proxy), Nothing)
        Return If(proxy Is Nothing, arg, proxy.Target)
    End Function

    Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return True
    End Function

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName
End Class
