' Base class that runs a subclass's DoTask on a thread created in the constructor, so each
' instance can be started only once. Start starts that thread, and Stop and Kill both abort it.
' IsCompleted becomes True only when DoTask returns normally; it stays False after an exception or
' an abort.
Namespace RenraRia.Threading

    Public MustInherit Class ThreadWrapperBase
        Protected Thread As System.Threading.Thread

        Public Sub New()
            Thread = New System.Threading.Thread(AddressOf StartTask)
        End Sub

        Public Overridable Sub Start()
            Thread.Start()
        End Sub

        Public Overridable Sub [Stop]()
            Thread.Abort()
        End Sub

        Public Overridable Sub Kill()
            Thread.Abort()
        End Sub

        Protected _IsCompleted As Boolean
        Public ReadOnly Property IsCompleted() As Boolean
            Get
                Return _IsCompleted
            End Get
        End Property

        Protected MustOverride Sub DoTask()
        Protected Overridable Sub StartTask()
            _IsCompleted = False
            DoTask()
            _IsCompleted = True
        End Sub

    End Class
End Namespace
