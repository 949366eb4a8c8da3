' Uploads electronic-invoice data from text files to a SOAP invoice service, or, for the commands
' init, getnext and getterm, fetches store data or an invoice-number range, and then ends the
' process. The constructor calls initForm, which reads settings from the INI file and the
' registry, replaces _invClient with a client for the configured endpoint, and sets the shared
' fields _invDir, _officeid, _posno and _posid before any send method runs. Each sender reads one
' file, builds an XML string with writeLineXML, calls the service and passes the reply to
' CheckReturnCode. initForm deletes a source file only when that returns True, so failed files
' stay for the next run. The form is never shown, because every path through initForm ends with
' End.
Imports System.ServiceModel
Public Class fmMain
#Region " Declarations "

    ''' <summary>
    ''' Passed as the last argument of every service call. initForm appends the API password to the
    ''' initial value, so this field is only complete after initForm has reached that step.
    ''' </summary>
    Private _posid As String = "YOUR_POS_ID"
    Private _invtype As String = "03"  '發票型態,預設二聯式
    ''' <summary>
    ''' Customer number read from the BNO registry value, which GetStoreData writes during init.
    ''' Empty means init has not run, and any other command is refused. It is also the office id
    ''' used when an upload file name has no underscore.
    ''' </summary>
    Private _officeid As String = ""
    ''' <summary>
    ''' Read from the BK3/SYS/POSID registry value and sent as the machine number in every service
    ''' call.
    ''' </summary>
    Private _posno As String = "" '櫥櫃機機號
    ''' <summary>服務端點</summary>
    Dim _invClient As New SyvovexService.InvoiceAPIClient
    ''' <summary>
    ''' Error text file in the work folder. initForm deletes it at start, so it holds only the
    ''' messages of the current run, written by CheckReturnCode and GetInvNo.
    ''' </summary>
    Dim _errFile As String = ""
    ''' <summary>
    ''' Root invoice folder, with a trailing backslash after initForm. The ADD, Void and Unvoid
    ''' subfolders and the number and store files are addressed by appending their names directly.
    ''' </summary>
    Dim _invDir As String = ""
    ''' <summary>
    ''' Appended to _posid, and also written as the last field of invData.txt by GetStoreData.
    ''' </summary>
    Dim _apiPwd As String = "" 'API password
#End Region
#Region " API Form Utility "
    ''' <summary>
    ''' Runs the whole job as a one-shot command: it configures the client and folders, handles a
    ''' command-line mode, then uploads files folder by folder. Every path ends the process with
    ''' End, including the error path through ExitSub.
    ''' </summary>
    Private Sub initForm()
        ' Any untrapped error, including those from the send methods that have no handler of their
        ' own, is logged by ErrorProc and resumes at ExitSub, which ends the run.
        On Error GoTo ErrorSave
        ' Set only by the "du" argument. Without it, the run stops after the ADD uploads and the
        ' Void and Unvoid folders are not read.
        Dim lbDel As Boolean = False '是否有廢單檔
        Dim lsMsg As String = ""
        Dim lsBuf As String, lsPath As String
        Dim lsAddDir As String
        Dim lsArgs As String
        Dim lsStream As IO.Stream
        Dim lsBaseName As String
        Dim lsFiles As IEnumerable(Of String)                '清單      


        '設定LOG檔
        gINIFile = App.Path & "\" & App.EXEName & ".ini"

        ' Read through getIni from the INI file that gINIFile was just pointed at. An empty value
        ' falls back to the built-in address.
        Dim lsEP As String = getIni("EndPoint") '靜態伺服主機,不提供時請用動態
        If lsEP = "" Then
            lsEP = "https://invoice.syvovex.com.tw/InvoiceEntitySync/InvoiceAPI"
        End If
        ' Binding and address are built in code; only the EndPoint value in the INI file changes
        ' the target. An https address is sent over TLS.
        Dim binding As New System.ServiceModel.BasicHttpBinding(If(lsEP.StartsWith("https:", StringComparison.OrdinalIgnoreCase), System.ServiceModel.BasicHttpSecurityMode.Transport, System.ServiceModel.BasicHttpSecurityMode.None))
        binding.Name = "InvoiceAPIPortBinding"
        Dim endpoint As New System.ServiceModel.EndpointAddress(lsEP)
        ' All later calls (uploads, store query, number requests) go to lsEP through this client.
        _invClient = New SyvovexService.InvoiceAPIClient(binding, endpoint)


        ' Work folder for the log and error files, from the registry, with a fixed default. It is
        ' created if missing, so the log paths below are always usable.
        gWorkDir = GetSetting("SYS", "AP7", "WorkDir")
        If gWorkDir = "" Then
            gWorkDir = "C:\APClient"
        End If
        gWorkDir = AddBackslash(gWorkDir, "\")
        If Not DirExists(gWorkDir) Then
            IO.Directory.CreateDirectory(gWorkDir)
        End If

        gINIFile = App.Path & "\" & App.EXEName & ".ini"
        gLOGFile = gWorkDir & App.EXEName & ".log"
        gERRFile = gWorkDir & App.EXEName & ".err"
        _errFile = gWorkDir & App.EXEName & "Err.txt"

        ' Removing the previous run's error file means that an error file left behind after this
        ' run reflects only this run.
        If FileExists(_errFile) Then
            IO.File.Delete(_errFile)
        End If
        '發票檔目錄
        _invDir = GetSetting("BK3", "IP", "InvE_Dir")
        ' The invoice folder and its ADD subfolder are created if missing. Void and Unvoid are not
        ' created here.
        If Not DirExists(_invDir) Then
            IO.Directory.CreateDirectory(_invDir)
        End If
        _invDir = AddBackslash(_invDir, "\")
        If Not DirExists(_invDir & "ADD") Then
            IO.Directory.CreateDirectory(_invDir & "ADD")
        End If

        _posno = GetSetting("BK3", "SYS", "POSID")


        _officeid = GetSetting("BK3", "IP", "BNO")
        _apiPwd = GetSetting("BK3", "IP", "APIPassword")
        ' Done once per process. The process always ends, so the password is never appended twice.
        _posid = _posid & _apiPwd
        If Not DirExists(_invDir) Then
            WriteLog("發票檔目錄未設定" & _invDir)
            End
        End If

        ' The first argument selects the mode and is compared in lower case, so "INIT" and "init"
        ' behave the same. Each mode reads a second argument; if it is missing, an index error
        ' occurs and the run ends through ErrorSave.
        If My.Application.CommandLineArgs IsNot Nothing AndAlso My.Application.CommandLineArgs.Count > 0 Then
            Dim lsArray() As String
            Dim lsNextFile As String = ""
            Dim lsYear As String
            Dim lsTerm As String

            ' Only "init" may run before a customer number exists. The refusal is written to both
            ' the log and the per-run error file.
            If _officeid = "" Then
                If My.Application.CommandLineArgs(0).ToLower() <> "init" Then
                    lsMsg = "未設定客戶統編或未做過初始化"
                    WriteLog(lsMsg)
                    WriteText(lsMsg, _errFile, Nothing)
                    End
                End If
            End If
            Select Case My.Application.CommandLineArgs(0).ToLower()
                Case "init"

                    ' The second argument becomes the customer number, and the registry POS id
                    ' becomes the store id. A successful query stores BNO, so later runs pass the
                    ' _officeid checks.
                    GetStoreData(My.Application.CommandLineArgs(1), _posno)
                    End

                Case "getnext"
                    '取得下一組發票號碼
                    lsArray = Split(My.Application.CommandLineArgs(1), ",")
                    lsNextFile = _invDir & "invNOBENext.txt"
                    lsYear = lsArray(0)
                    lsTerm = lsArray(1)
                    GetInvNo(lsNextFile, lsYear, lsTerm)
                    End

                Case "getterm"
                    '取得指定期的發票號碼
                    lsArray = Split(My.Application.CommandLineArgs(1), ",")
                    ' Identical to getnext except for the output file name, so callers tell the
                    ' two results apart by file.
                    lsNextFile = _invDir & "invNextTerm.txt"
                    lsYear = lsArray(0)
                    lsTerm = lsArray(1)
                    GetInvNo(lsNextFile, lsYear, lsTerm)
                    End
                ' "du" does not end the run here. It falls through to the normal ADD upload and
                ' then also enables the Void and Unvoid processing below.
                Case "du"
                    lbDel = True

            End Select

        End If
        ' Repeats the customer-number check for runs started with no arguments, which skip the
        ' block above.
        If _officeid = "" Then
            lsMsg = "未設定客戶統編或未做過初始化"
            WriteLog(lsMsg)
            End
        End If
        lsAddDir = AddBackslash(_invDir, "\") & "ADD"
        ' Only *.txt files in ADD are uploaded. A file is deleted only after CheckReturnCode
        ' accepts the reply, so rejected or unparsable files are retried on every run.
        lsFiles = IO.Directory.EnumerateFiles(lsAddDir, "*.txt")
        '發票上傳
        For Each lsFile As String In lsFiles
            If SendInvoice(lsFile) Then
                IO.File.Delete(lsFile)
            End If
        Next
        If lbDel = False Then
            End
        End If

        '廢單處理
        lsFiles = IO.Directory.EnumerateFiles(AddBackslash(_invDir, "\") & "Void", "*.DEL")

        ' Both *.DEL and *.txt files in Void go through SendDelInv. The Void folder must exist
        ' when "du" is given; otherwise EnumerateFiles raises an error and the run ends through
        ' ErrorSave.
        For Each lsFile As String In lsFiles
            WriteLog("DEL:" & lsFile)
            If SendDelInv(lsFile) Then
                IO.File.Delete(lsFile)
            End If
        Next

        lsFiles = IO.Directory.EnumerateFiles(AddBackslash(_invDir, "\") & "Void", "*.txt")

        For Each lsFile As String In lsFiles
            If SendDelInv(lsFile) Then
                IO.File.Delete(lsFile)
            End If
        Next


        '折讓單處理
        lsFiles = IO.Directory.EnumerateFiles(AddBackslash(_invDir, "\") & "Unvoid", "*.RTN")

        ' Both *.RTN and *.txt files in Unvoid go through SendReturnInv, which sends them with
        ' UploadVoidInvoice. The Unvoid folder must also exist.
        For Each lsFile As String In lsFiles
            If SendReturnInv(lsFile) Then
                IO.File.Delete(lsFile)
            End If
        Next

        lsFiles = IO.Directory.EnumerateFiles(AddBackslash(_invDir, "\") & "Unvoid", "*.txt")

        For Each lsFile As String In lsFiles
            If SendReturnInv(lsFile) Then
                IO.File.Delete(lsFile)
            End If
        Next

        '----- 結束
ExitSub:
        On Error Resume Next
        End
        Exit Sub
' ErrorProc records the error under the name initForm, and control then resumes at ExitSub, where
' End stops the process.
ErrorSave:
        ErrorProc("initForm")
        Resume ExitSub
        Resume Next
    End Sub


#End Region

    ''' <summary>
    ''' The file name carries the target: "X1_AB00000001.txt" uploads invoice AB00000001 under
    ''' office id X1, while "AB00000001.txt" uses _officeid. Parts after the second underscore are
    ''' ignored. The first line of the file is the header; any later lines are item lines.
    ''' </summary>
    Private Function SendInvoice(psFile As String) As Boolean
        On Error GoTo ErrorSave
        Dim lsMsg As String = ""
        SendInvoice = False

        Dim lsBaseName As String = GetFileNameNoExt(GetFileName(psFile))
        Dim lsParts() As String = Split(lsBaseName, "_")
        Dim lsOfficeid As String = "" '發票存入的oid
        Dim lsInvoiceno As String = ""
        If lsParts.Length >= 2 Then
            lsOfficeid = lsParts(0)
            lsInvoiceno = lsParts(1)
        Else
            lsOfficeid = _officeid
            lsInvoiceno = lsBaseName
        End If
        ' GetFileText returns "" for a missing or unreadable file as well as an empty one. All
        ' three cases return False, so the file is kept.
        Dim lsData As String = GetFileText(psFile)
        If lsData = "" Then
            WriteLog("發票資料檔是空的")
            GoTo now
        End If
        Dim lsJSON As String
        Dim lsCRLF As String = vbCrLf
        Dim liTotal As Integer
        Dim lsCarrierID1 As String
        Dim lsCarrierID2 As String
        Dim liFreeAmt As Integer
        Dim lsProduct As String
        Dim lsSaleAmount As String
        Dim lsTaxAmount As String
        Dim lsTotalAmount As String = ""
        Dim lsRandomNO As String
        Dim lsreggo As String
        Dim lsPayWay As String
        Dim lsXXX As String = ""
        Dim lsInvoiceDate As String
        Dim lsBuyerAddress As String
        Dim lsBuyerIdentifier As String
        Dim lsInvoiceTime As String
        Dim lsNPOBAN As String
        Dim lsOrderID As String
        Dim lsFreeAmount As String
        Dim lsDonateMark As String
        Dim lsTaxType As String

        Dim lsIOT As String

        Dim lsCarrierType As String
        Dim lsItemName As String
        Dim lsProNO As String
        Dim lsDType As String = ""
        Dim lsProNOTemp As String = ""
        Dim lsXML As New Text.StringBuilder
        Dim a2() As String
        SendInvoice = False

        ' Lines are split on CRLF only. The first line must have at least 14 comma-separated
        ' fields; each later non-blank line is an item "name:quantity:price" with an optional
        ' fourth mark part.
        Dim lsArr() As String = Split(lsData, vbCrLf)
        Dim lsSplit() As String
        Dim lsQ As String = """"

        lsSplit = Split(lsArr(0), ",") '標頭列
        ' A short header returns False without uploading, so the file stays in ADD and is tried
        ' again on every run.
        If lsSplit.Length < 14 Then
            WriteLog("資料格式錯誤:" & psFile & " 欄位數少於14:" & lsSplit.Length)

            Exit Function
        End If

        lsInvoiceDate = Trim(lsSplit(0))
        lsInvoiceTime = Trim(lsSplit(1))

        lsOrderID = Trim(lsSplit(2)) '商品流水對應號(訂單號)
        lsBuyerIdentifier = Trim(lsSplit(3)) '會員帳號
        lsCarrierID1 = Trim(lsSplit(4)) '載具號碼
        lsNPOBAN = Trim(lsSplit(5)) ' nopban
        lsRandomNO = Trim(lsSplit(6)) '隨機亂數
        lsSaleAmount = Trim(lsSplit(7)) '銷售額
        lsTaxAmount = Trim(lsSplit(8)) '稅額
        lsTotalAmount = Trim(lsSplit(9)) '總計金額
        lsPayWay = Trim(lsSplit(10)) '付款方式
        lsCarrierType = Trim(lsSplit(11)) '載具類別
        lsItemName = Trim(lsSplit(12)) '品名
        lsFreeAmount = Trim(lsSplit(13)) '免稅額

        ' TaxType is chosen from the tax-free amount after ValFS conversion. With total 100: free
        ' 0 gives 1, free 100 gives 3, free 40 gives 9. Only type 9 sends the tax-free and
        ' zero-tax amounts, and only types 9 and 3 add a DType to each item.
        lsTaxType = "1" '應稅 '課稅別
        liFreeAmt = ValFS(lsFreeAmount) '免稅額
        liTotal = ValFS(lsTotalAmount)
        ' With start 1 and no count, Replace changes every dash, so "Y-M-D" becomes "Y/M/D". The
        ' same value is also sent as OrderDate.
        lsInvoiceDate = Replace(lsInvoiceDate, "-", "/", 1)
        If liFreeAmt > 0 Then
            If liFreeAmt = liTotal Then
                lsTaxType = "3"
            Else
                lsTaxType = "9"
            End If
        End If

        ' DonateMark starts at 2 and becomes 0 when a carrier type is given. A carrier type of "0"
        ' maps to 3J0002, and any other non-empty value maps to CQ0001. A non-empty NPOBAN then
        ' overrides the mark to 1, even when a carrier is present.
        lsDonateMark = "2"
        If lsCarrierType <> "" Then
            If lsCarrierType = "0" Then
                lsCarrierType = "3J0002"
            Else
                lsCarrierType = "CQ0001"
            End If

            lsDonateMark = "0" '載具
        End If
        If lsNPOBAN <> "" Then
            lsDonateMark = "1"
        End If
        ' Empty PayWay and RandomNumber fields are replaced by fixed defaults, so these elements
        ' are never sent empty.
        If lsPayWay = "" Then
            lsPayWay = "1" '現金
        End If
        If lsRandomNO = "" Then
            lsRandomNO = "1234"
        End If

        lsXML.Append("<?xml version=")
        lsXML.Append(lsQ)
        lsXML.Append("1.0")
        lsXML.Append(lsQ)
        lsXML.Append(" encoding=")
        lsXML.Append(lsQ)
        lsXML.Append("UTF-8")
        lsXML.Append(lsQ)
        lsXML.Append("?>")
        lsXML.Append(vbCrLf)

        lsXML.Append("<Invoice XSDVersion=")
        lsXML.Append(lsQ)
        lsXML.Append("2.8")
        lsXML.Append(lsQ)
        lsXML.Append(">")
        lsXML.Append(vbCrLf)

        ' The invoice number comes from the file name, not from the file contents.
        lsXML.Append(writeLineXML("InvoiceNumber", lsInvoiceNo))
        lsXML.Append(vbCrLf)
        '< InvoiceNumber > AU11006141 </ InvoiceNumber >
        lsXML.Append(writeLineXML("InvoiceDate", lsInvoiceDate))
        lsXML.Append(vbCrLf)
        '< InvoiceDate > 2013/05/21 </ InvoiceDate >

        lsXML.Append(writeLineXML("InvoiceTime", lsInvoiceTime))
        lsXML.Append(vbCrLf)
        '< InvoiceTime > 11:59:20 </ InvoiceTime >

        lsXML.Append(writeLineXML("OrderId", lsOrderID))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("OrderDate", lsInvoiceDate))
        lsXML.Append(vbCrLf)
        '  < OrderId > 20121105016 </ OrderId >

        '<!-- 買受人相關資訊開始 -->
        lsXML.Append(writeLineXML("BuyerIdentifier", lsBuyerIdentifier))
        lsXML.Append(vbCrLf)
        lsXML.Append(writeLineXML("BuyerName", ""))
        lsXML.Append(vbCrLf)
        lsXML.Append(writeLineXML("BuyerAddress", ""))
        lsXML.Append(vbCrLf)
        'Buyer_Address寫入空字串
        lsXML.Append(writeLineXML("BuyerPersonInCharge", ""))
        lsXML.Append(vbCrLf)
        lsXML.Append(writeLineXML("BuyerTelephoneNumber", ""))
        lsXML.Append(vbCrLf)
        '< BuyerTelephoneNumber > xx(xxx)xxx-xxx # XXX </ BuyerTelephoneNumber >
        lsXML.Append(writeLineXML("BuyerFacsimileNumber", ""))
        lsXML.Append(vbCrLf)
        '< BuyerFacsimileNumber > xx(xxx)xxx-xxx # XXX </ BuyerFacsimileNumber >
        lsXML.Append(writeLineXML("BuyerEmailAddress", ""))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("CheckNumber", RightFS(lsInvoiceNo, 3)))
        'CheckNumber 發票號碼後三碼
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("Remark", ""))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("InvoiceType", _invtype))
        lsXML.Append(vbCrLf)
        '< InvoiceType > 07 </ InvoiceType >

        lsXML.Append(writeLineXML("TaxType", lsTaxType))
        lsXML.Append(vbCrLf)
        '< TaxType > 1 </ TaxType >

        lsXML.Append(writeLineXML("DonateMark", lsDonateMark))
        lsXML.Append(vbCrLf)
        '< DonateMark > 2 </ DonateMark >

        lsXML.Append(writeLineXML("CarrierType", lsCarrierType))
        lsXML.Append(vbCrLf)
        '< CarrierType > 3J0002 </ CarrierType >


        lsXML.Append(writeLineXML("CarrierId1", lsCarrierID1))
        lsXML.Append(vbCrLf)
        '< CarrierId1 > FAITH211 </ CarrierId1 >

        lsXML.Append(writeLineXML("CarrierId2", lsCarrierID1))
        lsXML.Append(vbCrLf)
        '< CarrierId2 > FAITH211 </ CarrierId2 >

        lsXML.Append(writeLineXML("NPOBAN", lsNPOBAN))
        lsXML.Append(vbCrLf)
        '< NPOBAN > 123 </ NPOBAN >

        lsXML.Append(writeLineXML("RandomNumber", lsRandomNO))
        lsXML.Append(vbCrLf)
        '< RandomNumber > 1234 </ RandomNumber >

        lsXML.Append(writeLineXML("SaleAmount", lsSaleAmount))
        lsXML.Append(vbCrLf)
        '< SalesAmount > 105 </ SalesAmount > 

        If lsTaxType = "9" Then
            lsXML.Append(writeLineXML("FreeTaxSalesAmount", lsFreeAmount))
            lsXML.Append(vbCrLf)
            '< FreeTaxSalesAmount > 300,250 </ FreeTaxSalesAmount >

            lsXML.Append(writeLineXML("ZeroTaxSalesAmount", "0"))
            lsXML.Append(vbCrLf)
        End If
        lsXML.Append(writeLineXML("TaxAmount", lsTaxAmount))
        lsXML.Append(vbCrLf)
        '< TaxAmount > 5 </ TaxAmount >

        lsXML.Append(writeLineXML("TotalAmount", lsTotalAmount))
        lsXML.Append(vbCrLf)
        '< TotalAmount > 100,000,000 </ TotalAmount >

        lsXML.Append(writeLineXML("PayWay", lsPayWay))
        lsXML.Append(vbCrLf)
        '< PayWay > 1 </ PayWay >


        lsXML.Append("<Details>")
        lsXML.Append(vbCrLf)
        '<!-- 明細內容 -->
        '<!-- 明細可複製替換 -->
        If lsItemName = "" Then
            lsItemName = "餐飲費"
        End If
        Dim lsMarkType As String

        lsMarkType = ""
        ' Without item lines, a single item is sent with quantity 1 and the header total as both
        ' unit price and amount. An empty header item name falls back to the default name set just
        ' above.
        If lsArr.Length = 1 OrElse (String.IsNullOrEmpty(lsArr(1).Trim)) Then

            lsXML.Append("<ProductItem>")
            lsXML.Append(vbCrLf)
            lsXML.Append(writeLineXML("ProductionCode", "0000"))
            lsXML.Append(vbCrLf)
            '< ProductionCode > 0000 </ ProductionCode >
            lsXML.Append(writeLineXML("Description", lsItemName))
            lsXML.Append(vbCrLf)
            '< Description > 出租套房 1 月租金 </ Description >
            lsXML.Append(writeLineXML("Quantity", "1"))
            lsXML.Append(vbCrLf)
            '< Quantity > 1 </ Quantity >
            lsXML.Append(writeLineXML("Unit", ""))
            lsXML.Append(vbCrLf)
            '< Unit > 個 </ Unit >
            lsXML.Append(writeLineXML("UnitPrice", lsTotalAmount))
            lsXML.Append(vbCrLf)
            '< UnitPrice > 50,000 </ UnitPrice >
            lsXML.Append(writeLineXML("Amount", lsTotalAmount))
            lsXML.Append(vbCrLf)
            '< Amount > 50,000 </ Amount >
            lsXML.Append("</ProductItem>")
            lsXML.Append(vbCrLf)

        Else

            ' Item lines are read from the second line on. For "Cola:2:15" the quantity is 2, the
            ' price is 15 and the amount is 30. A line with fewer than three colon parts raises an
            ' index error, which goes to ErrorSave and leaves the file in place.
            For i As Integer = 1 To lsArr.Length - 1
                lsProduct = lsArr(i)
                If lsProduct.Trim = "" Then Continue For
                lsParts = Split(lsProduct, ":")
                lsItemName = lsParts(0)
                Dim lsQuantity As String = lsParts(1) '數量
                Dim lsPrice As String = lsParts(2) '單價
                lsMarkType = ""
                If lsParts.Length >= 4 Then
                    lsMarkType = lsParts(3) '註記單位
                End If

                '計算金額
                Dim ldAmount As Decimal = ValFS(lsQuantity) * Val(lsPrice)
                Dim lsAmount As String = ldAmount
                '輸出明細
                lsXML.Append("<ProductItem>")
                lsXML.Append(vbCrLf)
                lsXML.Append(writeLineXML("ProductionCode", "0000"))
                lsXML.Append(vbCrLf)
                '< ProductionCode > 0000 </ ProductionCode >
                lsXML.Append(writeLineXML("Description", lsItemName))
                lsXML.Append(vbCrLf)
                '< Description > 出租套房 1 月租金 </ Description >
                lsXML.Append(writeLineXML("Quantity", lsQuantity))
                lsXML.Append(vbCrLf)
                '< Quantity > 1 </ Quantity >
                lsXML.Append(writeLineXML("Unit", ""))
                lsXML.Append(vbCrLf)
                '< Unit > 個 </ Unit >
                lsXML.Append(writeLineXML("UnitPrice", lsPrice))
                lsXML.Append(vbCrLf)
                '< UnitPrice > 50,000 </ UnitPrice >
                lsXML.Append(writeLineXML("Amount", lsAmount))
                lsXML.Append(vbCrLf)
                '< Amount > 50,000 </ Amount >

                If lsTaxType = "9" OrElse lsTaxType = "3" Then
                    If lsMarkType = "NT" Then
                        lsXML.Append(writeLineXML("DType", "TN"))
                    Else
                        lsXML.Append(writeLineXML("DType", ""))
                    End If
                End If


                lsXML.Append("</ProductItem>")
                lsXML.Append(vbCrLf)

            Next i
        End If

        lsXML.Append("</Details>")
        lsXML.Append(vbCrLf)

        lsXML.Append("</Invoice>")

        lsMsg = ""

        ' The "localerrormsg" sentinel replaces the reply whenever the service call raises an
        ' error. CheckReturnCode then ends the whole process, so the remaining files wait for the
        ' next run.
        lsMsg = "localerrormsg"
        On Error Resume Next
        lsMsg = _invClient.UploadInvoice(lsXML.ToString, lsOfficeid, _posno, _posid)
        If Err.Number <> 0 Then
            lsMsg = "localerrormsg"
        End If
        On Error GoTo ErrorSave
        SendInvoice = CheckReturnCode(lsMsg, lsInvoiceno)
now:

        On Error Resume Next
ExitSub:
        Exit Function
' SendInvoice was set to False at the start, so an error path returns False and the caller keeps
' the file.
ErrorSave:
        ErrorSave("SendInvoice", "")
        Resume now
        Resume Next
    End Function
    ''' <summary>
    ''' A single comma-separated line is expected, with at least 6 fields: field 0 is not read, then
    ''' invoice date, buyer id, void date, void time and reason. There is no On Error handler, so an
    ''' error outside the service call reaches initForm's handler and ends the run.
    ''' </summary>
    Private Function SendReturnInv(psFile As String) As Boolean

        Dim lsBaseName As String = GetFileNameNoExt(GetFileName(psFile))
        Dim lsParts() As String = Split(lsBaseName, "_")
        Dim lsOfficeid As String = "" '發票存入的oid
        Dim lsInvoiceno As String = ""
        If lsParts.Length >= 2 Then
            lsOfficeid = lsParts(0)
            lsInvoiceno = lsParts(1)
        Else
            lsOfficeid = _officeid
            lsInvoiceno = lsBaseName
        End If
        Dim lsData As String = GetFileText(psFile)
        Dim lsJSON As String
        Dim lsMsg As String
        Dim lsInvDate As String
        Dim lsBuyerID As String
        Dim lsVoidDate As String
        Dim lsVoidTime As String
        Dim lsReason As String
        Dim lsCarrierID1 As String
        Dim lsCarrierID2 As String
        Dim liTax As Integer
        Dim lsProduct As String
        Dim lsSaleAmount As String
        Dim lsTaxAmount As String
        Dim lsRandomNO As String
        Dim lsreggo As String
        Dim lsPayWay As String
        Dim lsRem As String
        Dim lsFreeAmount As String

        Dim lsIOT As String

        Dim lsCarrierType As String
        Dim lsItemName As String
        Dim lsProNO As String
        Dim lsDType As String
        Dim lsProNOTemp As String
        Dim lsXML As New Text.StringBuilder

        SendReturnInv = False

        If lsData = "" Then
            WriteLog("發票資料檔是空的")
            Exit Function
        End If
        ' The whole file text is split on commas, so line breaks are not treated as separators.
        lsParts = lsData.Split(New Char() {","c})
        If lsParts.Length < 6 Then
            WriteLog("資料格式錯誤:" & psFile & " 欄位數少於6:" & lsParts.Length)
            Exit Function
        End If
        lsInvDate = Trim(lsParts(1)) '發票日期
        lsBuyerID = Trim(lsParts(2)) '買受人ID
        lsVoidDate = Trim(lsParts(3)) '作廢日期
        lsVoidTime = Trim(lsParts(4)) '作廢時間
        lsReason = Trim(lsParts(5)) '原因
        lsInvDate = Replace(lsInvDate, "-", "/", 1)
        lsVoidDate = Replace(lsVoidDate, "-", "/", 1)

        lsRem = ""
        If lsParts.Length >= 7 Then
            lsRem = Trim(lsParts(6)) '商品資料
        End If
        Dim lsQ As String = """"

        lsXML.Append("<?xml version=")
        lsXML.Append(lsQ)
        lsXML.Append("1.0")
        lsXML.Append(lsQ)
        lsXML.Append(" encoding=")
        lsXML.Append(lsQ)
        lsXML.Append("UTF-8")
        lsXML.Append(lsQ)
        lsXML.Append("?>")
        lsXML.Append(vbCrLf)


        lsXML.Append("<Invoice XSDVersion=")
        lsXML.Append(lsQ)
        lsXML.Append("2.8")
        lsXML.Append(lsQ)
        lsXML.Append(">")
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("InvoiceNumber", lsInvoiceno))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("InvoiceDate", lsInvDate))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("BuyerId", lsBuyerID))
        lsXML.Append(vbCrLf)
        lsXML.Append(writeLineXML("VoidDate", lsVoidDate))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("VoidTime", lsVoidTime))
        lsXML.Append(vbCrLf)


        lsXML.Append(writeLineXML("Reason", lsReason))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("Remark", ""))
        lsXML.Append(vbCrLf)


        lsXML.Append("</Invoice>")
        lsMsg = ""
        ' An exception from the service call is logged by WriteErr and turned into the sentinel,
        ' which CheckReturnCode handles by ending the process.
        Try
            lsMsg = _invClient.UploadVoidInvoice(lsXML.ToString, lsOfficeid, _posno, _posid)
        Catch ex As Exception
            WriteErr(ex, "SendReturnInv")
            lsMsg = "localerrormsg"
        End Try
        Return CheckReturnCode(lsMsg, lsInvoiceno)
    End Function

    ''' <summary>
    ''' 廢單處理
    ''' </summary>
    ''' <param name="psFile"></param>
    ''' <returns></returns>
    Private Function SendDelInv(psFile As String) As Boolean
        ' Reads a single comma-separated line of at least 4 fields (invoice date, cancel date,
        ' cancel time, buyer id) and sends a cancellation with a fixed reason text. The file name
        ' gives the office id and invoice number in the same way as in SendInvoice.
        On Error GoTo ErrorSave
        Dim lsData As String
        Dim lsMsg As String
        Dim lsDate As String
        Dim lsCarrierID1 As String
        Dim lsCarrierID2 As String
        Dim liTax As Integer
        Dim lsProduct As String
        Dim lsSaleAmount As String
        Dim lsTaxAmount As String
        Dim lsRandomNO As String
        Dim lsreggo As String
        Dim lsPayWay As String
        Dim lsTime As String
        Dim lsRem As String
        Dim lsBuyerID As String
        Dim lsOrderID As String
        Dim lsFreeAmount As String

        Dim lsIOT As String

        Dim lsCarrierType As String
        Dim lsItemName As String
        Dim lsProNO As String
        Dim lsDType As String

        Dim lsQ As String = """"
        Dim liTypeP As Integer
        Dim lsInvType As String = ""
        Dim lsFreeTaxSales As String
        Dim lsZeroTaxSales As String
        Dim lsTaxType As String = ""
        Dim liFreeAmount As Decimal
        Dim liAmount As Decimal
        Dim lsProNOTemp As String
        Dim lsPriceTATotal As String ' 總計金額
        Dim lsQuantity As String ' 數量 TEXT (至多18位)
        Dim lsPrice As String ' 單價 TEXT (至多18位)
        Dim lsXML As New Text.StringBuilder

        Dim lsBaseName As String
        SendDelInv = False

        lsBaseName = GetFileNameNoExt(GetFileName(psFile))
        Dim lsParts() As String = Split(lsBaseName, "_")
        Dim lsOfficeid As String = "" '發票存入的oid
        Dim lsInvoiceno As String = ""
        If lsParts.Length >= 2 Then
            lsOfficeid = lsParts(0)
            lsInvoiceno = lsParts(1)
        Else
            lsOfficeid = _officeid
            lsInvoiceno = lsBaseName
        End If
        lsData = GetFileText(psFile)
        If lsData = "" Then
            WriteLog("發票資料檔是空的")
            GoTo now
        End If
        lsParts = lsData.Split(New Char() {","c})
        ' This check leaves through Exit Function, not through now; both paths return False, so
        ' the file is kept.
        If lsParts.Length < 4 Then
            WriteLog("資料格式錯誤:" & psFile & " 欄位數少於4:" & lsParts.Length)
            Exit Function
        End If
        Dim lsInvDate As String
        Dim lsVoidDate As String
        Dim lsVoidTime As String

        lsInvDate = Trim(lsParts(0)) '發票日期
        lsVoidDate = Trim(lsParts(1)) '作廢日期
        lsVoidTime = Trim(lsParts(2)) 'time
        lsBuyerID = Trim(lsParts(3)) ' Buyer_Id 
        lsInvDate = Replace(lsInvDate, "-", "/", 1)
        lsVoidDate = Replace(lsVoidDate, "-", "/", 1)

        lsXML.Append("<?xml version=")
        lsXML.Append(lsQ)
        lsXML.Append("1.0")
        lsXML.Append(lsQ)
        lsXML.Append(" encoding=")
        lsXML.Append(lsQ)
        lsXML.Append("UTF-8")
        lsXML.Append(lsQ)
        lsXML.Append("?>")
        lsXML.Append(vbCrLf)


        lsXML.Append("<Invoice XSDVersion=")
        lsXML.Append(lsQ)
        lsXML.Append("2.8")
        lsXML.Append(lsQ)
        lsXML.Append(">")
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("InvoiceNumber", lsInvoiceno))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("InvoiceDate", lsInvDate))
        lsXML.Append(vbCrLf)

        lsXML.Append(writeLineXML("BuyerId", lsBuyerID))
        lsXML.Append(vbCrLf)

        ' 作廢日期, format:YYYY/MM/DD

        lsXML.Append(writeLineXML("CancelDate", lsVoidDate))
        lsXML.Append(vbCrLf)
        '< CancelDate > 2013/07/01 </ CancelDate >

        ' time hh:mm:ss
        lsXML.Append(writeLineXML("CancelTime", lsVoidTime))
        lsXML.Append(vbCrLf)
        '< CancelTime > 11:59:59 </ CancelTime >


        lsXML.Append(writeLineXML("Reason", "退貨"))
        lsXML.Append(vbCrLf)
        '< Reason > 退貨 </ Reason >
        ' 退回稅額文號(”OO年OO月份稅額繳款書”)

        lsXML.Append(writeLineXML("ReturnTaxDocumentNumber", ""))
        lsXML.Append(vbCrLf)
        '< ReturnTaxDocumentNumber > XX100/02 年 03 月 07 日 稅 額 繳 款 書 </ ReturnTaxDocumentNumber>
        lsXML.Append(writeLineXML("Remark", ""))
        lsXML.Append(vbCrLf)
        '< Remark > </ Remark >
        lsXML.Append("</Invoice>")

        lsMsg = ""
        '建立廢單,傳入,傳出參數要對照
        WriteLog("SendDelInv:" & lsXML.ToString)
        On Error Resume Next
        lsMsg = _invClient.UploadCancelInvoice(lsXML.ToString, lsOfficeid, _posno, _posid)
        If Err.Number <> 0 Then
            lsMsg = "localerrormsg"
        End If
        On Error GoTo ErrorSave
        SendDelInv = CheckReturnCode(lsMsg, lsInvoiceno)
now:

        On Error Resume Next
ExitSub:
        Exit Function
ErrorSave:
        ErrorSave("SendDelInv", "")
        Resume now
        Resume Next
    End Function

#Region " 捕取發票資料與發票號碼 "

    ''' <summary>
    ''' 取得門市資料
    ''' </summary>
    ''' <param name="psBNo">客戶統編</param>
    ''' <param name="psPOSID">門市id</param>
    ''' <returns></returns>
    Private Function GetStoreData(psBNo As String, psPOSID As String) As Boolean
        ' Returns True whether or not the service reports an error code. The registry and
        ' invData.txt change only when CheckReturnCode accepts the reply.
        On Error GoTo ErrorSave
        GetStoreData = False
        Dim lsMsg As String
        Dim lsQR As String

        ' Resume Next covers both the delete and the query. Deleting invData.txt first means a
        ' failed query leaves no stale store file.
        On Error Resume Next
        If FileExists(_invDir & "invData.txt") Then
            IO.File.Delete(_invDir & "invData.txt")
        End If
        lsMsg = _invClient.QueryOfficeInfo(psBNo, psPOSID, _posid)
        If Err.Number <> 0 Then
            lsMsg = "localerrormsg"
        End If
        On Error GoTo ErrorSave

        ' pbElseIsOK is True because a normal reply is store data rather than a status code. Only
        ' listed codes count as failure, and "localerrormsg" ends the process.
        If Not CheckReturnCode(lsMsg, psBNo & "/" & psPOSID, True) Then
            GetStoreData = True
        Else
            lsQR = GetTag(lsMsg, "QRCode")
            SaveSetting("BK3", "IP", "QRCode", lsQR)
            SaveSetting("BK3", "IP", "BNO", psBNo)
            ' One line is written: customer number, store id, QR value, five empty fields, then
            ' the API password.
            WriteText(psBNo & "," & psPOSID & "," & lsQR & ",,,,," & _apiPwd, _invDir & "invData.txt", Nothing)
            GetStoreData = True
        End If
now:

        On Error Resume Next
        Exit Function
ErrorSave:
        ErrorSave("GetStoreData", "")
        Resume now
        Resume Next
    End Function
    Private Function GetTag(psXMLData As String, psTag As String) As String
        On Error GoTo ErrorSave
        GetTag = ""
        Dim lsStart As String
        Dim lsT2 As String

        ' This expects the form <Tag>value</Tag> and takes the first match of the name anywhere in
        ' the text. For "<QRCode>AB</QRCode>": liOpenPos = 2, liClosePos = 12, start = 2 + 6 + 1 = 9, length
        ' = 12 - 9 - 1 = 2, giving "AB". A missing tag, or a closing tag found before the opening
        ' one, returns "".
        Dim liOpenPos As Integer = InStr(1, psXMLData, psTag)
        Dim liClosePos As Integer = InStr(1, psXMLData, "/" & psTag)
        If liOpenPos < 1 OrElse liOpenPos > liClosePos Then
            GoTo now
        End If

        lsStart = liOpenPos + Len(psTag) + 1
        GetTag = Mid(psXMLData, lsStart, liClosePos - lsStart - 1)

now:
        On Error Resume Next
        Exit Function
ErrorSave:
        ErrorSave("GetTag", "")
        Resume now
        Resume Next
    End Function
    ''' <summary>
    ''' 取得指定期別的新發票號碼 若已取得就直接取號碼<br/>
    ''' 要帶入:客戶統一編號及日期期別,可在init時取得設定
    ''' </summary>
    ''' <param name="psFile">放號碼檔名</param>
    ''' <param name="psYear">民國年4位</param>
    ''' <param name="psTerm">期別2碼奇數數字</param>
    ''' <returns></returns>
    Private Function GetInvNo(psFile As String, psYear As String, psTerm As String) As Boolean
        ' The number request has two steps. ApplyInvoiceNumber returns an application number,
        ' which is stored in BK35/IP/ApplyNo before TakeInvoiceNumber is called. If the take
        ' fails, the next run skips the apply and retries the take with the stored number.
        On Error GoTo ErrorSave
        GetInvNo = False
        Dim lsMsg As String = ""
        Dim lsOid As String 'SAVE DB USED, 預設8個零
        If FileExists(psFile) Then
            '看是否有拿到該期的序號,優先拿到舊序號

        End If
        '加上客戶編號,前8碼為總機號? 預設統編?8碼客戶編號
        psYear = ValFS(psYear) - 1911 '年要轉民國
        Dim lsApply As String
        Dim lsApplyNO As String = ""
        lsApplyNO = GetSetting("BK35", "IP", "ApplyNo") '保留第一次申請號碼
        lsApply = ""
        ' Errors in both service calls are caught here and become the sentinel, and
        ' CheckReturnCode ends the process when it sees the sentinel.
        On Error Resume Next
        If lsApplyNO = "" Then
            lsApply = _invClient.ApplyInvoiceNumber(psYear, psTerm, _officeid, _posno, _posid) '統編,機號
            If Err.Number <> 0 Then
                lsApply = "localerrormsg"
            End If
            ' An empty reply is logged to both the log and the error file and returns False
            ' without storing anything.
            If lsApply = "" Then
                lsMsg = "發票申請：沒有拿到回傳的申請號碼" & "-" & psYear & "/" & psTerm
                WriteLog(lsMsg, gLOGFile)
                WriteLog(lsMsg, _errFile)
                GoTo now
            End If
            WriteLog(lsApply)
            If Not CheckReturnCode(lsApply, psYear & "/" & psTerm, True) Then
                GetInvNo = True
                GoTo now
            End If

            lsApplyNO = lsApply

            SaveSetting("BK35", "IP", "ApplyNo", lsApplyNO)
        End If
        lsApply = _invClient.TakeInvoiceNumber(lsApplyNO, _officeid, _posno, _posid)
        If Err.Number <> 0 Then
            lsApply = "localerrormsg"
        End If
        On Error GoTo ErrorSave
        If lsApply = "" Then

            lsMsg = "發票申請：沒有拿到回傳的發票" & "-" & psYear & "/" & psTerm & "/" & lsApplyNO
            WriteLog(lsMsg, gLOGFile)
            WriteLog(lsMsg, _errFile)
            GoTo now
        End If
        WriteLog(lsApply)
        If Not CheckReturnCode(lsApply, psYear & "/" & psTerm, True) Then
            GetInvNo = False
            GoTo now
        End If
        '已取回發票號碼則reset 申請號碼
        SaveSetting("BK35", "IP", "ApplyNo", "")

        Dim lsArray() As String

        ' The reply is expected as "prefix;first;last". For "AB;00000001;00000050" the stored
        ' batch is "AB00000001,AB00000050,applyno,year,term". Fewer than three parts raises an
        ' error that goes to ErrorSave.
        lsArray = Split(lsApply, ";")
        Dim lsPrefix As String
        Dim lsFirstNo As String
        Dim lsLastNo As String
        Dim lsInvFile As String
        Dim lsAgrStr As String
        Dim lsBatch As String
        lsPrefix = lsArray(0)
        lsFirstNo = lsPrefix & lsArray(1)
        lsLastNo = lsPrefix & lsArray(2)
        lsBatch = lsFirstNo & "," & lsLastNo & "," & lsApplyNO & "," & psYear & "," & psTerm
        ' The same batch line goes to the NextBatch registry value and to psFile, whose name
        ' depends on the command.
        SaveSetting("BK3", "IP", "NextBatch", lsBatch)
        WriteText(lsBatch, psFile, Nothing)
        GetInvNo = True

now:
        On Error Resume Next
        Exit Function
ErrorSave:
        ErrorSave("GetInvNo", "")
        Resume now
        Resume Next
    End Function
#End Region
    ''' <summary>
    ''' Codes are matched case-insensitively. A True result makes the caller delete the source file,
    ''' so codes meaning the work is already done or can no longer be done (S2, C3, C4, C5, V3, V5)
    ''' return True and the file is not resent. With pbElseIsOK True, an unlisted reply counts as
    ''' success; the store query and number requests rely on this because their normal reply is
    ''' data, not a code.
    ''' </summary>
    Private Function CheckReturnCode(psMsg As String, Optional psInvNo As String = "", Optional pbElseIsOK As Boolean = False) As Boolean
        Dim lsError As String = ""
        Select Case psMsg.ToLower
            ' End terminates the process here, so no caller continues after a local communication
            ' error, and the remaining files are left for the next run.
            Case "localerrormsg"
                lsError = "IO錯誤(網路中斷、平台關閉或DNS未設定)"
                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                End
                Return False
            Case "invalid"
                lsError = "認證錯誤,發票號碼/上傳參數:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return False
            Case "error"
                lsError = "發票系統錯誤,發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return False
            Case "nodata"
                lsError = "發票申請:沒有拿到申請號碼/發票:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return False
            Case "s0"
                lsError = "上傳成功,發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            Case "c0"
                lsError = "上傳成功,作廢發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            Case "s1"
                lsError = "上傳失敗,發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return False
            Case "s2"

                lsError = "已上傳,發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            Case "c1"
                lsError = "上傳失敗,作廢發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return False
            Case "c3"
                lsError = "該發票已過申報期間,需填入核準作廢文號,作廢發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            Case "c4"
                lsError = "沒有該發票號碼可作廢,作廢發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            Case "c5"
                lsError = "該發票號碼已作廢,作廢發票號碼:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            Case "v1"
                lsError = "作廢取消上傳失敗:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return False
            Case "v2"
                lsError = "發票狀態為開立或折讓，無法取消作廢:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return False
            Case "v3"
                lsError = "該發票已過申報期間:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            Case "v4"
                lsError = "沒有該發票號碼可取消作廢:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return False
            Case "v5"
                lsError = "該發票號碼已經取消作廢:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            Case "v0"
                lsError = "作廢取消發票上傳成功:" & psInvNo

                WriteLog(lsError, gLOGFile)
                WriteLog(lsError, _errFile)
                Return True
            ' With pbElseIsOK False, an unlisted reply is a failure and its text is added to the
            ' message. With True, the select falls through to Return True without logging.
            Case Else
                If pbElseIsOK = False Then
                    lsError = "資料格式錯誤,發票號碼/上傳參數:" & psInvNo & " 代碼" & psMsg

                    WriteLog(lsError, gLOGFile)
                    WriteLog(lsError, _errFile)
                    Return False
                End If
        End Select
        Return True
    End Function
#Region " 工具函數 "

    ''' <summary>
    ''' Wraps psData in an element named psTag, so ("Quantity", "2") gives
    ''' "&lt;Quantity&gt;2&lt;/Quantity&gt;". The text is inserted exactly as given.
    ''' </summary>
    Private Function writeLineXML(psTag As String, psData As String)
        Return "<" & psTag & ">" & psData & "</" & psTag & ">"
    End Function

    ''' <summary>
    ''' 取得文字檔內容
    ''' </summary>
    ''' <param name="psFile"></param>
    ''' <returns></returns>
    Private Function GetFileText(psFile As String) As String
        ' Returns "" both for a missing file and for a read error, so callers cannot tell these
        ' cases from an empty file.
        If FileExists(psFile) = False Then
            Return ""
        End If
        ' Encoding.Default is used, so the upload files must be in the encoding that property
        ' gives on the machine running this program.
        Dim fs As New IO.StreamReader(psFile, System.Text.Encoding.Default)
        Try
            Dim s As String = ""
            s = fs.ReadToEnd
            fs.Close()

            Return s
        Catch ex As Exception

            If fs IsNot Nothing Then fs.Close()
            Return ""
        End Try
    End Function

#End Region

    ''' <summary>
    ''' initForm runs after InitializeComponent and ends the process itself, so the constructor does
    ''' not return to a caller and the form is never displayed.
    ''' </summary>
    Public Sub New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        initForm()
    End Sub

End Class
