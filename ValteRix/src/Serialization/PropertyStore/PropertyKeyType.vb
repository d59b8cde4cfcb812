Namespace Serialization.PropertyStore
	''' <summary>
	''' How the values of a property storage are keyed.
	''' </summary>
	Public Enum PropertyKeyType
		''' <summary>By property identifier (PROPID).</summary>
		Numeric
		''' <summary>By Unicode name.</summary>
		[String]
	End Enum
End Namespace
