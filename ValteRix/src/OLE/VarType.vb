Namespace OLE

    ''' <summary>
    ''' The property types a property set decodes, with their [MS-OLEPS] 2.15 values.
    ''' </summary>
    Public Enum VarType
        VT_NULL = &H1
        VT_I2 = &H2
        VT_I4 = &H3
        VT_R4 = &H4
        VT_R8 = &H5
        VT_BOOL = &HB
        VT_VARIANT = &HC
        VT_I1 = &H10
        VT_UI1 = &H11
        VT_UI2 = &H12
        VT_UI4 = &H13
        VT_I8 = &H14
        VT_UI8 = &H15
        VT_INT = &H16
        VT_UINT = &H17
        VT_LPSTR = &H1E
        VT_LPWSTR = &H1F
        VT_FILETIME = &H40
        VT_BLOB = &H41
        VT_CLSID = &H48
        VT_VECTOR = &H1000
        ''' <summary>A vector of code page strings.</summary>
        VtVecUnalignedLpstr = VT_VECTOR Or VT_LPSTR
        ''' <summary>A vector of variants, as in the HeadingPairs property.</summary>
        VtVecHeadingPair = VT_VECTOR Or VT_VARIANT
    End Enum

End Namespace
