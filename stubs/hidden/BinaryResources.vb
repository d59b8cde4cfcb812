' Stand-in for the hidden binary resources of ValteRix (the keys of the keyless hashes): the
' real blobs are kept from readers and are not decoded here. Each blob is an empty key.

''' <summary>
''' Stand-in for the hidden key blobs: each is an empty array.
''' </summary>
Friend NotInheritable Class BinaryResources
    Friend Shared ReadOnly Property FirstBlob As Byte()
        Get
            Return New Byte() {}
        End Get
    End Property
    Friend Shared ReadOnly Property SecondBlob As Byte()
        Get
            Return New Byte() {}
        End Get
    End Property
    Friend Shared ReadOnly Property ThirdBlob As Byte()
        Get
            Return New Byte() {}
        End Get
    End Property
    Friend Shared ReadOnly Property FourthBlob As Byte()
        Get
            Return New Byte() {}
        End Get
    End Property
End Class
