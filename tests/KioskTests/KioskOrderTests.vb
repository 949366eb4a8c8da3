Imports System.IO
Imports Xunit

''' <summary>
''' The ordering jobs, driven through the kiosk's own screens from the welcome screen: dine-in and
''' take-away, browsing, items and their rules, set meals, notes, deleting, pre-orders, the tax ID,
''' the idle timeout, and the staff exit (the kiosk as a process of its own).
''' </summary>
<Collection("Kiosk")>
Public Class KioskOrderTests

    Private ReadOnly K As KioskFixture

    Public Sub New(ByVal poKiosk As KioskFixture)
        K = poKiosk
    End Sub

#Region " Helpers "

    ' The kiosk's own form instances live on its UI thread (My.Forms is per thread).
    Private Function Welcome() As Form
        Return K.Read(Function() CType(K.Forms.fmWelcome, Form))
    End Function

    Private Function Menu() As Form
        Return K.Read(Function() CType(K.Forms.fmDALBEZO02, Form))
    End Function

    Private Function List() As RALVENEX.fmList
        Return K.Read(Function() K.Forms.fmList)
    End Function

    ''' <summary>
    ''' Presses the button named psKey, or the shown one whose text or tag is psKey (an item tile's
    ''' tag is its name), once it takes taps.
    ''' </summary>
    Private Sub Press(ByVal poForm As Form, ByVal psKey As String)
        K.WaitFor(Function()
                      Dim oButton As Button = FindButton(poForm, psKey)
                      Return oButton IsNot Nothing AndAlso oButton.CanSelect
                  End Function)
        K.Post(Sub() FindButton(poForm, psKey).PerformClick())
    End Sub

    Private Shared Function FindButton(ByVal poParent As Control, ByVal psKey As String) As Button
        For Each oControl As Control In poParent.Controls
            If TypeOf oControl Is Button AndAlso (oControl.Name = psKey OrElse oControl.Visible AndAlso (oControl.Text = psKey OrElse Equals(oControl.Tag, psKey))) Then Return CType(oControl, Button)
            Dim oFound As Button = FindButton(oControl, psKey)
            If oFound IsNot Nothing Then Return oFound
        Next
        Return Nothing
    End Function

    Private Function Dialog(ByVal psName As String) As Form
        Dim oForm As Form = K.OpenForm(psName)
        Assert.NotNull(oForm)
        Return oForm
    End Function

    Private Function Text(ByVal poForm As Form, ByVal psControl As String) As String
        Return K.Read(Function() poForm.Controls.Find(psControl, True)(0).Text)
    End Function

    ''' <summary>Waits until no dialog is open and the menu and the list take taps again.</summary>
    Private Sub Idle()
        K.WaitFor(Function() K.Forms.fmDALBEZO02.Enabled AndAlso K.Forms.fmList.Enabled AndAlso
                      Not Application.OpenForms.Cast(Of Form).Any(Function(f) f.Visible AndAlso f.Modal))
    End Sub

    ''' <summary>The message frmMsg shows, closed with its button.</summary>
    Private Function Message() As String
        Dim oMsg As Form = Dialog("frmMsg")
        Dim sText As String = Text(oMsg, "lblMsg")
        Press(oMsg, "cmdOK")
        K.WaitFor(Function() Not oMsg.Visible)
        Return sText
    End Function

    ''' <summary>
    ''' New instances of the dialogs, as after a start: Mono enables the other forms again after a
    ''' dialog ended by Hide only when the dialog already holds a result from an earlier use.
    ''' </summary>
    Private Sub FreshDialogs()
        K.Read(Function()
                   K.Forms.fmDALBEZOInput = Nothing
                   K.Forms.fmPickBtn = Nothing
                   K.Forms.fmSetInvoice = Nothing
                   Return True
               End Function)
    End Sub

    ''' <summary>Changes the test's data through the kiosk's own connection, which no lock of its own holds up.</summary>
    Private Sub Exec(ByVal ParamArray psSQL() As String)
        K.Read(Function()
                   For Each sSQL As String In psSQL
                       RALVENEX.FitsDB.goFC.Execute(sSQL)
                   Next
                   Return True
               End Function)
    End Sub

    ''' <summary>Welcome screen → dine-in (cmdTblType1) or take-away (cmdTblType2).</summary>
    Private Sub StartOrder(Optional ByVal psButton As String = "cmdTblType1")
        Press(Welcome(), psButton)
        K.WaitFor(Function() K.Forms.fmDALBEZO02.Visible AndAlso K.Forms.fmList.Visible)
    End Sub

    ''' <summary>Taps an item and confirms the quantity screen, pressing + until piQty.</summary>
    Private Sub Order(ByVal psItem As String, Optional ByVal piQty As Integer = 1)
        Press(Menu(), psItem)
        Dim oInput As Form = Dialog("fmDALBEZOInput")
        For i As Integer = 2 To piQty
            Press(oInput, "cmdAdd")
        Next
        Press(oInput, "cmdOK")
    End Sub

    ''' <summary>The order list: "name qty amount note" per row.</summary>
    Private Function Rows() As String()
        Return K.Read(Function()
                          Dim g = K.Forms.fmList.fgTmp
                          Return Enumerable.Range(1, g.Rows - 1).Select(Function(i) Trim(g(i, 1) & " " & g(i, 3) & " " & g(i, 4) & " " & g(i, 10))).ToArray()
                      End Function)
    End Function

    ''' <summary>Waits for the order list to read psRows (the last tap may still be on its way), then checks it.</summary>
    Private Sub ExpectRows(ByVal ParamArray psRows() As String)
        Dim dEnd As DateTime = Now.AddSeconds(5)
        Do Until Rows().SequenceEqual(psRows) OrElse Now > dEnd
            Threading.Thread.Sleep(50)
        Loop
        Assert.Equal(psRows, Rows)
    End Sub

    Private Sub SelectRow(ByVal piRow As Integer)
        K.Read(Function()
                   K.Forms.fmList.fgTmp.Row = piRow
                   Return True
               End Function)
    End Sub

    ''' <summary>The names on the item tiles shown.</summary>
    Private Function Tiles() As String()
        Return K.Read(AddressOf TileNames)
    End Function

    ' On the UI thread.
    Private Function TileNames() As String()
        Return K.Forms.fmDALBEZO02.Controls.Find("pnlMenuItem", True)(0).Controls.OfType(Of Button) _
            .Where(Function(b) b.Visible AndAlso b.Text <> "").Select(Function(b) b.Text.Split(CChar(vbCr))(0)).ToArray()
    End Function

    ''' <summary>Back on the welcome screen with an empty order, whatever the test left open.</summary>
    Private Sub Done()
        K.Read(Function()
                   For Each oForm As Form In Application.OpenForms.Cast(Of Form).ToList()
                       If oForm.Visible AndAlso oForm.Modal Then oForm.Close()
                   Next
                   Return True
               End Function)
        ' The first category shown again, as after the start.
        K.Read(Function()
                   If K.Forms.fmDALBEZO02.Visible Then K.Forms.fmDALBEZO02.Controls.Find("pnlMenuType", True)(0).Controls.OfType(Of Button).First().PerformClick()
                   K.Forms.fmList.ClearWorkData()
                   Return True
               End Function)
        K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso K.Forms.fmWelcome.Enabled AndAlso K.Forms.fmList.fgTmp.Rows = 1)
    End Sub

#End Region

    <Fact>
    Public Sub DineInAndTakeAwayOpenTheMenuAndTheOrderList()
        Try
            StartOrder("cmdTblType1")
            Assert.False(K.Read(Function() K.Forms.fmWelcome.Visible))
            Assert.Equal("[內用AM] 小計:", Text(List, "lblTbl"))
            Assert.True(File.Exists("C:/Image/POS.ON"))
            Assert.Equal({"主餐", "飲料", "套餐", "排行榜"}, K.Read(Function() K.Forms.fmDALBEZO02.Controls.Find("pnlMenuType", True)(0).Controls.OfType(Of Button).Where(Function(b) b.Visible).Select(Function(b) b.Text).ToArray()))
            Press(Menu, "主餐")
            K.WaitFor(Function() TileNames.SequenceEqual({"牛肉麵", "排骨飯"}))
            Press(Menu, "cmdClearAll")
            K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso Not K.Forms.fmDALBEZO02.Visible AndAlso Not K.Forms.fmList.Visible)
            Assert.False(File.Exists("C:/Image/POS.ON"))
            StartOrder("cmdTblType2")
            Assert.Equal("[外帶AM] 小計:", Text(List, "lblTbl"))
        Finally
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub CategoriesPageTheirItemsAndTheRankingListsBestSellers()
        ' 29 more mains make 31: one page of 30 tiles and one more. The ranking sums ORDERI's
        ' quantities of rows with a price.
        Exec("WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 29) " &
             "INSERT INTO MENUITEM (TypeNo, ItemNo, ItemName, ItemCode, KPType, Price1) SELECT 1, 9 + i, printf('小菜%02d', i), 'T', 'K1', 10 FROM n",
             "INSERT INTO ORDERI (RefCheckNo, TypeNo, ItemName, ItemCode, Price, Qty) VALUES ('RANK', 2, '咖啡', 'B02', 50, 900), ('RANK', 1, '排骨飯', 'A02', 120, 800), ('RANK', 1, '贈品', 'X', 0, 5000)")
        Try
            StartOrder()
            Press(Menu, "主餐")
            K.WaitFor(Function() TileNames.Length = 30)
            Assert.Equal("牛肉麵", Tiles(0))
            Assert.Equal({True, False}, K.Read(Function() {K.Forms.fmDALBEZO02.cmdNextPage.Visible, K.Forms.fmDALBEZO02.cmdPrevPage.Visible}))
            Press(Menu, "cmdNextPage")
            K.WaitFor(Function() TileNames.Length = 1)
            Assert.Equal({"小菜29"}, Tiles())
            Assert.Equal({False, True}, K.Read(Function() {K.Forms.fmDALBEZO02.cmdNextPage.Visible, K.Forms.fmDALBEZO02.cmdPrevPage.Visible}))
            Press(Menu, "cmdPrevPage")
            K.WaitFor(Function() TileNames.Length = 30)
            Assert.False(K.Read(Function() K.Forms.fmDALBEZO02.cmdPrevPage.Visible))
            Press(Menu, "飲料")
            K.WaitFor(Function() TileNames.SequenceEqual({"紅茶", "咖啡"}))
            Press(Menu, "排行榜")
            ' Orders of other tests rank below these; a row without a price is not counted.
            K.WaitFor(Function() TileNames.Take(2).SequenceEqual({"咖啡", "排骨飯"}) AndAlso Not TileNames.Contains("贈品"))
            ' The ranking only shows: a tap on it orders nothing.
            Press(Menu, "咖啡")
            Idle()
            Assert.Empty(Rows)
        Finally
            Exec("DELETE FROM MENUITEM WHERE ItemCode = 'T'", "DELETE FROM ORDERI WHERE RefCheckNo = 'RANK'")
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub AnItemGoesToTheListWithTheQuantityChosen()
        Try
            FreshDialogs()
            StartOrder()
            Press(Menu, "主餐")
            Press(Menu, "牛肉麵")
            Dim oInput As Form = Dialog("fmDALBEZOInput")
            Assert.Equal("1", Text(oInput, "txtQty"))
            Press(oInput, "cmdMinus")
            Press(oInput, "cmdAdd")
            Press(oInput, "cmdAdd")
            Press(oInput, "cmdMinus")
            K.WaitFor(Function() oInput.Controls.Find("txtQty", True)(0).Text = "2")
            Press(oInput, "cmdOK")
            ExpectRows("牛肉麵 2 300")
            Assert.Equal(300, K.Read(Function() K.Forms.fmList.getTotal))
            ' Cancel leaves the order as it was.
            FreshDialogs()
            Press(Menu, "排骨飯")
            Press(Dialog("fmDALBEZOInput"), "cmdExit")
            Idle()
            Assert.Equal({"牛肉麵 2 300"}, Rows)
        Finally
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub AnItemThatAsksForAFlavourIsNotAddedWithoutOne()
        Try
            StartOrder()
            Press(Menu, "飲料")
            FreshDialogs()
            Order("紅茶")
            Dim oPick As Form = Dialog("fmPickBtn")
            Assert.Equal("請指定口味(必選)", Text(oPick, "lblTitle"))
            Assert.Equal({"全糖", "半糖", "無糖"}, K.Read(Function() oPick.Controls.Find("pnlMain", True)(0).Controls.OfType(Of Button).Where(Function(b) b.Visible).Select(Function(b) b.Text).ToArray()))
            Press(oPick, "cmdExit")
            Idle()
            Assert.Empty(Rows)
            FreshDialogs()
            Order("紅茶")
            Press(Dialog("fmPickBtn"), "半糖")
            Idle()
            ' The flavour picked on the quantity screen stands for the one that is asked.
            Press(Menu, "紅茶")
            Dim oInput As Form = Dialog("fmDALBEZOInput")
            Press(oInput, "cmdItemNote")
            Press(Dialog("fmPickBtn"), "無糖")
            K.WaitFor(Function() oInput.Controls.Find("txtItemNote", True)(0).Text = "無糖")
            Press(oInput, "cmdOK")
            ExpectRows("紅茶 1 30 半糖", "紅茶 1 30 無糖")
        Finally
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub TimeWindowsAndWeekdaysDecideWhetherAnItemIsSold()
        ' Times are the 24-hour clock: a window from minutes ago to minutes on holds now (narrow,
        ' so that it crosses midnight only just before it).
        Dim sNow As String = Now.AddMinutes(-3).ToString("HHmm") & "~" & Now.AddMinutes(3).ToString("HHmm")
        Dim sLater As String = Now.AddMinutes(10).ToString("HHmm") & "~" & Now.AddMinutes(20).ToString("HHmm")
        Dim iDay As Integer = Weekday(Now, FirstDayOfWeek.Monday)
        Try
            StartOrder()
            Press(Menu, "主餐")
            For Each oCase In {New With {.Avail = sLater, .Msg = "本品項可點時段:"}, New With {.Avail = "[DC]" & (iDay Mod 7 + 1), .Msg = "本品項可點日期:"}}
                Exec("UPDATE MENUITEM SET AvailTime = '" & oCase.Avail & "' WHERE ItemName = '牛肉麵' AND TypeNo = 1")
                Order("牛肉麵")
                Assert.StartsWith(oCase.Msg & oCase.Avail, Message())
                Idle()
                Assert.Empty(Rows)
            Next
            Exec("UPDATE MENUITEM SET AvailTime = '" & sNow & "' WHERE ItemName = '牛肉麵' AND TypeNo = 1")
            Order("牛肉麵")
            ExpectRows("牛肉麵 1 150")
            Exec("UPDATE MENUITEM SET AvailTime = '[DC]" & iDay & "' WHERE ItemName = '牛肉麵' AND TypeNo = 1")
            Order("牛肉麵")
            ExpectRows("牛肉麵 1 150", "牛肉麵 1 150")
        Finally
            Exec("UPDATE MENUITEM SET AvailTime = '' WHERE ItemName = '牛肉麵' AND TypeNo = 1")
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub ACategoryDiscountRoundsThePriceHalfUp()
        Exec("UPDATE MENUTYPE SET Discount = 85 WHERE TypeNo = 2")
        Try
            StartOrder()
            Press(Menu, "飲料")
            Order("咖啡", 2)
            ' 50 at 85 % is 42.5, rounded to 43.
            ExpectRows("咖啡 2 86")
        Finally
            Exec("UPDATE MENUTYPE SET Discount = 0 WHERE TypeNo = 2")
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub ASetMealTakesItsChoicesLevelByLevelWithinItsLimits()
        ' Two more levels of one choice each come with every set without being asked: a surcharge
        ' of 20 (ItemType A1, moved onto the set's price) and a soup.
        Exec("INSERT INTO MENUITEM (TypeNo, ItemNo, ItemName, ItemCode, ItemType, KPType, CtrlFlag, Remark, Price1) VALUES " &
             "(1101, 13, '加大', 'SOUP', 'A1', 'K1', 'LV3', '套餐A', 20), (1101, 19, '例湯', 'SOUP', '', 'K1', 'LV4', '套餐A', 0)")
        Try
            StartOrder()
            Press(Menu, "套餐")
            Order("套餐A")
            Dim oSet As Form = Dialog("fmSetAuto")
            Assert.Equal("套餐A", Text(oSet, "lblItemName"))
            Assert.Equal("1", Text(oSet, "txtSetQty"))
            Press(oSet, "cmdQtyAdd1")
            K.WaitFor(Function() oSet.Controls.Find("txtSetQty", True)(0).Text = "2")
            ' Level 1 allows one main per set, two for two sets.
            Press(oSet, "牛肉麵")
            K.WaitFor(Function() oSet.Controls.Find("txtQty01", True)(0).Text = "1")
            Press(oSet, "排骨飯")
            K.WaitFor(Function() FindButton(oSet, "紅茶") IsNot Nothing)
            Press(oSet, "cmdPrev")
            K.WaitFor(Function() FindButton(oSet, "牛肉麵") IsNot Nothing)
            Press(oSet, "牛肉麵")
            Dim oSure As Form = Dialog("frmSure")
            Assert.StartsWith("輸入的數量不符", Text(oSure, "txtMsg"))
            Press(oSure, "cmdOK")
            Press(oSet, "cmdNext")
            K.WaitFor(Function() FindButton(oSet, "紅茶") IsNot Nothing)
            Press(oSet, "紅茶")
            K.WaitFor(Function() oSet.Controls.Find("txtQty01", True)(0).Text = "1")
            Press(oSet, "紅茶")
            ExpectRows("套餐A 2 360", "牛肉麵 1 0", "排骨飯 1 0", "紅茶 2 0", "加大 2 0", "例湯 2 0")
            Assert.Equal({"", "(附)", "(附)", "(附)", "(附)", "(附)"}, K.Read(Function() Enumerable.Range(1, 6).Select(Function(i) CStr(K.Forms.fmList.fgTmp(i, 2))).ToArray()))
            ' Cancelling a set takes its row off again.
            Order("套餐A")
            Press(Dialog("fmSetAuto"), "cmdCancel")
            Idle()
            Assert.Equal(6, Rows.Length)
        Finally
            Exec("DELETE FROM MENUITEM WHERE ItemCode = 'SOUP'")
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub ANoteGoesOnTheSelectedRow()
        Try
            StartOrder()
            Press(Menu, "主餐")
            Order("牛肉麵")
            Order("排骨飯")
            ExpectRows("牛肉麵 1 150", "排骨飯 1 120")
            SelectRow(1)
            Press(Menu, "cmdItemNote")
            Dim oNote As Form = Dialog("fmItemNote")
            Dim Tick = Sub(psNote As String, pbOn As Boolean) K.Read(Function()
                                                                          oNote.Controls.Find("plItem", True)(0).Controls.OfType(Of CheckBox).First(Function(c) c.Visible AndAlso c.Text = psNote).Checked = pbOn
                                                                          Return True
                                                                      End Function)
            Tick("加辣", True)
            Tick("加麵", True)
            Assert.Equal("加辣.加麵", Text(oNote, "txtMenuNote"))
            Tick("加辣", False)
            Assert.Equal("加麵", Text(oNote, "txtMenuNote"))
            ' Free text from the keypad, at most 20 characters.
            Press(oNote, "cmdKB")
            Dim oKeys As Form = Dialog("frmANumKey")
            Press(oKeys, "cmdKeyX")
            Press(oKeys, "cmdKey2")
            Press(oKeys, "cmdOK")
            K.WaitFor(Function() oNote.Controls.Find("txtMenuNote", True)(0).Text = "加麵X2")
            Press(oNote, "cmdKB")
            oKeys = Dialog("frmANumKey")
            K.Read(Function()
                       oKeys.Controls.Find("txtKey", True)(0).Text = New String("A"c, 21)
                       Return True
                   End Function)
            Press(oKeys, "cmdOK")
            Dim oSure As Form = Dialog("frmSure")
            Assert.Equal("備註說明不能超過20碼", Text(oSure, "txtMsg"))
            Press(oSure, "cmdOK")
            K.WaitFor(Function() Not oSure.Visible)
            Assert.Equal("加麵X2", Text(oNote, "txtMenuNote"))
            Press(oNote, "cmdOK")
            ExpectRows("牛肉麵 1 150 加麵X2", "排骨飯 1 120")
        Finally
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub DeletingASetRowTakesItsAddOnsAndClearingEmptiesTheOrder()
        Try
            StartOrder()
            Press(Menu, "主餐")
            Order("牛肉麵")
            Press(Menu, "套餐")
            Order("套餐A")
            Dim oSet As Form = Dialog("fmSetAuto")
            Press(oSet, "牛肉麵")
            K.WaitFor(Function() FindButton(oSet, "咖啡") IsNot Nothing)
            Press(oSet, "咖啡")
            Press(Menu, "主餐")
            Order("排骨飯")
            ExpectRows("牛肉麵 1 150", "套餐A 1 160", "牛肉麵 1 0", "咖啡 1 0", "排骨飯 1 120")
            ' An add-on can't go on its own.
            SelectRow(3)
            Press(Menu, "cmdClearItem")
            Assert.StartsWith("附餐項無法單獨刪除", Message())
            Assert.Equal(5, Rows.Length)
            SelectRow(2)
            Press(Menu, "cmdClearItem")
            ExpectRows("牛肉麵 1 150", "排骨飯 1 120")
            Assert.Equal({"1", "2"}, K.Read(Function() {CStr(K.Forms.fmList.fgTmp(1, 0)), CStr(K.Forms.fmList.fgTmp(2, 0))}))
            Assert.Equal(270, K.Read(Function() K.Forms.fmList.getTotal))
            Press(Menu, "cmdClearAll")
            K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso Not K.Forms.fmList.Visible)
            Assert.Empty(Rows)
            Assert.Equal(0, K.Read(Function() K.Forms.fmList.getTotal))
        Finally
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub APreOrderIsPickedUpByItsNumber()
        Exec("INSERT INTO PO_H (OrderNo, ShipDate, Amt, UBNo) VALUES ('W-0037', '" & Now.ToString("yyyy\/MM\/dd") & "', 200, '12345678')",
             "INSERT INTO PO_I (OrderNo, ListNo, TypeNo, ItemName, KPType, ItemCode, Qty, Price, Amt, Remark) VALUES " &
                 "('W-0037', 1, 1, '牛肉麵', 'K1', 'A01', 1, 150, 150, '加辣'), ('W-0037', 2, 2, '紅茶', 'B1', 'B01', 2, 25, 50, '半糖')")
        Try
            For Each oCase In {New With {.No = "99", .Answer = "", .Rows = 0}, New With {.No = "37", .Answer = "cmdExit", .Rows = 0}, New With {.No = "37", .Answer = "cmdOK", .Rows = 2}}
                Press(Welcome, "cmdMPO_Pick2")
                Dim oKeys As Form = Dialog("frmNumKey")
                For Each cDigit As Char In oCase.No
                    Press(oKeys, "cmdNum" & cDigit)
                Next
                Press(oKeys, "cmdOK")
                Dim oSure As Form = Dialog("frmSure")
                If oCase.Answer = "" Then
                    Assert.Equal("沒有找到訂單號, 請清除重點" & vbCrLf & "0099", Text(oSure, "txtMsg"))
                    Press(oSure, "cmdOK")
                Else
                    Assert.Equal("訂單:W-0037" & vbCrLf & "金額:200" & vbCrLf & "統編:12345678", Text(oSure, "txtMsg"))
                    Press(oSure, oCase.Answer)
                End If
                If oCase.Rows = 0 Then
                    Idle()
                    Assert.Empty(Rows)
                    Done()
                End If
            Next
            ExpectRows("牛肉麵 1 150 加辣", "紅茶 2 50 半糖")
            Assert.Equal(200, K.Read(Function() K.Forms.fmList.getTotal))
            Assert.Equal("[外帶AM] 小計:", Text(List, "lblTbl"))
        Finally
            Exec("DELETE FROM PO_H WHERE OrderNo = 'W-0037'", "DELETE FROM PO_I WHERE OrderNo = 'W-0037'")
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub TheTaxIdTakesEightDigits()
        ' The tax ID screen opens before a payment when invoices are printed.
        Try
            K.Read(Function()
                       RALVENEX.bmDALBEZO.gbPrintInv = True
                       Return True
                   End Function)
            StartOrder()
            Press(Menu, "飲料")
            Order("咖啡")
            ExpectRows("咖啡 1 50")
            FreshDialogs()
            Press(Menu, "cmdLinePay")
            Dim oInv As Form = Dialog("fmSetInvoice")
            For Each cDigit As Char In "123456789"
                Press(oInv, "cmdNum" & cDigit)
            Next
            K.WaitFor(Function() oInv.Controls.Find("txtBNo", True)(0).Text = "23456789")
            Press(oInv, "cmdClear")
            For Each cDigit As Char In "1234567"
                Press(oInv, "cmdNum" & cDigit)
            Next
            Press(oInv, "cmdBNo")
            Assert.Equal("統一編號一定是八碼數字", Message())
            Press(oInv, "cmdNum8")
            Press(oInv, "cmdBNo")
            Press(Dialog("fmDalbezoMsg"), "cmdExit")
            Idle()
            Assert.Equal("12345678", K.Read(Function() RALVENEX.bmDALBEZO.gsBNo))
            ' None wanted: the number is cleared; back to the order: the number stays as it was.
            For Each sButton As String In {"cmdNoBNo", "cmdCancel"}
                K.Read(Function()
                           RALVENEX.bmDALBEZO.gsBNo = "87654321"
                           Return True
                       End Function)
                FreshDialogs()
                Press(Menu, "cmdLinePay")
                Press(Dialog("fmSetInvoice"), sButton)
                If sButton = "cmdNoBNo" Then Press(Dialog("fmDalbezoMsg"), "cmdExit")
                Idle()
                Assert.Equal(If(sButton = "cmdNoBNo", "", "87654321"), K.Read(Function() RALVENEX.bmDALBEZO.gsBNo))
            Next
            Assert.Equal({"咖啡 1 50"}, Rows)
        Finally
            K.Read(Function()
                       RALVENEX.bmDALBEZO.gbPrintInv = False
                       Return True
                   End Function)
            Done()
        End Try
    End Sub

    <Fact>
    Public Sub AnIdleOrderGoesBackToTheWelcomeScreen()
        Try
            Dim oMenu As Form = Menu()
            ' Left on the menu, and left on the quantity screen.
            For Each bDialog As Boolean In {False, True}
                StartOrder()
                Press(Menu, "主餐")
                Order("牛肉麵")
                ExpectRows("牛肉麵 1 150")
                If bDialog Then
                    Press(Menu, "排骨飯")
                    Dialog("fmDALBEZOInput")
                End If
                ' 200 s without a tap, past the 120 s the kiosk waits.
                K.Read(Function()
                           RALVENEX.bmDALBEZO.gsTime = Now.AddSeconds(-200)
                           Return True
                       End Function)
                K.WaitFor(Function() K.Forms.fmWelcome.Visible AndAlso K.Forms.fmWelcome.Enabled AndAlso Not K.Forms.fmList.Visible, 5)
                Assert.Empty(Rows)
                ' The dialog is closed; the menu form is hidden and kept for the next order.
                Assert.False(K.Read(Function() oMenu.Visible OrElse oMenu.IsDisposed OrElse Application.OpenForms.Cast(Of Form).Any(Function(f) f.Visible AndAlso f.Modal)))
                Assert.Same(oMenu, Menu)
            Next
        Finally
            Done()
        End Try
    End Sub

    ''' <summary>Runs xdotool on this display and returns what it prints.</summary>
    Private Shared Function Xdo(ByVal psArgs As String) As String
        Dim oInfo As New ProcessStartInfo("xdotool", psArgs)
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        Using oProc As Process = Process.Start(oInfo)
            Dim sOut As String = oProc.StandardOutput.ReadToEnd()
            oProc.WaitForExit()
            Return sOut.Trim()
        End Using
    End Function

    ''' <summary>The shown top-level windows.</summary>
    Private Shared Function TopWindows() As String()
        Return Xdo("search --maxdepth 1 --onlyvisible --name .*").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>Waits for a shown top-level window not in psKnown and returns it.</summary>
    Private Shared Function NewWindow(ByVal psKnown As String(), Optional ByVal psName As String = "") As String
        Dim dEnd As DateTime = Now.AddSeconds(30)
        Do
            Dim sNew As String = TopWindows().Except(psKnown).FirstOrDefault(
                Function(w) If(psName = "", Not {"", "mono"}.Contains(Xdo("getwindowname " & w)), Xdo("getwindowname " & w) = psName))
            If sNew IsNot Nothing OrElse Now > dEnd Then Return sNew
            Threading.Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>Taps a window at a point of the form's own layout (psX, psY), scaled as the window is to piWidth.</summary>
    Private Shared Sub TapAt(ByVal psWindow As String, ByVal piWidth As Integer, ByVal piX As Integer, ByVal piY As Integer)
        Dim dScale As Double = CInt(Xdo("getwindowgeometry --shell " & psWindow).Split(CChar(vbLf)).First(Function(l) l.StartsWith("WIDTH=")).Substring(6)) / piWidth
        Xdo("windowraise " & psWindow)
        Xdo("mousemove --window " & psWindow & " " & CInt(piX * dScale) & " " & CInt(piY * dScale) & " click 1")
    End Sub

    <Fact>
    Public Sub StaffLoginFromTheWelcomeScreensCornersEndsTheKiosk()
        ' The kiosk as a process of its own, started as run-kiosk.sh starts it, in a folder of its
        ' own (its C:\ folders there; ..\DB and ..\DAT are the tests' run folder's).
        Dim sDir As String = Path.Combine(K.TestDir, "staff")
        For Each sSub As String In {"C:/APClient", "C:/Image", "C:/CTK"}
            Directory.CreateDirectory(Path.Combine(sDir, sSub))
        Next
        For Each sPwd As String In {"9999", "1234"}
            Dim asKnown As String() = TopWindows()
            Dim oInfo As New ProcessStartInfo("mono", """" & Path.Combine(K.TestDir, "bin", "RALVENEX.exe") & """")
            oInfo.WorkingDirectory = sDir
            oInfo.UseShellExecute = False
            Dim oProc As Process = Process.Start(oInfo)
            Try
                Dim sWelcome As String = NewWindow(asKnown, "fmWelcome")
                Assert.NotNull(sWelcome)
                ' The left corner, then the right one (each label 92 wide at the top of the 640-wide form).
                asKnown = TopWindows()
                TapAt(sWelcome, 640, 40, 30)
                TapAt(sWelcome, 640, 600, 30)
                Dim sLogin As String = NewWindow(asKnown)
                Assert.NotNull(sLogin)
                ' Staff ID and password, each from its keypad (typed, as a scanner or keyboard does).
                For Each oField In {New With {.Y = 34, .Text = "001"}, New With {.Y = 90, .Text = sPwd}}
                    asKnown = TopWindows()
                    TapAt(sLogin, 412, 270, oField.Y)
                    Assert.NotNull(NewWindow(asKnown))
                    Threading.Thread.Sleep(1000)
                    Xdo("type " & oField.Text)
                    Xdo("key Return")
                    Dim dEnd As DateTime = Now.AddSeconds(10)
                    Do While TopWindows().Except(asKnown).Any() AndAlso Now < dEnd
                        Threading.Thread.Sleep(200)
                    Loop
                Next
                TapAt(sLogin, 412, 125, 194)
                ' A wrong password leaves the kiosk running; the right one ends it.
                Assert.Equal(sPwd = "1234", oProc.WaitForExit(If(sPwd = "1234", 20000, 3000)))
            Finally
                If Not oProc.HasExited Then oProc.Kill()
                oProc.WaitForExit()
            End Try
        Next
    End Sub

End Class
