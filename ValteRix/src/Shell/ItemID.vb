' Holds one raw shell item identifier without its two-byte size prefix; the first data byte gives
' its type.
Namespace Shell
Public Class ItemID
    Public Property Data As Byte()

    Public ReadOnly Property Type As ItemIDType
        Get
            If (Data IsNot Nothing AndAlso Data.Length > 0) Then
                Return CType(Data(0), ItemIDType)
            Else
                Return ItemIDType.Unknown
            End If
        End Get
    End Property

    Public ReadOnly Property Length As UInt16
        Get
            ' Adds back the prefix, so 20 data bytes report a length of 22.
            Return CType(Data?.Length + 2, UInt16)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Type: 0x{0:X2} Length: {1}", CInt(Type), Length)
    End Function
End Class
End Namespace
