Imports Xunit

''' <summary>
''' Checks the JF_Unity helpers on a shared container and on new Unity containers, using two
''' implementations of an empty interface so a resolve shows which mapping was used.
''' </summary>
Public Class ContainerTests

    Public Interface IGreeter
    End Interface

    Public Class Greeter
        Implements IGreeter
    End Class

    Public Class LoudGreeter
        Implements IGreeter
    End Class

    <Fact>
    Public Sub Container_RegistersAndResolvesTypesAndInstances()
        ' GetUnityContainer returns the same container object on every call.
        Assert.Same(JF_Unity.GetUnityContainer(), JF_Unity.GetUnityContainer())

        Dim container As New Microsoft.Practices.Unity.UnityContainer
        ' With ContainerControlledLifetimeManager the unnamed mapping keeps one Greeter per
        ' container, so both resolves give the same object; the "loud" mapping is reached only by
        ' its name and does not replace the default.
        JF_Unity.RegisterType(Of IGreeter, Greeter)(container, New Microsoft.Practices.Unity.ContainerControlledLifetimeManager)
        JF_Unity.RegisterType(Of IGreeter, LoudGreeter)(container, "loud")
        Dim first = JF_Unity.Resolve(Of IGreeter)(container)
        Assert.IsType(Of Greeter)(first)
        Assert.Same(first, JF_Unity.Resolve(Of IGreeter)(container))
        Assert.IsType(Of LoudGreeter)(JF_Unity.Resolve(Of IGreeter)(container, "loud"))

        JF_Unity.RegisterInstance(Of String)(container, "connection", "Server=db")
        Assert.Equal("Server=db", JF_Unity.Resolve(Of String)(container, "connection"))
        Dim instance As New LoudGreeter
        ' An unnamed instance registered later takes over the default IGreeter mapping.
        JF_Unity.RegisterInstance(Of IGreeter)(container, instance)
        Assert.Same(instance, JF_Unity.Resolve(Of IGreeter)(container))

        ' Without a lifetime manager each resolve builds a new object.
        Dim transient As Microsoft.Practices.Unity.IUnityContainer = New Microsoft.Practices.Unity.UnityContainer
        JF_Unity.RegisterType(Of IGreeter, Greeter)(transient)
        Assert.NotSame(JF_Unity.Resolve(Of IGreeter)(transient), JF_Unity.Resolve(Of IGreeter)(transient))
    End Sub

End Class
