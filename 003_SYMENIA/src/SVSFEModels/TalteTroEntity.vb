' Wraps an entity's RWLock in disposable objects, so a Using block takes a read or write lock on
' entry and releases it on Dispose. The single-entity classes lock either a given entity or one
' looked up by key through SYMENIADataSource.entityFromKey, and they expose it in the public
' entity field. The generic versions keep the concrete type, while the Base versions hold
' EntityBase. The multi-entity classes lock every entity in every passed collection and later
' release them in the same enumeration order.
Imports SYMENIA.SYMENIAEntities

Namespace SVSFEModels

    Public Class EntityReadLock(Of E As EntityBase)
        Implements IDisposable

        Public entity As E
        ''' <summary>
        ''' When the entity is Nothing, the null-conditional call skips locking, and Dispose skips
        ''' the release in the same way, so entry and exit stay balanced.
        ''' </summary>
        Public Sub New(entityToLock As E)
            entity = entityToLock
            entity?.RWLock.EnterReadLock()
        End Sub
        ''' <summary>
        ''' Looks the entity up by key first. If entityFromKey yields Nothing, no lock is taken and
        ''' entity stays Nothing, so callers should check it inside the Using block.
        ''' </summary>
        Public Sub New(dataSource As SYMENIADataSource, entityKey As Integer)
            entity = dataSource.entityFromKey(entityKey)
            entity?.RWLock.EnterReadLock()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            entity?.RWLock.ExitReadLock()
        End Sub
    End Class
    Public Class EntityReadLockBase
        Implements IDisposable

        Public entity As EntityBase
        Public Sub New(entityToLock As EntityBase)
            entity = entityToLock
            entity.RWLock.EnterReadLock()
        End Sub
        Public Sub New(dataSource As SYMENIADataSource, entityKey As Integer)
            entity = dataSource.entityFromKey(entityKey)
            entity?.RWLock.EnterReadLock()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            entity?.RWLock.ExitReadLock()
        End Sub
    End Class

    ''' <summary>
    ''' Follows the same pattern as the read wrapper but takes the write lock instead. Dispose must
    ''' run exactly once per construction, because each call exits the lock once.
    ''' </summary>
    Public Class EntityWriteLock(Of E As EntityBase)
        Implements IDisposable

        Public entity As E
        Public Sub New(entityToLock As E)
            entity = entityToLock
            entity?.RWLock.EnterWriteLock()
        End Sub
        Public Sub New(dataSource As SYMENIADataSource, entityKey As Integer)
            entity = dataSource.entityFromKey(entityKey)
            entity?.RWLock.EnterWriteLock()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            entity?.RWLock.ExitWriteLock()
        End Sub
    End Class
    Public Class EntityWriteLockBase
        Implements IDisposable

        Public entity As EntityBase
        Public Sub New(entityToLock As EntityBase)
            entity = entityToLock
            entity?.RWLock.EnterWriteLock()
        End Sub
        Public Sub New(dataSource As SYMENIADataSource, entityKey As Integer)
            entity = dataSource.entityFromKey(entityKey)
            entity?.RWLock.EnterWriteLock()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            entity?.RWLock.ExitWriteLock()
        End Sub
    End Class

    Public Class EntityMultiReadLockBase
        Implements IDisposable

        Public entities As IEnumerable(Of EntityBase)()
        ''' <summary>
        ''' Locks are entered collection by collection and item by item. Dispose walks the same
        ''' collections again, so they must yield the same entities on the second enumeration, or
        ''' the exits will not match the entries.
        ''' </summary>
        Public Sub New(ParamArray entities As IEnumerable(Of EntityBase)())
            Me.entities = entities
            For Each eCol As IEnumerable(Of EntityBase) In entities
                For Each e As EntityBase In eCol
                    e.RWLock.EnterReadLock()
                Next
            Next
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each eCol As IEnumerable(Of EntityBase) In entities
                For Each e As EntityBase In eCol
                    e.RWLock.ExitReadLock()
                Next
            Next
        End Sub
    End Class
    Public Class EntityMultiWriteLockBase
        Implements IDisposable

        Public entities As IEnumerable(Of EntityBase)()
        Public Sub New(ParamArray entities As IEnumerable(Of EntityBase)())
            Me.entities = entities
            For Each eCol As IEnumerable(Of EntityBase) In entities
                For Each e As EntityBase In eCol
                    e.RWLock.EnterWriteLock()
                Next
            Next
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each eCol As IEnumerable(Of EntityBase) In entities
                For Each e As EntityBase In eCol
                    e.RWLock.ExitWriteLock()
                Next
            Next
        End Sub
    End Class
End Namespace
