' Stand-in for the hidden strings of ValteRix: the real table is kept from readers and is not
' decoded here. Each call returns only the marker "qz(<id>)" for the id it was given.

''' <summary>
''' Stand-in for the hidden string table: returns a marker naming the id, never the text.
''' </summary>
Friend NotInheritable Class StringDecoder
    Friend Shared Function qz(ByVal id As Integer) As String
        Return "qz(" & id.ToString(Globalization.CultureInfo.InvariantCulture) & ")"
    End Function
End Class
