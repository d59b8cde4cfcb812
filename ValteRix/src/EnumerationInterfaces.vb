''' <summary>
''' Two-level enumeration contract: a non-generic source yields object-typed enumerators, while the
''' generic form adds a typed GetEnumerator whose enumerator shadows CurrentObject with T and also
''' carries Release.
''' </summary>
Friend Interface IEnumerableSource
    Function CreateEnumerator() As IEnumeratorBase
End Interface

Friend Interface IGenericEnumerable(Of T)
    Inherits IEnumerableSource

    Function GetEnumerator() As IGenericEnumerator(Of T)
End Interface

Friend Interface IEnumeratorBase
    Function MoveNext() As Boolean
    Function CurrentObject() As Object
    Sub Reset()
End Interface

Friend Interface IReleasable
    Sub Release()
End Interface

Friend Interface IGenericEnumerator(Of T)
    Inherits IEnumeratorBase, IReleasable

    Shadows Function CurrentObject() As T
End Interface
