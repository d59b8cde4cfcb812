Namespace Attributes
    ''' <summary>
    ''' The display name of the field it is put on.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field)>
    Public NotInheritable Class DisplayNameAttribute
        Inherits Attribute

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
    End Class
End Namespace
