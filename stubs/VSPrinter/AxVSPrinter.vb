' Stands in for the VSPrinter 8 ActiveX control (AxVSPrinter8Lib.AxVSPrinter), a print renderer
' that can't be had here. It renders nothing: it records each document, from StartDoc to EndDoc,
' as text in one file per device and document, <folder>\<Device>_<nnnn>.txt, where <folder> is the
' VSPRINTER_OUT environment variable or else VSP under the working folder. The printers it offers
' (NDevices, Devices) are the VSPRINTER_DEVICES environment variable, names separated by ";".
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports VSPrinter8Lib

Namespace AxVSPrinter8Lib

    ''' <summary>
    ''' Paragraph, Text and CtlText are written as text (Text runs on in one line until a line
    ''' break or a Paragraph); AddTable writes one line per row, its cells joined by " | ".
    ''' Changes of font, alignment, colour and table border show as marks such as
    ''' {font Arial 10 bold}, {align taCenterMiddle}, {color Red}, {border tbNone}; DrawLine,
    ''' NewPage and Picture as {line}, {newpage} and {picture WxH}.
    ''' </summary>
    Public Class AxVSPrinter
        Inherits Control
        Implements ISupportInitialize

        Private moDoc As StringBuilder          ' Nothing while no document is open
        Private ReadOnly moLine As New StringBuilder
        Private msDocDevice As String = ""
        Private msDocName As String = ""
        Private msLastDoc As String = ""
        Private msLastDevice As String = ""
        Private ReadOnly moMarks As New Dictionary(Of String, String)
        Private moPicture As Image

        Public Property OcxState As AxHost.State
        Public Property Device As String = ""
        Public Property DocName As String = ""
        Public Property Preview As Boolean = True
        Public Property PhysicalPage As Boolean = True
        Public Property AbortWindow As Boolean = True
        Public Property Orientation As OrientationSettings = OrientationSettings.orPortrait
        Public Property CurrentX As Double
        Public Property CurrentY As Double
        Public Property MarginLeft As Double
        Public Property MarginRight As Double
        Public Property MarginTop As Double
        Public Property MarginBottom As Double
        Public Property SpaceBefore As Double
        Public Property LineSpacing As Integer = 100
        Public Property X1 As Double
        Public Property Y1 As Double
        Public Property X2 As Double
        Public Property Y2 As Double
        Public Property FontName As String = "Arial"
        Public Property FontSize As Single = 10
        Public Property FontBold As Boolean = False
        Public Property TextAlign As TextAlignSettings = TextAlignSettings.taLeftTop
        Public Property TableBorder As TableBorderSettings = TableBorderSettings.tbNone
        ''' <summary>Column then row separator of AddTable's strings.</summary>
        Public Property TableSep As String = "|;"
        Public Property TextColor As Color = Color.Black
        Public Property PenColor As Color = Color.Black

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

#Region " Devices "

        Private Shared Function DeviceList() As String()
            Return (Environment.GetEnvironmentVariable("VSPRINTER_DEVICES") & "").Split(";"c).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToArray()
        End Function

        Public ReadOnly Property NDevices As Integer
            Get
                Return DeviceList().Length
            End Get
        End Property

        Public ReadOnly Property Devices(ByVal piIndex As Integer) As String
            Get
                Return DeviceList()(piIndex)
            End Get
        End Property

#End Region

#Region " Documents "

        ''' <summary>Opens a document; an open one that holds output is finished first.</summary>
        Public Sub StartDoc()
            If moDoc IsNot Nothing AndAlso (moDoc.Length > 0 OrElse moLine.Length > 0) Then EndDoc()
            moDoc = New StringBuilder
            moLine.Clear()
            moMarks.Clear()
            msDocDevice = Device
            msDocName = DocName
        End Sub

        Public Sub EndDoc()
            If moDoc Is Nothing Then Exit Sub
            If moLine.Length > 0 Then EndLine()
            msLastDoc = "# Device: " & msDocDevice & vbCrLf & "# DocName: " & msDocName & vbCrLf & moDoc.ToString()
            msLastDevice = msDocDevice
            moDoc = Nothing
            WriteDoc()
        End Sub

        ''' <summary>Sends the last document to its device again.</summary>
        Public Sub PrintDoc()
            If msLastDoc <> "" Then WriteDoc()
        End Sub

        Private Sub WriteDoc()
            Dim sFolder As String = Environment.GetEnvironmentVariable("VSPRINTER_OUT")
            If sFolder = "" Then sFolder = Path.Combine(Environment.CurrentDirectory, "VSP")
            Directory.CreateDirectory(sFolder)
            Dim sDevice As String = If(msLastDevice = "", "default", msLastDevice)
            For Each cBad As Char In Path.GetInvalidFileNameChars().Concat(New Char() {"\"c, "/"c, ":"c, "*"c, "?"c, """"c, "<"c, ">"c, "|"c})
                sDevice = sDevice.Replace(cBad, "_"c)
            Next
            Dim iNo As Integer = 1
            Do While File.Exists(Path.Combine(sFolder, sDevice & "_" & iNo.ToString("0000") & ".txt"))
                iNo += 1
            Loop
            File.WriteAllText(Path.Combine(sFolder, sDevice & "_" & iNo.ToString("0000") & ".txt"), msLastDoc, New UTF8Encoding(False))
        End Sub

#End Region

#Region " Output "

        Public WriteOnly Property Paragraph As String
            Set(ByVal value As String)
                If moDoc Is Nothing Then Exit Property
                If moLine.Length > 0 Then EndLine()
                PutText(value)
                EndLine()
            End Set
        End Property

        ''' <summary>Prints at the current position: the control's own Text, not the window's.</summary>
        Public Shadows WriteOnly Property Text As String
            Set(ByVal value As String)
                PutText(value)
            End Set
        End Property

        Public WriteOnly Property CtlText As String
            Set(ByVal value As String)
                PutText(value)
            End Set
        End Property

        ''' <summary>Header and body rows are split on TableSep; the other arguments don't show in text.</summary>
        Public Sub AddTable(ByVal psFormat As String, Optional ByVal psHeader As String = "", Optional ByVal psBody As String = "", Optional ByVal poHeaderShade As Object = Nothing, Optional ByVal poBodyShade As Object = Nothing, Optional ByVal poAppend As Object = Nothing)
            If moDoc Is Nothing Then Exit Sub
            If moLine.Length > 0 Then EndLine()
            Dim sSep As String = If(Len(TableSep) >= 2, TableSep, "|;")
            For Each sRows As String In New String() {psHeader & "", psBody & ""}
                If sRows = "" Then Continue For
                ' A last row separator ends the last row rather than starting an empty one.
                Dim sTable As String = If(sRows.EndsWith(sSep(1)), sRows.Substring(0, sRows.Length - 1), sRows)
                For Each sRow As String In sTable.Split(sSep(1))
                    PutMark("border", "{border " & TableBorder.ToString() & "}")
                    PutText(String.Join(" | ", sRow.Split(sSep(0))))
                    EndLine()
                Next
            Next
        End Sub

        Public Sub DrawLine(ByVal pdX1 As Double, ByVal pdY1 As Double, ByVal pdX2 As Double, ByVal pdY2 As Double)
            PutLine("{line}")
        End Sub

        Public Sub NewPage()
            PutLine("{newpage}")
        End Sub

        ''' <summary>Draws the image in X1, Y1, X2, Y2.</summary>
        Public Property Picture As Image
            Get
                Return moPicture
            End Get
            Set(ByVal value As Image)
                moPicture = value
                PutLine(If(value Is Nothing, "{picture}", "{picture " & value.Width & "x" & value.Height & "}"))
            End Set
        End Property

        Private Sub PutText(ByVal psText As String)
            If moDoc Is Nothing Then Exit Sub
            PutMark("font", "{font " & FontName & " " & FontSize & If(FontBold, " bold", "") & "}")
            PutMark("align", "{align " & TextAlign.ToString() & "}")
            PutMark("color", "{color " & TextColor.Name & "}")
            Dim asLine() As String = (psText & "").Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
            For i As Integer = 0 To asLine.Length - 1
                If i > 0 Then EndLine()
                moLine.Append(asLine(i))
            Next
        End Sub

        ''' <summary>Writes a mark when its setting differs from the one last written in this document.</summary>
        Private Sub PutMark(ByVal psKind As String, ByVal psMark As String)
            Dim sLast As String = Nothing
            If moMarks.TryGetValue(psKind, sLast) AndAlso sLast = psMark Then Exit Sub
            moMarks(psKind) = psMark
            moLine.Append(psMark)
        End Sub

        Private Sub PutLine(ByVal psMark As String)
            If moDoc Is Nothing Then Exit Sub
            If moLine.Length > 0 Then EndLine()
            moLine.Append(psMark)
            EndLine()
        End Sub

        Private Sub EndLine()
            moDoc.Append(moLine.ToString()).Append(vbCrLf)
            moLine.Clear()
        End Sub

#End Region

    End Class

End Namespace
