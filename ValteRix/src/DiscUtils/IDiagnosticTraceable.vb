Imports System.IO

Namespace DiscUtils

''' <summary>
''' A structure that writes a readable dump of itself.
''' </summary>
Public Interface IDiagnosticTraceable
    Sub Dump(writer As TextWriter, indent As String)
End Interface

End Namespace
