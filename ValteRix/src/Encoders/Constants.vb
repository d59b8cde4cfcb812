Namespace Encoders
''' <summary>Values shared by the encoders.</summary>
Friend NotInheritable Class Constants
    ''' <summary>The RFC 4648 Base32 alphabet.</summary>
    Public Const Alphabet As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567"
End Class
End Namespace
