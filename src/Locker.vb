''' <summary>
''' Acts as a locking object for multithreaded operations.
''' </summary>
''' <remarks></remarks>
Public Class Locker

    ''' <summary>
    ''' Calls Monitor.Exit once per element, so it must run on the thread that took the locks and be
    ''' given only the list TryLock returned. An object that is not held makes Monitor.Exit throw
    ''' SynchronizationLockException.
    ''' </summary>
    Public Shared Sub ReleaseLock(ByVal objects As System.Collections.IEnumerable)

        If objects Is Nothing = True Then Return

        'Cast each object to a SyncLock object
        For Each obj As Object In objects
            'Release the lock for the object
            Threading.Monitor.Exit(obj)
        Next

    End Sub

    ''' <summary>
    ''' Attempts to obtain a lock against all provided objects.  
    ''' Returns a list of objects that were locked.
    ''' </summary>
    ''' <param name="objects"></param>
    ''' <param name="timeoutMilliseconds"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TryLock(Of T)(ByVal objects As IEnumerable(Of T), _
                                         ByVal timeoutMilliseconds As Integer _
                                        ) As List(Of T)

        If objects Is Nothing Then Throw New ArgumentNullException("objects")

        Dim lockedObjects As New List(Of T)

        'Attempt to lock each object, adding it to the list 
        'on success
        For Each OBJ As T In objects
            ' Objects that time out are skipped, so the result can be partial. The timeout applies
            ' to each object in turn.
            If Threading.Monitor.TryEnter(OBJ, timeoutMilliseconds) = True _
                Then lockedObjects.Add(OBJ)
        Next

        Return lockedObjects

    End Function

    ''' <summary>
    ''' Attempts to obtain a lock against all provided objects.  
    ''' Returns a list of objects that were locked.
    ''' </summary>
    ''' <param name="objects"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TryLock(Of T)(ByVal objects As IEnumerable(Of T) _
                                        ) As List(Of T)

        ' A timeout of 0 tries each lock without waiting.
        Return TryLock(objects, 0)

    End Function

End Class
