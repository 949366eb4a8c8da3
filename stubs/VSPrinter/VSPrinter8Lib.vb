' Stands in for the enums and constants of the VSPrinter 8 ActiveX control's type library
' (VSPrinter8Lib), which can't be had here: only the members the print routines name.
Option Strict Off
Option Explicit On

Namespace VSPrinter8Lib

    Public Enum TextAlignSettings
        taLeftTop = 0
        taLeftMiddle = 4
        taCenterMiddle = 6
        taCenterBottom = 10
    End Enum

    Public Enum TableBorderSettings
        tbNone = 0
        tbTopBottom = 3
        tbBox = 4
        tbAll = 7
        tbBoxColumns = 9
    End Enum

    Public Enum OrientationSettings
        orPortrait = 0
    End Enum

    ''' <summary>The names the print routines use without their enum (VB6 style).</summary>
    Public Module VSPrinterConstants
        Public Const taLeftTop As TextAlignSettings = TextAlignSettings.taLeftTop
        Public Const vbLeftTop As TextAlignSettings = TextAlignSettings.taLeftTop
        ' Left and bottom.
        Public Const vbLeftBottom As TextAlignSettings = CType(8, TextAlignSettings)
        Public Const tbNone As TableBorderSettings = TableBorderSettings.tbNone
        Public Const tbBottom As TableBorderSettings = CType(1, TableBorderSettings)
        Public Const tbTop As TableBorderSettings = CType(2, TableBorderSettings)
        ' Its own flag, added to tbTop + tbBottom by the one caller.
        Public Const tbLeft As TableBorderSettings = CType(16, TableBorderSettings)
    End Module

End Namespace
