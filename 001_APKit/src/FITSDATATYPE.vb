''' <summary>
''' Classifies a record-set field's data as text, numeric, date-time or Unknown.
''' </summary>
Public Enum FitsDataType
    [Text]
    [Numeric]
    [DateTime]
    Unknown
End Enum
