Namespace Serialization.PropertyStore
	''' <summary>
	''' Property types of a typed property value ([MS-OLEPS] 2.15), combinable with VT_VECTOR or
	''' VT_ARRAY.
	''' </summary>
	Public Enum VarEnum As UInt16
		''' <summary>
		''' Every base type is below &amp;H1000, so clearing the VT_VECTOR and VT_ARRAY bits from a
		''' tag leaves its base type.
		''' </summary>
		VT_EMPTY = &H0
		VT_NULL = &H1
		VT_I2 = &H2
		VT_I4 = &H3
		VT_R4 = &H4
		VT_R8 = &H5
		VT_CY = &H6
		VT_DATE = &H7
		VT_BSTR = &H8
		VT_DISPATCH = &H9
		VT_ERROR = &HA
		VT_BOOL = &HB
		VT_VARIANT = &HC
		VT_UNKNOWN = &HD
		VT_DECIMAL = &HE
		VT_UNUSED = &HF
		VT_I1 = &H10
		VT_UI1 = &H11
		VT_UI2 = &H12
		VT_UI4 = &H13
		VT_I8 = &H14
		VT_UI8 = &H15
		VT_INT = &H16
		VT_UINT = &H17
		VT_VOID = &H18
		VT_HRESULT = &H19
		VT_PTR = &H1A
		VT_SAFEARRAY = &H1B
		VT_CARRAY = &H1C
		VT_USERDEFINED = &H1D
		VT_LPSTR = &H1E
		VT_LPWSTR = &H1F
		VT_FILETIME = &H40
		VT_BLOB = &H41
		VT_STREAM = &H42
		VT_STORAGE = &H43
		VT_STREAMED_OBJECT = &H44
		VT_STORED_OBJECT = &H45
		VT_BLOB_OBJECT = &H46
		VT_CF = &H47
		VT_CLSID = &H48
		VT_VERSIONED_STREAM = &H49
		''' <summary>
		''' Flag bits, not types: VT_VECTOR Or VT_LPSTR is &amp;H101E, a vector of code page
		''' strings.
		''' </summary>
		VT_VECTOR = &H1000
		VT_ARRAY = &H2000
	End Enum
End Namespace
