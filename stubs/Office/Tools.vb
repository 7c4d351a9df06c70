' Stand-in for the VSTO add-in runtime (Microsoft.Office.Tools and its StartupObjectAttribute),
' which no registry serves: the members that ThisAddIn calls, and the runtime's part of finding,
' loading and unloading an add-in.
Imports System.Reflection

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    ''' <summary>Marks the class that the runtime creates when it loads the add-in.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(ByVal Index As Integer)
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Tools

    Public Class Factory
        Public Function CreateCustomTaskPaneCollection(ByVal HostItem As Object, ByVal Container As Object, ByVal PrimaryCookie As String, ByVal Identifier As String, ByVal ContainerComponent As Object) As CustomTaskPaneCollection
            Return New CustomTaskPaneCollection()
        End Function
    End Class

    ''' <summary>The add-in's task panes; this add-in has none.</summary>
    Public Class CustomTaskPaneCollection
        Implements IDisposable

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public MustInherit Class AddInBase
        Private ReadOnly Services As IServiceProvider

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(ByVal Factory As Factory, ByVal ServiceProvider As IServiceProvider, ByVal PrimaryCookie As String, ByVal Identifier As String)
            Services = ServiceProvider
        End Sub

        ''' <summary>The cached data host; this runtime caches no data.</summary>
        Protected ReadOnly Property DataHost As Object

        Protected Function GetHostItem(Of T)(ByVal Type As Type, ByVal Name As String) As T
            Return Services.GetService(Type)
        End Function

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Friend Sub Load()
            Initialize()
            InitializeDataBindings()
            FinishInitialization()
        End Sub

        Friend Sub Unload()
            OnShutdown()
        End Sub
    End Class

    ''' <summary>The runtime's part: loads the add-in in a DLL into the host's Application.</summary>
    Public NotInheritable Class AddInRuntime
        Public Shared Function Load(ByVal Path As String, ByVal Application As Object) As AddInBase
            Dim startup = Assembly.LoadFrom(Path).GetTypes().First(Function(t) t.IsDefined(GetType(Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute), False))
            Dim addIn As AddInBase = Activator.CreateInstance(startup, New Factory(), New HostServices(Application))
            addIn.Load()
            Return addIn
        End Function

        Public Shared Sub Unload(ByVal AddIn As AddInBase)
            AddIn.Unload()
        End Sub

        ''' <summary>Hands the add-in the host's objects, such as its Application.</summary>
        Private Class HostServices
            Implements IServiceProvider
            Private ReadOnly Application As Object

            Public Sub New(ByVal Application As Object)
                Me.Application = Application
            End Sub

            Public Function GetService(ByVal ServiceType As Type) As Object Implements IServiceProvider.GetService
                Return If(ServiceType.IsInstanceOfType(Application), Application, Nothing)
            End Function
        End Class
    End Class

End Namespace
