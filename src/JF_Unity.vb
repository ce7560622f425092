' Wraps one shared Unity container for the whole program, together with typed extension helpers
' for resolving, registering types and registering instances. GetUnityContainer creates the
' container on its first call. Every later call returns that same instance, so all registrations
' and lookups made through this module share it.
Imports Microsoft.Practices.Unity

Public Module JF_Unity
    ''' <summary>
    ''' Stays Nothing until GetUnityContainer first runs.
    ''' </summary>
    Private GlobalUnityContainerInstance As UnityContainer

    Public Function GetUnityContainer() As Microsoft.Practices.Unity.UnityContainer
        If GlobalUnityContainerInstance Is Nothing Then
            GlobalUnityContainerInstance = New UnityContainer
        End If
        Return GlobalUnityContainerInstance
    End Function
#Region "Resolve TypeOf Parameter"
    ''' <summary>
    ''' This overload applies to the interface. The next one applies to the concrete container,
    ''' which callers holding a UnityContainer reach directly. Both return Nothing, the default of
    ''' T, when Unity yields Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function Resolve(Of T)(unityContainer As Microsoft.Practices.Unity.IUnityContainer, Optional name As String = Nothing) As T
        Dim Instance As Object = unityContainer.Resolve(GetType(T), name)
        If Instance IsNot Nothing Then
            Return DirectCast(Instance, T)
        End If
        Return Nothing
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function Resolve(Of T)(unityContainer As UnityContainer, Optional name As String = Nothing) As T
        Dim Instance As Object = unityContainer.Resolve(GetType(T), name)
        If Instance IsNot Nothing Then
            Return DirectCast(Instance, T)
        End If
        Return Nothing
    End Function
#End Region

#Region "Register Type of Parameters"
    ''' <summary>
    ''' Registers a mapping with no name, using the lifetime manager the caller supplies.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function RegisterType(Of TFrom, TTo As TFrom)(unityContainer As Microsoft.Practices.Unity.IUnityContainer, lifetimeManager As Microsoft.Practices.Unity.LifetimeManager) As Microsoft.Practices.Unity.IUnityContainer
        Return unityContainer.RegisterType(GetType(TFrom), GetType(TTo), Nothing, lifetimeManager)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function RegisterType(Of TInterface, TClass)(unityContainer As IUnityContainer, name As String) As IUnityContainer
        Return unityContainer.RegisterType(GetType(TInterface), GetType(TClass), name)
    End Function
    <Runtime.CompilerServices.Extension>
    Public Function RegisterType(Of TInterface, TClass)(unityContainer As IUnityContainer) As IUnityContainer
        Return unityContainer.RegisterType(GetType(TInterface), GetType(TClass), Nothing, Nothing)
    End Function
#End Region

#Region "Register Instance - Muss verwendet werden, wenn eine Instanz registriert werden soll"
    ''' <summary>
    ''' A named instance is held with a ContainerControlledLifetimeManager, so resolving that type
    ''' and name returns this same object. Registering the same type and name again replaces it.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function RegisterInstance(Of TInterface)(unityContainer As IUnityContainer, name As String, instance As TInterface) As IUnityContainer
        Return unityContainer.RegisterInstance(GetType(TInterface), name, instance, New ContainerControlledLifetimeManager)
    End Function
    <Runtime.CompilerServices.Extension()>
    Public Function RegisterInstance(Of TInterface)(unityContainer As IUnityContainer, instance As TInterface) As IUnityContainer
        ' The unnamed registration passes no lifetime manager and relies on Unity's default for
        ' RegisterInstance.
        Return unityContainer.RegisterInstance(GetType(TInterface), instance:=instance)
    End Function
#End Region

End Module
