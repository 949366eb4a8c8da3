Option Strict Off
Option Explicit On

''' <summary>
''' Short names of the VSPrinter settings that some print routines use without their enum.
''' </summary>
Module bmConst

    Public Const taLeftTop As VSPrinter8Lib.TextAlignSettings = VSPrinter8Lib.TextAlignSettings.taLeftTop
    Public Const vbLeftTop As VSPrinter8Lib.TextAlignSettings = VSPrinter8Lib.TextAlignSettings.taLeftTop
    Public Const vbLeftBottom As VSPrinter8Lib.TextAlignSettings = VSPrinter8Lib.TextAlignSettings.taLeftBottom
    Public Const tbNone As VSPrinter8Lib.TableBorderSettings = VSPrinter8Lib.TableBorderSettings.tbNone
    Public Const tbLeft As VSPrinter8Lib.TableBorderSettings = VSPrinter8Lib.TableBorderSettings.tbLeft
    Public Const tbTop As VSPrinter8Lib.TableBorderSettings = VSPrinter8Lib.TableBorderSettings.tbTop
    Public Const tbBottom As VSPrinter8Lib.TableBorderSettings = VSPrinter8Lib.TableBorderSettings.tbBottom

End Module
