''' <summary>
''' 单例(类型本身继承)
''' </summary>
Public MustInherit Class SingletonObject(Of T As {New, SingletonObject(Of T)})
    Public Shared ReadOnly Property Instance As T
        Get
            ' Delegates to SingletonOtherObject(Of T), so both access paths share one instance per
            ' T.
            Return SingletonOtherObject(Of T).Instance
        End Get
    End Property
End Class

''' <summary>
''' 单例(任意类型)
''' </summary>
Public NotInheritable Class SingletonOtherObject(Of T As New)
    ''' <summary>
    ''' Created when the generic type is first initialized; the CLR runs that initializer once for
    ''' each T.
    ''' </summary>
    Public Shared ReadOnly Property Instance As New T
End Class
