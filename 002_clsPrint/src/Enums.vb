''' <summary>
''' Enumerations the printing code compares against. Option values are stored as character codes,
''' like OptionResult (Yes = Asc("9"), No = Asc(":")); OPOSMaster.DriverType 212 is the printer
''' driven by its own configured character codes.
''' </summary>
Public Enum WebServicePrintResultType
    Null = 0
    StringData = 1
    HTML = 2
End Enum

Public Enum PrintDeviceType
    PrintTypeHTML = 213
End Enum

Public Enum DeviceType
    Print = 212
    Printer = 212
    CustomerDisplay = 212
End Enum

Public Enum PrinterType
    WINDOWS = 212
End Enum

Public Enum YesNo
    Yes = OptionResult.Yes
    No = OptionResult.No
End Enum

Public Enum DecimalDigit
    Digit0 = 79
    Digit1 = 80
    Digit2 = 81
    Digit3 = 82
End Enum

Public Enum DateOptions
    YMD = 83
    DMY = 84
End Enum

Public Enum Grouping
    SubGroup = 85
    Department = 86
    Brand = 87
    ProductGroup = 88
End Enum

Public Enum ItemCode
    UserDefined = 89
End Enum

Public Enum ModifierDetailsPrintOption
    ShowAllModifiersOnSingleLine = 90
    ShowAllModifiersDifferentLines = 91
End Enum

Public Enum FQDetailsPrintOption
    ShowAllFQsOnSingleLine = 92
    ShowAllFQsDifferentLines = 93
End Enum

Public Enum OtherLanguagePrintIndicator
    ModiferOtherItemPrintName = 94
End Enum

Public Enum SalesType
    StandardSale = 1
    ExternalSale = 2
End Enum

Public Enum ModeOfPayment
    Manual = 1
    Swipe = 2
    Chip = 3
End Enum

Partial Public Class Printing
    Public Enum PrintHeaderFrom
        Setup = 122
    End Enum
End Class
