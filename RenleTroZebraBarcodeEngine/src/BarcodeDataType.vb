''' <summary>
''' Symbologies by the datatype code of CoreScanner's scan data. Codes not listed read as
''' NotApplicable.
''' </summary>
Public Enum BarcodeDataType
    NotApplicable = 0
    Code39 = 1
    Codabar = 2
    Code128 = 3
    Discrete2of5 = 4
    Interleaved2of5 = 6
    Code93 = 7
    UPCA = 8
    UPCE0 = 9
    EAN8 = 10
    EAN13 = 11
    GS1_128 = 15
    PDF417 = 17
    DataMatrix = 27
    QRCode = 28
    Aztec = 45
    GS1DataBar = 48
    GS1DataMatrix = 193
    GS1QRCode = 194
End Enum
