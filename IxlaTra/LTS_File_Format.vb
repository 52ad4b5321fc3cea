''' <summary>
''' Names recognised file formats; Unknown is the zero value and so the default.
''' </summary>
Public Enum LTS_File_Format
    Unknown
    Binary_7000A
    PowerMeterCSV
End Enum
