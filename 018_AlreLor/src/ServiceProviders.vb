Imports System.Collections.Concurrent

Public Class ServiceProviders
    ''' <summary>
    ''' Single shared registry instance for the process; the property is writable, so callers can
    ''' swap in a different registry.
    ''' </summary>
    Public Shared Property Instance As ServiceProviders = New ServiceProviders

    ''' <summary>
    ''' Keys are the generic type argument used at registration, not the runtime type of the object,
    ''' so SetProvider(Of IX)(new X) is found only by asking for IX; the first list element is what
    ''' the getters return.
    ''' </summary>
    Private Providers As New ConcurrentDictionary(Of Type, List(Of Object))
    Dim lock_Providers As New Object
    ''' <summary>
    ''' Separate lock objects: the parameterless AddProvider and GetOrCreateDefault each take their
    ''' own lock and then the inner AddProvider takes lock_Providers, always in that order.
    ''' </summary>
    Dim lock_AddProviderWithDefault As New Object
    Dim lock_GetOrCreateDefault As New Object

    ''' <summary>
    ''' Sets or Replaces a provider
    ''' </summary>
    ''' <typeparam name="Tprovider"></typeparam>
    ''' <param name="providerObject">Instance of the object to be initiated</param>
    Public Sub SetProvider(Of Tprovider)(providerObject As Tprovider)
        ' The existing list object is reused but cleared, so afterwards it holds exactly this one
        ' provider.
        SyncLock lock_Providers
            Dim oProviderList As List(Of Object)
            If Not Providers.TryGetValue(GetType(Tprovider), oProviderList) Then
                oProviderList = New List(Of Object)
                ' Every insert into Providers happens under lock_Providers, so the key found
                ' absent above is still absent here.
                Providers.TryAdd(GetType(Tprovider), oProviderList)
            Else
                oProviderList.Clear()
            End If
            oProviderList.Add(providerObject)
        End SyncLock
    End Sub

    Public Sub AddProvider(Of Tprovider)(providerObject As Tprovider, Optional bCheckIfExists As Boolean = True)
        SyncLock lock_Providers
            ' ContainsKey tests the key only, so a type whose empty list was created by
            ' GetProvidersList already counts as present; with bCheckIfExists False, further
            ' instances are appended and GetProvider keeps returning the first.
            If (bCheckIfExists) Then
                If (Providers.ContainsKey(GetType(Tprovider))) Then
                    Throw New ArgumentException("There is already a service provider of type " + GetType(Tprovider).Name)
                End If
            End If

            Dim oProviderList As List(Of Object)
            If Not Providers.TryGetValue(GetType(Tprovider), oProviderList) Then
                oProviderList = New List(Of Object)
                Providers.TryAdd(GetType(Tprovider), oProviderList)
            End If
            oProviderList.Add(providerObject)
        End SyncLock
    End Sub

    Public Sub AddProvider(Of Tprovider As New)(Optional bCheckIfExists As Boolean = True)
        SyncLock lock_AddProviderWithDefault
            If (bCheckIfExists) Then
                If (Providers.ContainsKey(GetType(Tprovider))) Then
                    Throw New ArgumentException("There is already a service provider of type " + GetType(Tprovider).Name)
                End If
            End If
            ' The instance is built only after the check passes; the inner call repeats the check
            ' under lock_Providers.
            AddProvider(Of Tprovider)(New Tprovider(), bCheckIfExists)
        End SyncLock
    End Sub

    Public Function GetProvider(Of Tprovider)() As Tprovider
        Try
            ' A missing key, an empty list or a failed cast each throw, and all are rewrapped as
            ' IndexOutOfRangeException with the original as the inner exception.
            Return DirectCast(Providers(GetType(Tprovider))(0), Tprovider)
        Catch ex As Exception
            Throw New IndexOutOfRangeException(String.Format("Cent find service provider {0} ({1})", GetType(Tprovider).Name.ToUpper(), GetType(Tprovider).FullName), ex)
        End Try
    End Function

    Public Function GetProviderOrNull(Of Tprovider)() As Tprovider
        Dim providerList As List(Of Object) = Nothing
        ' Returns Nothing for a missing key or an empty list; for a value type this is its default
        ' value.
        If Providers.TryGetValue(GetType(Tprovider), providerList) AndAlso providerList.Count > 0 Then
            Return DirectCast(providerList.Item(0), Tprovider)
        End If

        Return Nothing
    End Function

    Public Function GetOrCreateDefault(Of Tprovider, TdefaultProviderType As New)() As Tprovider
        SyncLock lock_GetOrCreateDefault
            If Not Providers.ContainsKey(GetType(Tprovider)) Then
                ' The new object is cast through Object, so a TdefaultProviderType that is not a
                ' Tprovider throws InvalidCastException; e.g. GetOrCreateDefault(Of IX, X)
                ' registers an X under IX on the first call only.
                AddProvider(Of Tprovider)(DirectCast(CObj(New TdefaultProviderType()), Tprovider))
            End If
        End SyncLock
        ' Read outside the lock; if the key holds an empty list, this throws.
        Return GetProvider(Of Tprovider)()
    End Function

    Public Function GetProvidersList(Of Tprovider)() As IList(Of Tprovider)
        SyncLock lock_Providers
            Dim oProviderList As List(Of Object)
            ' Asking for a type that has no entry registers an empty list for it as a side effect.
            If Not Providers.TryGetValue(GetType(Tprovider), oProviderList) Then
                oProviderList = New List(Of Object)
                Providers.TryAdd(GetType(Tprovider), oProviderList)
            End If

            ' Returns a new list, so changing it does not alter the registry.
            Return oProviderList.Cast(Of Tprovider)().ToList()
        End SyncLock
    End Function
End Class
