''' <summary>
''' Tag families of every reader (S002, S004, Px and L400), one byte on the wire. It lives in the
''' root namespace so that a file importing two reader namespaces still sees one TagType.
''' </summary>
Public Enum TagType As Byte
    NoTag = &H0
    C210 = &H1
    C220 = &H2
    C220A = &H3
    C240 = &H4
    C270 = &H5
    C201 = &H6
    C203 = &H7
    C320 = &H8
    C370 = &H9
    TagIT = &HA
    ISO15693 = &HB
    ' NXP ICODE SLI, read with the ISO 15693 commands.
    NXP = &HC
    ISO6B = &HD
    HitagS256 = &HE
    HitagS2048 = &HF
    HitagPRO = &H10
    HitagPROCL2 = &H11
    ' The reader detects the type of the tag in the field.
    CAuto = &HFE
    ALLTags = &HFF

End Enum
