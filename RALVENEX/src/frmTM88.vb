' A Windows form that wraps a VSPrinter control for slip printing and previewing. It also holds a
' hidden grid, a hidden logo picture and a bottom panel with a message label and an exit button.
' TestPrintU220 uses the VSPrinter control to print a short sample slip on a named device and
' reports success as True or False. EP_SetSpace and EscSetSpace read the same two spacing settings
' and send the same ESC/POS spacing commands. They differ only in the routine that delivers the
' bytes. The many module-level option fields are declared here, but only mvXLT is read by the
' shown methods.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTM88
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even if disposing the component container
        ' throws.
        Try
            ' Components are released only on an explicit Dispose, not on the finalizer path where
            ' disposing is False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTM88))
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.cmdExit = New System.Windows.Forms.Button()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.vsp = New AxVSPrinter8Lib.AxVSPrinter()
        Me.C1SizerLight1 = New C1.Win.C1Sizer.C1SizerLight(Me.components)
        Me.fgTmp = New C1.Win.C1FlexGrid.Classic.C1FlexGridClassic()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.pnlBottom.SuspendLayout()
        CType(Me.vsp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgTmp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.pnlBottom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlBottom.Controls.Add(Me.cmdExit)
        Me.pnlBottom.Controls.Add(Me.lblMsg)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 482)
        Me.pnlBottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(442, 40)
        Me.pnlBottom.TabIndex = 2
        '
        'cmdExit
        '
        Me.cmdExit.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.cmdExit.Location = New System.Drawing.Point(369, 4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(68, 35)
        Me.cmdExit.TabIndex = 13
        Me.cmdExit.Text = " 離開"
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'lblMsg
        '
        Me.lblMsg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMsg.Font = New System.Drawing.Font("新細明體", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.lblMsg.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblMsg.Location = New System.Drawing.Point(8, 3)
        Me.lblMsg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(356, 35)
        Me.lblMsg.TabIndex = 12
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'vsp
        '
        Me.vsp.Location = New System.Drawing.Point(5, 6)
        Me.vsp.Name = "vsp"
        Me.vsp.OcxState = CType(resources.GetObject("vsp.OcxState"), System.Windows.Forms.AxHost.State)
        Me.vsp.Size = New System.Drawing.Size(437, 469)
        Me.vsp.TabIndex = 3
        '
        'fgTmp
        '
        Me.fgTmp.ColumnInfo = "10,0,0,0,0,105,Columns:"
        Me.fgTmp.FixedCols = 0
        Me.fgTmp.FixedRows = 0
        Me.fgTmp.GridColorFixed = System.Drawing.SystemColors.ControlDark
        Me.fgTmp.Location = New System.Drawing.Point(49, 64)
        Me.fgTmp.Name = "fgTmp"
        Me.fgTmp.NodeClosedPicture = Nothing
        Me.fgTmp.NodeOpenPicture = Nothing
        Me.fgTmp.OutlineCol = -1
        Me.fgTmp.Size = New System.Drawing.Size(224, 135)
        Me.fgTmp.TabIndex = 4
        Me.fgTmp.TreeColor = System.Drawing.Color.DarkGray
        Me.fgTmp.Visible = False
        '
        'picLogo
        '
        Me.picLogo.Image = CType(resources.GetObject("picLogo.Image"), System.Drawing.Image)
        Me.picLogo.Location = New System.Drawing.Point(189, 240)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(64, 43)
        Me.picLogo.TabIndex = 5
        Me.picLogo.TabStop = False
        Me.picLogo.Visible = False
        '
        'C1SizerLight1
        '
        Me.C1SizerLight1.SetAutoResize(Me, True)
        '
        'frmTM88
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 522)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.fgTmp)
        Me.Controls.Add(Me.vsp)
        Me.Controls.Add(Me.pnlBottom)
        Me.Name = "frmTM88"
        Me.Text = "TM88列印預覽視窗"
        Me.pnlBottom.ResumeLayout(False)
        CType(Me.vsp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1SizerLight1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgTmp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBottom As System.Windows.Forms.Panel
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents cmdExit As System.Windows.Forms.Button
    Friend WithEvents vsp As AxVSPrinter8Lib.AxVSPrinter
    Friend WithEvents C1SizerLight1 As C1.Win.C1Sizer.C1SizerLight
    Friend WithEvents fgTmp As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox

    Public KPortSlipNo
    Dim msKPAlertQty As String ' PMS項目份數警示
    '選項
    Dim msPrintOrderNoAmt ' N:單品單不印金額,'Y'印
    Dim msPrintOrderTotal As String  '總桌,連桌經營時從第2桌開始不印點單時間及編號'Y'印
    Dim msPrintOrderSVC As String  '單杯小菜項目, N:不印,NULL:印
    Dim msPrintCheckSkip 'N:數量為0之品項不印 
    Dim msPrintCheckSort 'Y:結帳單各種類排序印帳單
    Dim msPrintCheckChange 'Y:更改品項成數量0,金額為0不印
    Dim msPrintNoSeqNo As String    'N:出單註記不印單號
    Dim mvSlipRemark As String    '單頭說明文字
    Dim mvSlipRemark1 As String   '品項說明文字 
    Dim mvSlipRemark2 As String   '品項說明文字 
    Dim mvSlipRemark3 As String   '品項說明文字 
    Dim mvSlipRemark4 As String   '品項說明文字 
    Dim miPrintOrderFontSize As Integer '品項字型ESC列印庫存單號,NULL表示以30MS列印
    Dim miPrintOrderFontSizeH As Integer '高度ESC列印庫存單號,NULL表示以30MS列印
    Dim miPrintCheckFontSize As Integer '品項字型ESC列印庫存單號,NULL表示以30MS列印
    Dim mvInvPrintPoint 'orDER
    Dim mvTopMarginOrder 'orDER
    Dim miKPListFontSize As Integer '廚單字型大小,0:不印廚單號
    Dim mvKPListWithAmt '印單預計時間廚單上印金額
    Dim mvKListRemark '品項說明文字 
    Dim mvPrintTakeOutNo 'ESC列印外帶號碼
    Dim mvPrintCheckNTAmt 'ESC列印外加金額
    Dim mvPrintCheckLogo 'ESC列印客戶名稱及編號
    Dim mvPrintCheckBarCode 'ESC列印發票明細QRCODE
    Dim mvPrintCheckNoTblName 'ESC列印但不印桌號(內用單桌TAKEOUT用)
    Dim mvPrintCheckNoCheckNo 'ESC列印但不印帳單號
    Dim mvPrintCheckNoFreeAmt '贈送金額<>0時列印 
    Dim msPrintCheckItemRemark
    Dim mvChkCheckPrintHRemark 'CheckPrint時卜列印品項說明---結帳單
    Dim mvChkPrintCheck455Cut 'ESC列印發票明細QRCODE
    Dim mvPrintOrderNoTime '不印單號時間
    Dim mvPrintOrderNoCustID 'S:單杯小菜項目,N:不印"主"F:只印"附"
    Dim mvPrintOrderEnterTime 'S:單杯小菜項目,N:不印"主"F:只印"附"
    Dim mvPrintOrderAddBox
    Dim mvPrintOrderAddLine '速印廚單項目都框起
    Dim mvChkLPTRemarkDW '修改出單機項目中"數量"以後長
    Dim mvPrintPackFontSize
    Dim mvChkNoDeductDetail '結帳不用印各種可扣除金額,合併成一筆贈送金額
    Dim mvPrintCheckNoTime
    Dim msPrintCheckNoNo
    Dim mvChkOrderSort 'Service==26 依上下菜時間排序(服務前印的在服務後之前,其餘以品項順序)
    Dim mvTaxCap
    Dim mvPrintCheckEnterTime
    Dim mvchkPrintVIPName
    Dim mvPrintCheckCustName '會員-結帳單帳單再印卡號
    Dim mvKPPrintESC '出單機中之設定B開頭者ESC
    Dim mvKPNoTakeOut '廚單機帶賓客時
    Dim mvChkPrintKPortCust '廚單機有印桌號也有印客戶和顧客
    Dim mvKPListFontSize
    Dim mvPrintNoAmt 'Y:外帶不印金額
    Dim mvKPTakeOutSplit '外帶分單
    Dim mvBELL_ALL '結帳時是否依格式表鐘聲
    Dim mvKPortLP   '主機只有此機有印廚單
    Dim mvKPTakeOutRED
    Dim miKPortTopMargin As Integer
    Dim miKPListTopMargin As Integer '廚單頭上方空列數
    Public KPortFORM, KPortItemFORM
    Dim mvKPPrintMenuRemark '廚單上要不要印menu品項內容
    Dim mvKPESC_CUT
    Dim mvTakeOutNoSlip, mvKPReturnNoSlip
    Dim mvKPFire
    Dim mvPrintKListENG
    Dim mvKPChangeItemRed '更改單會出2次品項,第二次品項會提示要不要印紅色
    Dim mvKPItemRed2
    Dim mvCheckNo
    Dim mvBillTime
    Dim mvCustTotal
    Dim mvCheckAmt
    Dim mvVIPNo
    Dim mvPrintSNo
    Dim mvOrderTime
    Dim mvYLT
    Dim mvHeight
    Dim mvHideTimeMark '印單隱藏時間符號
    Dim mvPrintCheckINV '結帳要印發票用Flag
    Dim mvPrintCheckENG '結帳要多印一套英文發票用Flag
    Dim mvKPAlertQty
    Dim mvKPLongSize
    Private _sMsg As String
    Private Property sMsg() As String
        Get
            Return _sMsg
        End Get
        Set(ByVal value As String)
            _sMsg = value
        End Set
    End Property
    ''' <summary>
    ''' The result starts as False and becomes True only after EndDoc and the DocName reset finish.
    ''' Any runtime error jumps to the handler, so the function returns False.
    ''' </summary>
    Public Function TestPrintU220(pvKPortDevice As String, Optional pvQty As Integer = 1) As Object
        On Error GoTo Err_Renamed

        TestPrintU220 = False

        Dim sQty
        Dim sItem As String
        Dim sTableFmt
        Dim sRemark
        Dim sTime As String
        Dim sTmp As String
        Dim sKPDevice As String = pvKPortDevice


        ' The time is read once for the order-time field. The print-time field reads Now again, so
        ' the two values can differ by the time taken to build the slip.
        sTime = FormatFS(Now, "HH:mm:ss")
        sItem = bmBase._T("測試項目品名", "")

        sQty = pvQty '份數

        sRemark = "口味備註"

        ' Preview is off, so StartDoc through EndDoc sends the job straight to the device named by
        ' the caller.
        vsp.Device = sKPDevice
        ' 預覽
        vsp.Preview = False
        ' 紙張
        vsp.PhysicalPage = False
        ' With this separator, "|" splits the columns and ";" ends a row in the strings passed to
        ' AddTable below.
        vsp.TableSep = "|;"
        ' The quantity is padded to four digits in the job name, so a quantity of 1 gives "0001".
        vsp.DocName = bmBase._T(".測試單號: ", "") & FormatFS(sQty, "0000")
        vsp.StartDoc()
        vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
        vsp.FontBold = False
        vsp.FontSize = 17
        vsp.CurrentX = 300

        ' The label prints in the current color and the device name prints in red. The device name
        ' ends with CR LF, so the times start on a new line.
        vsp.CtlText = bmBase._T("出單機: ", "")
        vsp.TextColor = Color.Red
        vsp.CtlText = sKPDevice + Chr(13) + Chr(10)

        vsp.TextColor = Color.Black

        vsp.SpaceBefore = 50
        vsp.LineSpacing = 110

        vsp.FontBold = False
        vsp.FontSize = 10

        sTmp = bmBase._T(" 點單時間:", "") & LeftFS(sTime, 5) + "      " + (bmBase._T("印單時間:", "")) + FormatFS(Now, "HH:mm:ss")
        vsp.CtlText = sTmp + Chr(13) + Chr(10)
        vsp.FontSize = 10
        vsp.FontName = "Arial"
        vsp.FontSize = 10
        sTmp = bmBase._T(" 服務員代號: ", "") & "DrataTec."

        vsp.Paragraph = sTmp
        vsp.FontBold = True  '20120406 更改出單全都打黑
        vsp.FontSize = 18
        vsp.TextAlign = VSPrinter8Lib.TextAlignSettings.taCenterMiddle
        ' The first column is 700 wide and centered and the second is 3000 wide and left-aligned.
        ' Their total of 3700 matches the red rules drawn from mvXLT to mvXLT + 3700.
        sTableFmt = "^700|<3000;"
        vsp.TableBorder = VSPrinter8Lib.TableBorderSettings.tbNone
        vsp.PenColor = Color.Red
        ' The rule is drawn at the current Y before the table, so it sits directly above the
        ' quantity and item row.
        vsp.DrawLine(mvXLT, vsp.CurrentY, mvXLT + 3700, vsp.CurrentY)
        vsp.TextColor = Color.Black
        sTmp = sQty & "|" & sItem & ";"
        vsp.AddTable(sTableFmt, "", sTmp)
        vsp.TextColor = Color.Red
        ' The first cell is left empty so the remark lines up under the item name, in red.
        sTmp = "|" & sRemark & ";"
        vsp.AddTable(sTableFmt, "", sTmp)
        vsp.DrawLine(mvXLT, vsp.CurrentY, mvXLT + 3700, vsp.CurrentY)

        vsp.FontBold = False

        vsp.TextColor = Color.Red
        vsp.FontSize = 10
        ' The same waiter label is written twice, first in red and then in black.
        sTmp = "          [服務員] "
        vsp.CtlText = sTmp
        vsp.TextColor = Color.Black

        vsp.CtlText = sTmp
        vsp.Paragraph = ""
        ' The font is switched for the single "C" and then set back to Arial at size 10 before
        ' EndDoc.
        vsp.FontName = "control"
        vsp.CtlText = "C"
        vsp.FontName = "Arial"
        vsp.FontSize = 10

        vsp.EndDoc()

        ' The job name is reset after printing so later jobs on this control do not keep the
        ' test-slip name.
        vsp.DocName = App.EXEName

        TestPrintU220 = True

        Exit Function
Err_Renamed:
        Call ErrorProc("TestPrintU220")
    End Function

    ''' <summary>
    ''' A setting that is empty, non-numeric or zero falls back to 70 for line spacing and 1 for
    ''' character spacing. A negative value skips that command entirely. The bytes go out through
    ''' EP_Put, which takes both the printer name and the handle.
    ''' </summary>
    Public Sub EP_SetSpace(pvPrinter As String, piPtr As IntPtr)
        On Error GoTo Err_Renamed
        Dim sLineSpacing
        Dim iLineSpacing As Integer
        Dim sCharSpacing
        Dim iCharSpacing As Integer

        Dim sTmp As String = ""

        sLineSpacing = GetSetting("AP7", "KP", "EscP_SpaceL")
        iLineSpacing = ValFS(sLineSpacing)
        If iLineSpacing = 0 Then iLineSpacing = 70
        If iLineSpacing > 0 Then
            ' ESC "3" n sets the line feed amount to n motion units, so the default sends 27, 51,
            ' 70.
            sTmp = Chr(27) + "3" + Chr(iLineSpacing) '設定行列間距
            EP_Put(pvPrinter, piPtr, sTmp)
        End If

        sCharSpacing = GetSetting("AP7", "KP", "EscP_SpaceC")
        iCharSpacing = ValFS(sCharSpacing)
        If iCharSpacing = 0 Then iCharSpacing = 1
        If iCharSpacing > 0 Then
            ' FS "S" 0 n sets double-byte character spacing to 0 on the left and n on the right,
            ' and ESC SP n then sets the same right spacing for single-byte characters.
            sTmp = Chr(28) + "S" + Chr(0) + Chr(iCharSpacing) '設定行間距
            EP_Put(pvPrinter, piPtr, sTmp)
            sTmp = Chr(27) + " " + Chr(iCharSpacing) '設定行間距
            EP_Put(pvPrinter, piPtr, sTmp)
        End If

        Exit Sub
Err_Renamed:
        ' An error is logged and the remaining spacing commands are not sent.
        Call ErrorSave("EP_SetSpace", "")
    End Sub
    ''' <summary>
    ''' Does the same work as EP_SetSpace with the same defaults and byte sequences, but writes
    ''' through EscP_Text using only the handle.
    ''' </summary>
    Sub EscSetSpace(piPtr As IntPtr)
        On Error GoTo Err_Renamed
        Dim sLineSpacing
        Dim iLineSpacing As Integer
        Dim sCharSpacing
        Dim iCharSpacing As Integer

        Dim sTmp As String = ""

        sLineSpacing = GetSetting("AP7", "KP", "EscP_SpaceL")
        iLineSpacing = ValFS(sLineSpacing)
        If iLineSpacing = 0 Then iLineSpacing = 70
        If iLineSpacing > 0 Then
            sTmp = Chr(27) + "3" + Chr(iLineSpacing) '設定行列間距
            EscP_Text(piPtr, sTmp)
        End If

        sCharSpacing = GetSetting("AP7", "KP", "EscP_SpaceC")
        iCharSpacing = ValFS(sCharSpacing)
        If iCharSpacing = 0 Then iCharSpacing = 1
        If iCharSpacing > 0 Then
            sTmp = Chr(28) + "S" + Chr(0) + Chr(iCharSpacing) '設定行間距
            EscP_Text(piPtr, sTmp)
            sTmp = Chr(27) + " " + Chr(iCharSpacing) '設定行間距
            EscP_Text(piPtr, sTmp)
        End If

        Exit Sub
Err_Renamed:
        ' An error is logged and the remaining spacing commands are not sent.
        Call ErrorSave("EscSetSpace", "")
    End Sub
End Class
