''' <summary>
''' Beeper and LED actions of CoreScanner's SET_ACTION command; the value is the code sent.
''' </summary>
Public Enum ActionCommand
    OneShortHigh = 0
    TwoShortHigh = 1
    ThreeShortHigh = 2
    OneShortLow = 5
    OneLongHigh = 10
    OneLongLow = 15
    HighLow = 22
    LowHigh = 23
    GreenLedOff = 42
    GreenLedOn = 43
    YellowLedOn = 45
    YellowLedOff = 46
    RedLedOn = 47
    RedLedOff = 48
End Enum
