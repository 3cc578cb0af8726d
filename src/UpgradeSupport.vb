' Holds one shared Excel interop Global object, created on the module's first use.
Option Strict Off
Option Explicit On

Module UpgradeSupport
    Friend ExcelGlobal_definst As Microsoft.Office.Interop.Excel.[Global] = New Microsoft.Office.Interop.Excel.GlobalClass

End Module
