''' <summary>
''' Enumerations the printing code compares against. Option values are stored as character codes,
''' in OptionResult's numbers (Yes = Asc("9"), No = Asc(":")); OPOSMaster.DriverType 212 (DOS) is
''' the printer driven by its own configured character codes.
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
    Print = OptionResult.DOS
    Printer = OptionResult.DOS
    CustomerDisplay = OptionResult.DOS
End Enum

Public Enum PrinterType
    WINDOWS = OptionResult.DOS
End Enum

Public Enum YesNo
    Yes = OptionResult.Yes
    No = OptionResult.No
End Enum

Public Enum DecimalDigit
    Digit0 = OptionResult.Zero
    Digit1 = OptionResult.One
    Digit2 = OptionResult.Two
    Digit3 = OptionResult.Three
End Enum

Public Enum DateOptions
    YMD = 83
    DMY = 84
End Enum

Public Enum Grouping
    SubGroup = OptionResult.SubGroup
    Department = OptionResult.Department
    Brand = OptionResult.Brand
    ProductGroup = OptionResult.Group
End Enum

Public Enum ItemCode
    UserDefined = OptionResult.UserDefinedCode
End Enum

Public Enum ModifierDetailsPrintOption
    ShowAllModifiersOnSingleLine = OptionResult.[Single]
    ShowAllModifiersDifferentLines = OptionResult.[Double]
End Enum

Public Enum FQDetailsPrintOption
    ShowAllFQsOnSingleLine = OptionResult.[Single]
    ShowAllFQsDifferentLines = OptionResult.[Double]
End Enum

Public Enum OtherLanguagePrintIndicator
    ModiferOtherItemPrintName = 774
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
        Setup = OptionResult.[Option]
    End Enum
End Class
