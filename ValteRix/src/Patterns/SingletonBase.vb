' Gives each closed type T one lazily created instance, built on first Instance access through
' Activator, which may call a non-public parameterless constructor.
Namespace Patterns
''' <summary>
''' Базовая абстрактная реализация паттерна Одиночка
''' </summary>
Public MustInherit Class SingletonBase(Of T As Class)
#Region "Fields"
    Private Shared ReadOnly _singletonInstance As Lazy(Of T) = New Lazy(Of T)(Function() CreateInstance())
#End Region
#Region "Public Properties"
    Public Shared ReadOnly Property Instance As T
        Get
            Return _singletonInstance.Value
        End Get
    End Property
#End Region
#Region "Private Methods"
    Private Shared Function CreateInstance() As T
        Return TryCast(Activator.CreateInstance(GetType(T), True), T)
    End Function
#End Region
End Class
End Namespace
