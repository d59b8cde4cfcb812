' Stand-in for the hidden operating system names of ValteRix: the real names are kept from
' readers and are not decoded here. Each member returns only its own name as a marker.

''' <summary>
''' Stand-in for the hidden OS name table: each member returns its own name.
''' </summary>
Friend NotInheritable Class OsNameTable
    Friend Shared Function gw() As String
        Return "gw"
    End Function
    Friend Shared Function gx() As String
        Return "gx"
    End Function
    Friend Shared Function gy() As String
        Return "gy"
    End Function
    Friend Shared Function gz() As String
        Return "gz"
    End Function
    Friend Shared Function ha() As String
        Return "ha"
    End Function
    Friend Shared Function hb() As String
        Return "hb"
    End Function
    Friend Shared Function hc() As String
        Return "hc"
    End Function
    Friend Shared Function hd() As String
        Return "hd"
    End Function
    Friend Shared Function he() As String
        Return "he"
    End Function
End Class
