''' <summary>
''' Classifies column values; with no explicit numbers Text is 0, so Text is the default.
''' </summary>
Public Enum FitsDataType
    Text
    Numeric
    DateTime
    Unknown
End Enum
