' Stands in for the enums of the VSPrinter 8 ActiveX control's type library
' (VSPrinter8Lib), which can't be had here: only the members the print routines name.
Option Strict Off
Option Explicit On

Namespace VSPrinter8Lib

    Public Enum TextAlignSettings
        taLeftTop = 0
        taLeftMiddle = 4
        taLeftBottom = 8
        taCenterMiddle = 6
        taCenterBottom = 10
    End Enum

    Public Enum TableBorderSettings
        tbNone = 0
        tbBottom = 1
        tbTop = 2
        tbTopBottom = 3
        tbBox = 4
        tbAll = 7
        tbBoxColumns = 9
        ' Its own flag, added to tbTop + tbBottom by the one caller.
        tbLeft = 16
    End Enum

    Public Enum OrientationSettings
        orPortrait = 0
    End Enum

End Namespace
