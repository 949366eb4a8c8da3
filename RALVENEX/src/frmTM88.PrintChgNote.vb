' Prints a table-change notice through the vsp print control to the named printer. It prints a
' heading, the old table name, the new table name, the note text and a timestamp, and may then add
' a bell trigger before closing the document. The function returns True when it finishes and False
' if an error is raised.
Imports C1.Win.C1FlexGrid
Imports ADODB
Imports RALVENEX.bmBase

Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result stays False until EndDoc returns, so any runtime error reports through ErrorProc
    ''' and leaves it False.
    ''' </summary>
    Function PrintChgNote(ByVal pvPrinter As String, ByVal pvTblName As String, ByVal pvNewTblName As String, ByVal pvChgNote As String)
        On Error GoTo ErrorHandler
        Dim vNoBell As Object
        PrintChgNote = False

        With vsp
            .Device = pvPrinter
            .StartDoc()

            .SpaceBefore = 50
            .LineSpacing = 110
            .TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
            .CurrentX = 500
            .CurrentY = 300
            .FontSize = 14
            .Paragraph = String.Concat("    ", _T("<換桌通知>", ""))
            ' Each CurrentY adds to where the previous paragraph ended, spacing the blocks down
            ' the page.
            .CurrentY = vsp.CurrentY + 50
            .FontBold = True
            .FontSize = 18
            .Paragraph = String.Concat(" ", pvTblName, "")
            .CurrentX = 500
            .CurrentY = vsp.CurrentY + 100
            .Paragraph = String.Concat("   ", _T("轉到: ", ""), pvNewTblName)

            .FontSize = 13
            .Paragraph = pvChgNote


            .CurrentY = vsp.CurrentY + 100
            .FontSize = 10
            .FontBold = False
            .Paragraph = String.Concat("[", FormatFS(Now(), "yyyy-MM-dd HH:mm"), "]")

            .Device = pvPrinter

            ' A stored NoBell setting of "Y" turns off the bell for every printer, and "CPrinter"
            ' never gets it.
            If GetSetting("AP7", "KP", "NoBell", "") = "Y" Then
                vNoBell = True
            ElseIf pvPrinter = "CPrinter" Then
                vNoBell = True  'Cashier printer has no bell
            Else
                vNoBell = False
            End If

            If vNoBell = False Then
                ' The bell is triggered by printing "C" in the font named control, inside the same
                ' document before EndDoc.
                .FontName = "control"
                .Text = "C"
                DoEvents()
            End If

            .EndDoc()
        End With

        PrintChgNote = True

ExitHandler:
        On Error Resume Next
        Exit Function
ErrorHandler:
        ErrorProc("PrintChgNote")
        Resume ExitHandler
    End Function

End Class
