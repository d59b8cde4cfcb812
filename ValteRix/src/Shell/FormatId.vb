' Lists format identifiers as Public Shared Guid fields, one per named property set. Each Guid is
' parsed from its braced string by a Shared initializer before the class is first used. The class
' is NotInheritable and declares nothing but these fields.
Namespace Shell
    ' Format IDs are also sometimes referred to as FMTIDs. 
    ' Properties are divided into property sets based on the defining application or API. 
    ' A property set is identified by its unique Format ID.

    ' http://msdn.microsoft.com/en-us/library/windows/desktop/dd942063(v=vs.85).aspx
    Public NotInheritable Class FormatId
        'Audio
        Public Shared AudioSummaryInformation As New Guid("{64440490-4C8B-11D1-8B70-080036B11A03}")

        ''' <summary>
        ''' Guid parsing ignores letter case, so the lowercase digits here give the same value as
        ''' uppercase ones would.
        ''' </summary>
        Public Shared Briefcase As New Guid("{309BA030-2715-11d4-A96C-009027264220}")
        Public Shared CustomImageProperties As New Guid("{A9B67428-CAE4-4066-BDE9-AD090D529C01}")
        Public Shared Device As New Guid("{D8AA8FC0-0913-41F1-8DFD-D53DDDB34ED8}")
        Public Shared DeviceInterface As New Guid("{37A7334E-3858-4B74-8511-781FEEA67C14}")

        Public Shared DiscardableInformation As New Guid("{B55F127C-343E-43FA-96FF-2C9E270DB4E2}")
        Public Shared Displaced As New Guid("{9B174B33-40FF-11D2-A27E-00C04FC30871}")
        ''' <summary>
        ''' Differs from UserDefinedProperties only in the last digit of the first group, so take
        ''' care when editing either string.
        ''' </summary>
        Public Shared DocSummaryInformation As New Guid("{D5CDD502-2E9C-101B-9397-08002B2CF9AE}")
        Public Shared DRM As New Guid("{AEAC19E4-89AE-4508-B9B7-BB867ABEE2ED}")


        ''' <summary>
        ''' Guids compare by value, so the braced string is what identifies the set and the field
        ''' name only labels it.
        ''' </summary>
        Public Shared FD As New Guid("{0B84EB8E-5D78-40E9-A62C-04148E71A312}")
        Public Shared FeedFolder As New Guid("{F3CBBE3B-ABEC-4798-9C56-402D774FDF22}")

        Public Shared ImageProperties As New Guid("{14B81DA1-0135-4D31-96D9-6CBFC9671A99}")
        ''' <summary>
        ''' ImageSummaryInformation, AudioSummaryInformation and VideoSummaryInformation differ only
        ''' in the first group, which runs 6444048F, 64440490, 64440491.
        ''' </summary>
        Public Shared ImageSummaryInformation As New Guid("{6444048F-4C8B-11D1-8B70-080036B11A03}")

        Public Shared InternetSite As New Guid("{FBF23B42-E3F0-101B-8488-00AA003E56F8}")
        Public Shared Intshcut As New Guid("{50A7E9B0-70EF-11D1-B75A-00A0C90564FE}")

        Public Shared LibraryProperties As New Guid("{231BBC96-B4C8-49B3-B3FF-7340B7F2C931}")

        Public Shared MachineInformation As New Guid("{315A736C-2321-4B09-A682-CEC87E1A0208}")
        Public Shared MediaFileSummaryInformation As New Guid("{3BE4E1C7-C0B3-4A63-92A4-910CC536C536}")

        Public Shared Misc As New Guid("{04BD0BC3-33BC-497D-96A7-73D32C8446C2}")

        Public Shared MUSIC As New Guid("{56A3372E-CE9C-11D2-9F0E-006097C686F6}")

        Public Shared Pairing As New Guid("{C38A5FE4-306C-4FBF-AE96-57F205BF721C}")

        Public Shared PNPX As New Guid("{656A3BB3-ECC0-43FD-8577-4ECE35914607}")
        Public Shared PNPXDynamicProperty As New Guid("{7B03A7C9-4B6C-4D29-BAE7-3CB1F087A675}")

        Public Shared PrinterPropertyBag As New Guid("{F8094EAB-5DA7-4600-AA16-C04F7824E48B}")
        Public Shared PropertyBag As New Guid("{D51BD5A0-7548-11CF-A97A-00AA0051FE20}")

        Public Shared Query As New Guid("{49691C90-7E17-101A-A91C-08002B2ECDA9}")

        Public Shared Recovery As New Guid("{82BBE1C0-44FD-11CF-A4B2-00AA003AF4A4}")

        Public Shared ShellDetails As New Guid("{28636AA6-953D-11D2-B5D6-00C04FD918D0}")
        Public Shared Storage As New Guid("{B725F130-47EF-101A-A5F1-02608C9EEBAC}")
        Public Shared SummaryInformation As New Guid("{F29F85E0-4FF9-1068-AB91-08002B27B3D9}")

        Public Shared TabRoamingInformation As New Guid("{48E13135-1991-3950-BA75-62BEC04A5189}")

        Public Shared UserDefinedProperties As New Guid("{D5CDD505-2E9C-101B-9397-08002B2CF9AE}")

        Public Shared VideoSummaryInformation As New Guid("{64440491-4C8B-11D1-8B70-080036B11A03}")
        Public Shared Volume As New Guid("{49D1091F-082E-493F-B23F-D2308AA9668C}")

        Public Shared WebView As New Guid("{22F5E92C-9A19-4A51-9BFE-1CD0C375AE0F}")

        ''' <summary>
        ''' A malformed string here would make the Guid constructor throw a FormatException inside
        ''' the Shared initializers. That failure would then surface as a
        ''' TypeInitializationException the first time any field of the class is touched.
        ''' </summary>
        Public Shared WSD As New Guid("{88BDB7B7-4A12-4E0F-8A3C-E0A5A07E8EEF}")

    End Class
End Namespace
