' Drives cash hardware over serial ports: a note acceptor on COM1 driven by single-byte commands,
' a coin unit on COM6 using 5A 80 frames with a CRC, a note dispenser on COM5 using STX/ETX text
' frames, and a printer on RPT_PORT. Most public routines open their own port through bmBase,
' exchange bytes with PortPut and PortRead, and close the port at a shared exit label. AcceptPay
' polls both acceptors until the amount due is reached. CashDP gives change as 100 notes through
' Pay100, then as coins through PayCoin, pushing any shortfall down to the next smaller coin. The
' Check routines report device state, and QryDALBEZOStatus joins four of them.
Option Strict Off
Option Explicit On

Imports System.IO.Ports

Public Module bmRALVENEX

    ''' <summary>
    ''' One count per coin value. The field names follow the 50, 10, 5 and 1 coins that AcceptPay
    ''' and CashDP report through their separate ByRef counters.
    ''' </summary>
    Public Structure COIN_BOX
        Public C50 As Integer
        Public C10 As Integer
        Public C05 As Integer
        Public C01 As Integer
    End Structure

    ' CRC signature checksum
    Private moCRC As New CRC16CCITT(CRC16CCITT.InitialCRCValue.NonZero1)
    ''' <summary>
    ''' Wait limit in seconds for a payment session, compared against DateDiff in whole seconds.
    ''' AcceptPay sets it back to 90 before each session, so only L70Accept sees a value a caller
    ''' has changed.
    ''' </summary>
    Public giPayTimeOut As Integer = 90
    ''' <summary>
    ''' Printer port that CheckEpson always uses and that CheckEpsonERR uses when it is given no
    ''' port.
    ''' </summary>
    Private RPT_PORT As String = "COM3"
    ' What do the different statuses mean.  If the status is a fail status the unit will generally go
    ' into an error state with an error flag and may not execute some commands until that error is reset
    ' by a reset command represented by 01
    Private Const Status_Enable As String = "啟動"
    Private Const Status_Disable As String = "未啟動"
    Private Const Status_Other As String = "其它狀態"
    Private Const Status_Low As String = "紙鈔存量低"
    Private Const Status_Busy As String = "忙錄"
    Private Const Status_Error As String = "錯誤"
    Private Const Status_Unknow As String = "未知錯誤"
    Private Const Status_Ready As String = "正常"
    '
    ' This is the response value and what they actually mean.
    '
    'The rest of the bits in responses that are greater than F0 are expansion responses.  Each response will
    ' have its own values.
    '
    'enusre that none of the status above has the same value as these!
    '
    ' Some commands will by their nature get a response value of F0, these include Host reset etc.

    ' Standard responses
    Private Const SSP_RESPONSE_OK As Integer = &HF0
    ''' <summary>
    ''' Byte 3 of a coin unit reply is compared against these. The shown code acts only on OK (F0)
    ''' and COMMAND_NOT_PROCESSED (F5).
    ''' </summary>
    Private Const SSP_RESPONSE_UNKNOWN_COMMAND As Integer = &HF2
    Private Const SSP_RESPONSE_INCORRECT_PARAMETERS As Integer = &HF3
    Private Const SSP_RESPONSE_INVALID_PARAMETER As Integer = &HF4
    Private Const SSP_RESPONSE_COMMAND_NOT_PROCESSED As Integer = &HF5
    Private Const SSP_RESPONSE_SOFTWARE_ERROR As Integer = &HF6
    Private Const SSP_RESPONSE_CHECKSUM_ERROR As Integer = &HF7
    Private Const SSP_RESPONSE_FAILURE As Integer = &HF8
    Private Const SSP_RESPONSE_HEADER_FAILURE As Integer = &HF9
    Private Const SSP_RESPONSE_KEY_NOT_SET As Integer = &HFA
    Private Const SSP_RESPONSE_TIMEOUT As Integer = 255 '0xFF
    Private Const SSP_POLL_RESET As Integer = &HF1

    ''' <summary>
    ''' Byte 4 of a coin unit poll reply is compared against these codes. GetPay_COIN acts only on
    ''' SSP_POLL_CREDIT.
    ''' </summary>
    Private Const SSP_POLL_REJECTING As Integer = &HED
    Private Const SSP_POLL_REJECTED As Integer = &HEC
    ' Stacked status is different in different unit types. Hence the stack in progress 0xCC status is 
    ' sent to let the user know that the note is moving through the acceptor
    Private Const SSP_POLL_STACKING As Integer = &HCC
    Private Const SSP_POLL_DISPENSING As Integer = &HDA
    Private Const SSP_POLL_DISPENSED As Integer = &HD2
    Private Const SSP_POLL_READ As Integer = &HEF
    ''' <summary>
    ''' A coin credit. GetPay_COIN then reads byte 5 to pick the coin value.
    ''' </summary>
    Private Const SSP_POLL_CREDIT As Integer = &HEE
    Private Const SSP_POLL_STACKED As Integer = &HEB
    Private Const SSP_POLL_SAFE_JAM As Integer = &HEA
    Private Const SSP_POLL_UNSAFE_JAM As Integer = &HE9
    Private Const SSP_POLL_DISABLED As Integer = &HE8
    Private Const SSP_POLL_FRAUD_ATTEMPT As Integer = &HE6
    Private Const SSP_POLL_STACKER_FULL As Integer = &HE7
    Private Const SSP_POLL_CLEARED_FROM_FRONT As Integer = &HE1
    Private Const SSP_POLL_CLEARED_INTO_CASHBOX As Integer = &HE2
    Private Const SSP_POLL_BARCODE_VALIDATE As Integer = &HE5
    Private Const SSP_POLL_BARCODE_ACK As Integer = &HD1
    Private Const SSP_POLL_CASH_BOX_REMOVED As Integer = &HE3
    Private Const SSP_POLL_CASH_BOX_REPLACED As Integer = &HE4
    Private Const SSP_POLL_JAMMED As Integer = &HD5
    Private Const SSP_POLL_HALTED As Integer = &HD6
    Private Const SSP_POLL_FLOATING As Integer = &HD7
    Private Const SSP_POLL_FLOATED As Integer = &HD8
    Private Const SSP_POLL_TIMEOUT As Integer = &HD9
    Private Const SSP_POLL_INCOMPLETE_PAYOUT As Integer = &HDC
    Private Const SSP_POLL_INCOMPLETE_FLOAT As Integer = &HDD
    Private Const SSP_POLL_CASHBOX_PAID As Integer = &HDE
    Private Const SSP_POLL_COIN_CREDIT As Integer = &HDF
    Private Const SSP_POLL_EMPTYING As Integer = &HC2
    Private Const SSP_POLL_EMPTY As Integer = &HC3
    Private Const SSP_POLL_COINS_LOW As Integer = &HD3
    Private Const SSP_POLL_COINS_EMPTY As Integer = &HD4
    'added for Hopper/Encrypted protocol expansion poll codes:

    Private Const EXPANSION_POLL_HOPPER_COIN_INSUFFICIENT As Integer = &H81
    Private Const EXPANSION_POLL_HOPPER_JAM As Integer = &H82
    ''' <summary>
    ''' DumpCoin and PayCoin keep polling for as long as byte 4 of the reply equals this code.
    ''' </summary>
    Private Const EXPANSION_POLL_HOPPER_DISPENSING As Integer = &H83
    ''' <summary>
    ''' When the dispense poll ends on this code, PayCoin takes the number of coins paid from byte
    ''' 5.
    ''' </summary>
    Private Const EXPANSION_POLL_HOPPER_DISPENSED As Integer = &H84
    Private Const EXPANSION_POLL_HOPPER_ERROR As Integer = &HFD

    Private Const EXPANSION_POLL_UCAES_DISABLED As Integer = &H85
    Private Const EXPANSION_POLL_UCAES_SENSOR_PROBLEM As Integer = &H86
    Private Const EXPANSION_POLL_UCAES_FISHING As Integer = &H87
    Private Const EXPANSION_POLL_UCAES_ERROR As Integer = &HFC

    Private Const EXPANSION_POLL_NV11_ERROR As Integer = &HFB
    '
    Public Sub DumpCoin(psCoinType As String)

        ' Empties one coin channel on COM6. The coin value "1", "5", "10" or "50" picks a payout
        ' code, and the code is sent with command 0x73 and a CRC. The reply header is checked, and
        ' the unit is then polled every half second until it stops reporting hopper dispensing.
        ' Failures are logged, and a failed connection or an F5 refusal is also shown through
        ' frmMsg. Every path after the port opens ends at ErrExit, which closes the port.
        On Error GoTo errHandle

        Dim sMsg As String = ""
        Dim lPort As IntPtr
        Dim bData() As Byte, bResp() As Byte
        Dim dTime As DateTime
        ' 
        Dim bPayoutCode As Byte
        Dim bRC As Boolean = False
        Dim oCRC As CRC16CCITT

        Dim bBuf() As Byte
        ' 
        Dim iReadCount, iDataLen As Integer

        ' The port is opened at 115200 baud. If the open fails, the method logs, shows the message
        ' and goes to ErrExit, which also tries to close the unopened handle.
        If Not bmBase.PortOpen("COM6", lPort, 115200, 0, 1000) Then
            sMsg = bmBase._T("連接退幣機失敗", "") & "COM6"
            bmBase.WriteLog(sMsg)
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ErrExit
        End If

        sMsg = bmBase._T("連接退幣機:", "") & "COM6"
        bmBase.WriteLog(sMsg)

        'Setup CRC for COIN EApp Test, Eapp Need append 2 char
        oCRC = New CRC16CCITT(CRC16CCITT.InitialCRCValue.NonZero1)

        '
        Select Case psCoinType
            ' The four codes differ only in the high digit, 1 to 4. These are the same channel
            ' digits PayCoin uses for the 1, 5, 10 and 50 coins. Any other value ends the call
            ' without sending anything.
            Case "1"   ' (Pay coin to cashbox)
                bPayoutCode = &H1A   ' (the channel in the table to pay from)
            Case "5"
                bPayoutCode = &H2A
            Case "10"
                bPayoutCode = &H3A
            Case "50"
                bPayoutCode = &H4A

            Case Else
                GoTo ErrExit
        End Select

        iReadCount = 0
        ' Read Buff()
        ReDim bBuf(12)

        Dim bCrcBuffer As Byte()
        Dim bSendBuffer As Byte()

        '
        ' Setup the SSP header using the SSP Address 
        ' Number of bytes which will follow
        ' Command to move the selected channel to the cashbox
        ' The channel from which to payout
        bCrcBuffer = {&H80, &H2, &H73, bPayoutCode}
        '
        ' Try and calculate a CRC for the message
        bSendBuffer = oCRC.ComputeCheckSumBytes(bCrcBuffer)

        ' Now send the poll string re-using the crc buffer
        bSendBuffer = {&H5A, &H80, &H2, &H73, bPayoutCode, bSendBuffer(0), bSendBuffer(1)}
        ' The frame sent is 5A, then the four bytes the CRC was computed over, then the first two
        ' checksum bytes. The leading 5A is not covered by the checksum.
        bmBase.PortPut(lPort, bSendBuffer)
        dTime = Now()
        bmBase.WriteLog("DumpCoin=>" & psCoinType)
        bmBase.WriteLog("傳送指令:" & bmBase.HexDumpA(bSendBuffer, 10, " "))

        '
        ReDim bResp(10)
        ' The first six reply bytes hold the 5A 80 header, the length, the status and two more
        ' bytes. The remainder is read separately in the next step.
        bmBase.PortRead(lPort, bBuf, 6, iReadCount)

        ' A short reply or a wrong header abandons the dump before the polling loop.
        If iReadCount < 6 Then
            bmBase.WriteLog("DumpCoin_ERRMSG:" & bmBase.HexDumpA(bBuf, 10, " "))
            GoTo ErrExit
        ElseIf bBuf(0) = &H5A And bBuf(1) = &H80 Then
        Else
            bmBase.WriteLog("DumpCoin_ERRMSG:" & bmBase.HexDumpA(bBuf, 10, " "))
            GoTo ErrExit
        End If

        bmBase.WriteLog("DumpCoin:" & bmBase.HexDumpA(bBuf, 10, " "))
        iDataLen = bBuf(2) - 1
        If iDataLen > 0 Then
            bmBase.PortRead(lPort, bResp, iDataLen, iReadCount)
            bmBase.WriteLog("DumpCoin:(" & iDataLen & ")" & bmBase.HexDumpA(bResp, 10, " "))
        End If

        ' F5 means the unit did not process the payout. The operator sees the message because
        ' DumpCoin is run interactively.
        If bBuf(3) = SSP_RESPONSE_COMMAND_NOT_PROCESSED Then
            sMsg = "PayCoin_ERROR(F5):請檢查錢箱狀態燈號是否為綠燈"
            bmBase.WriteLog(sMsg)
            frmMsg.ShowMsg(sMsg, "", False)
            GoTo ErrExit
        End If

        '
        '
        bSendBuffer = {&H5A, &H80, &H1, &H7, &H12, &H2}
        ' The poll frame is fixed, including its checksum bytes 12 02. GetPay_COIN, CheckCoinERR
        ' and PayCoin send the same frame. There is no time limit: the loop ends only on a
        ' non-dispensing reply, a short read or a bad header.
        Do
            bmBase.Pause(0.5)
            bmBase.WriteLog("DumpCoin_QueryCmd:" & bmBase.HexDumpA(bSendBuffer, 10, " "))
            bmBase.PortPut(lPort, bSendBuffer)

            iReadCount = 0
            ' Both buffers are cleared each round. A short read then leaves zeros, so byte 4
            ' cannot still hold the dispensing code from the previous reply.
            Array.Clear(bBuf, 0, bBuf.Length)
            Array.Clear(bResp, 0, bResp.Length)
            bmBase.PortRead(lPort, bBuf, 6, iReadCount)
            If iReadCount < 6 Then
                bmBase.WriteLog("DumpCoin_ERRMSG:不足六碼-" & bmBase.HexDumpA(bBuf, 10, " "))
                GoTo ErrExit
            ElseIf bBuf(0) = &H5A And bBuf(1) = &H80 Then
            Else
                bmBase.WriteLog("DumpCoin_ERRMSG:Header不是5A 80 -" & bmBase.HexDumpA(bBuf, 10, " "))
                GoTo ErrExit
            End If
            bmBase.WriteLog("DumpCoin_Query:" & bmBase.HexDumpA(bBuf, 10, " "))
            iDataLen = bBuf(2) - 1
            If iDataLen > 0 Then
                bmBase.PortRead(lPort, bResp, iDataLen, iReadCount)
                bmBase.WriteLog("DumpCoin_Query:(" & iDataLen & ")" & bmBase.HexDumpA(bResp, 10, " "))
            End If

        Loop While bBuf(4) = EXPANSION_POLL_HOPPER_DISPENSING

        bmBase.WriteLog("退幣完成")

' Shared exit. Errors are ignored from here on, so a failing PortClose cannot jump back into
' errHandle and loop.
ErrExit:
        On Error Resume Next
        ' 
        bRC = bmBase.PortClose(lPort)

        ' The close result comes from bmBase.PortClose. A failure is shown to the operator and the
        ' success log line is skipped.
        If Not bRC Then
            sMsg = bmBase._T("中斷退幣機的連接失敗", "")
            bmBase.WriteLog(sMsg)
            frmMsg.ShowMsg(sMsg, "", False)
            Exit Sub
        End If

        sMsg = bmBase._T("中斷退幣機的連接", "")
        bmBase.WriteLog(sMsg)

        Exit Sub
' Errors raised anywhere above are logged by ErrorProc and then routed through ErrExit, so the
' port is still closed.
errHandle:
        bmBase.ErrorProc("DumpCoin")
        GoTo ErrExit

        Resume Next
    End Sub


    '''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''
    Private Function Enable_L70(piPtr As IntPtr, ByRef psErrMsg As String) As Boolean
        ' Switches the note acceptor on. It sends 3E, waits one second, then sends the status
        ' query 0C and reads one byte. Success depends only on PortRead returning True; the byte
        ' read is logged, not checked. psErrMsg is written only when an exception reaches
        ' errHandle.
        On Error GoTo errHandle

        Dim sMsg As String = ""
        Dim bData() As Byte
        Dim iReadCount As Integer
        Dim bRC As Boolean = False

        bData = New Byte(10) {}

        iReadCount = 0
        iReadCount = 0

        Array.Clear(bData, 0, bData.Length)

        Dim bCmd As Byte()

        '02. 啟用L70
        ReDim bCmd(0)
        ' Start machine
        bCmd(0) = &H3E

        ' The one-second pause gives the acceptor time to act on 3E before the status query.
        bmBase.PortPut(piPtr, bCmd)
        bmBase.Pause(1)


        ReDim bCmd(0)
        bCmd(0) = &HC

        bmBase.PortPut(piPtr, bCmd)
        bmBase.DoEvents()

        bmBase.Pause(0.1)

        ' A False result here is logged but not passed back through psErrMsg, so the caller gets
        ' False with its message unchanged.
        If Not bmBase.PortRead(piPtr, bData, 1, iReadCount) Then

            sMsg = "資料讀取錯誤-Enable CheckStatus"
            bmBase.WriteLog(sMsg)
        Else
            bmBase.WriteLog("L70 Enabled status: " & bmBase.HexDumpA(bData, 10, " "))
            bRC = True
        End If

ErrExit:
        On Error Resume Next

        Enable_L70 = bRC

        Exit Function
errHandle:
        psErrMsg = sMsg
        bmBase.ErrorSave("Enable_L70", "")
        GoTo ErrExit

        Resume Next
    End Function

    Private Function Disable_L70(piPtr As IntPtr) As Boolean
        ' Switches the note acceptor off by sending the single byte 5E. No reply is read, and the
        ' result is True unless PortPut raises an error. CheckL70 sends the same byte and reads 5E
        ' back as the off state.
        On Error GoTo errHandle

        Dim sMsg As String = ""
        Dim bData() As Byte, bCmd As Byte()
        Dim iReadCount As Integer
        Dim bRC As Boolean = False

        bData = New Byte(10) {}

        iReadCount = 0
        iReadCount = 0

        Array.Clear(bData, 0, bData.Length)

        ' 停用L70
        ReDim bCmd(0)
        ' Stop machine
        bCmd(0) = &H5E

        bmBase.PortPut(piPtr, bCmd)
        bRC = True

ErrExit:
        On Error Resume Next

        Disable_L70 = bRC

        Exit Function
errHandle:
        bmBase.ErrorSave("Disable_L70", "")
        GoTo ErrExit

        Resume Next
    End Function

    Private Function GetPay_L70(piPtr As IntPtr, ByRef piPaidAmt As Integer, ByRef psErrMsg As String) As Boolean
        ' Polls the note acceptor once for an inserted note. If nothing arrives, the result is
        ' True, piPaidAmt is 0 and psErrMsg is "0", so AcceptPay treats an idle acceptor as
        ' normal. When bytes arrive, the method answers with byte 0x02. It then maps 81 40, 81 41,
        ' 81 42 and 81 43 to 100, 200, 500 and 1000; for example 81 42 gives 500. If the first
        ' byte is 0x81 but the second is not listed, the result is True with 0. Any other first
        ' byte gives False with a message.
        On Error GoTo errHandle

        Dim sMsg As String = ""
        Dim bData() As Byte
        Dim bRC As Boolean = False
        Dim iReadCount As Integer
        Dim bCmd As Byte()

        piPaidAmt = 0

        bData = New Byte(10) {}
        iReadCount = 0

        iReadCount = 0

        Array.Clear(bData, 0, bData.Length)

        bmBase.PortRead(piPtr, bData, 2, iReadCount)

        ' Up to two bytes are requested. A count of zero is the normal "no note yet" answer.
        If iReadCount = 0 Then

            psErrMsg = "0"
            bRC = True

            GoTo ErrExit
        End If

        '
        ReDim bCmd(0)
        ' The 0x02 reply is sent for every non-empty read, before the bytes are checked, including
        ' replies that are then rejected.
        bCmd(0) = 2
        bmBase.PortPut(piPtr, bCmd)

        bmBase.WriteLog("L70 Get Pay Data  : " & bmBase.HexDumpA(bData, 10, " "))

        If bData(0) = EXPANSION_POLL_HOPPER_COIN_INSUFFICIENT Then
            If bData(1) = &H40 Then
                piPaidAmt = 100
            End If
            If bData(1) = &H41 Then
                piPaidAmt = 200
            End If

            If bData(1) = &H42 Then
                piPaidAmt = 500
            End If

            If bData(1) = &H43 Then
                piPaidAmt = 1000
            End If
        Else
            sMsg = "L70未返回正確訊息"
            bmBase.WriteLog(sMsg)
            bmBase.WriteLog(bmBase.HexDumpA(bData, 10, " "))

            psErrMsg = sMsg
            GoTo ErrExit
        End If

        bRC = True
ErrExit:
        On Error Resume Next

        GetPay_L70 = bRC
        Exit Function
errHandle:
        psErrMsg = sMsg
        bmBase.ErrorSave("GetPay_L70", "")
        GoTo ErrExit

        Resume Next
    End Function

    '''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''
    Public Function Enable_COIN(ByVal piPtr As IntPtr, ByRef psErrMsg As String) As Boolean

        ' Switches the coin unit to accepting with the fixed frame 5A 80 01 0A 3F 82, reads up to
        ' 14 bytes and logs them. The reply is not checked, so the result is True unless an
        ' exception is raised.
        On Error GoTo errHandle

        Dim sMsg As String = ""
        Dim bData() As Byte, bCmd As Byte()
        Dim iReadCount As Integer
        Dim bRC As Boolean = False

        bCmd = {&H5A, &H80, &H1, &HA, &H3F, &H82}
        bmBase.PortPut(piPtr, bCmd)

        bData = New Byte(14) {}
        iReadCount = 0

        bmBase.PortRead(piPtr, bData, 14, iReadCount)
        bmBase.WriteLog("Enable_GetBytes:" & iReadCount & "=>" & bmBase.HexDumpA(bData, 10, " "))

        bRC = True

ErrExit:
        On Error Resume Next

        Enable_COIN = bRC

        Exit Function
errHandle:
        psErrMsg = sMsg
        bmBase.ErrorSave("Enable_COIN", "")
        GoTo ErrExit

        Resume Next
    End Function

    '''''''''''''''''''''''''''''''''''''''''
    '''''''''''''''''''''''''''''''''''''''''
    Private Function Disable_COIN(ByVal piPtr As IntPtr) As Boolean

        ' Sends the fixed frame with command 09 and checksum 35 82, and reads up to 10 bytes.
        ' Length 01 with status F0 is logged as OK, and anything else is logged with its byte
        ' count. Either way the result is True unless an exception is raised.
        On Error GoTo errHandle

        Dim sMsg As String = ""
        Dim bData() As Byte, bCmd As Byte()
        Dim iReadCount As Integer
        Dim bRC As Boolean = False

        bCmd = {&H5A, &H80, &H1, &H9, &H35, &H82}
        bmBase.PortPut(piPtr, bCmd)

        bData = New Byte(10) {}
        iReadCount = 0
        bmBase.PortRead(piPtr, bData, 10, iReadCount)

        If bData(2) = &H1 And bData(3) = SSP_RESPONSE_OK Then
            bmBase.WriteLog("Disable_COIN: OK")
        Else
            bmBase.WriteLog("Disable_COIN: Get= " & iReadCount & "Bytes, " & bmBase.HexDumpA(bData, 10, " "))
        End If

        bRC = True

ErrExit:
        On Error Resume Next
        Disable_COIN = bRC

        Exit Function
errHandle:
        bmBase.ErrorSave("Disable_COIN", "")
        GoTo ErrExit

        Resume Next
    End Function

    Private Function GetPay_COIN(piPtr As IntPtr, ByRef piPaidAmt As Integer, ByRef psErrMsg As String) As Boolean
        ' Sends one coin poll and reads it. There are five outcomes. No bytes gives True with 0. A
        ' wrong header gives False. A bare 01 F0 reply gives True with 0. Event EE with byte 5 of
        ' 10, 20, 30 or 40 gives True with 1, 5, 10 or 50. Anything else gives False with a
        ' message. The early Exit Function paths skip ErrExit, so the result keeps its default of
        ' False.
        On Error GoTo errHandle

        Dim sMsg As String = ""
        Dim bData() As Byte, bResp() As Byte
        Dim bRC As Boolean = False, iReadCount As Integer

        Dim bCmd As Byte()
        '
        Dim iBufferCount As Integer

        piPaidAmt = 0

        bData = New Byte(10) {}
        iReadCount = 0

        bCmd = {&H5A, &H80, &H1, &H7, &H12, &H2}
        bmBase.PortPut(piPtr, bCmd)

        iReadCount = 0
        '
        ReDim bResp(10)
        bmBase.PortRead(piPtr, bData, 6, iReadCount)

        ' An empty read is not an error, because AcceptPay polls this often while no coin is being
        ' inserted.
        If iReadCount = 0 Then
            bmBase.WriteLog("GetPay_COIN:沒資料")
            psErrMsg = "沒收到資料"
            bRC = True
            GoTo ErrExit

        ElseIf bData(0) = &H5A And bData(1) = &H80 Then
        Else
            bmBase.WriteLog("GetPay_COIN_ERRMSG:" & bmBase.HexDumpA(bData, 10, " "))
            Exit Function
        End If

        '
        If bData(2) = &H1 And bData(3) = SSP_RESPONSE_OK Then
            bmBase.WriteLog("GetPay_COIN:回應正常:01 F0")
            bRC = True
            GoTo ErrExit
        End If

        bmBase.WriteLog("GetPay_COIN:" & bmBase.HexDumpA(bData, 10, " "))

        ' The rest of the reply is read before the event is parsed, so it does not stay queued for
        ' the next poll.
        iBufferCount = bData(2) - 1
        If iBufferCount > 0 Then
            bmBase.PortRead(piPtr, bResp, iBufferCount, iReadCount)
            bmBase.WriteLog("GetPay_COIN:(" & iBufferCount & ")" & bmBase.HexDumpA(bResp, 10, " "))
        End If

        ' The event and coin value are taken from the first six bytes. bResp is only logged.
        If bData(4) = SSP_POLL_CREDIT Then
            If bData(5) = &H10 Then
                piPaidAmt = 1
                bRC = True
                GoTo ErrExit
            End If
            If bData(5) = &H20 Then
                piPaidAmt = 5
                bRC = True
                GoTo ErrExit
            End If
            If bData(5) = &H30 Then
                piPaidAmt = 10
                bRC = True
                GoTo ErrExit
            End If
            If bData(5) = &H40 Then
                piPaidAmt = 50
                bRC = True
                GoTo ErrExit
            End If
            sMsg = "解析資料不合規格"
            bmBase.WriteLog("GetPay_COIN:" & sMsg)
            psErrMsg = sMsg
            Exit Function

        Else

            sMsg = "錢幣機未返回正確訊息"
            bmBase.WriteLog("GetPay_COIN:" & sMsg)
            psErrMsg = sMsg
            Exit Function

        End If

ErrExit:
        On Error Resume Next
        '
        GetPay_COIN = bRC

        Exit Function
errHandle:
        psErrMsg = sMsg
        bmBase.ErrorSave("GetPay_COIN", "")
        GoTo ErrExit

        Resume Next
    End Function

    Public Function AcceptPay(piCheckAmt As Integer, ByRef piPaidAmt As Integer,
                       ByRef piC50 As Integer, ByRef piC10 As Integer,
                       ByRef piC05 As Integer, ByRef piC01 As Integer,
                       Optional ByRef poLabel As Windows.Forms.Control = Nothing) As Boolean

        ' Collects piCheckAmt from the note acceptor on COM1 and the coin unit on COM6. It opens
        ' both ports and enables the coin unit, then the note acceptor. Every 0.1 s it polls for
        ' one note and then drains coin polls until one is empty. Once the total is reached, it
        ' disables the coin unit and keeps polling for coins still in transit. The coin counters
        ' are only incremented, so the caller must zero them first. piPaidAmt can end above
        ' piCheckAmt, because a note or coin is counted whole.
        On Error GoTo errHandle

        Dim bRC As Boolean = False
        Dim lPort_COIN As IntPtr
        Dim lPort_L70 As IntPtr
        Dim dTime As DateTime
        Dim iGotAmt As Integer
        Dim sMsg As String = ""

        Dim bShowLabel As Boolean = False
        Dim bEnableCoin, bEnableL70 As Boolean
        '
        bEnableCoin = False
        '
        bEnableL70 = False
        '
        If poLabel Is Nothing Then
        Else
            bShowLabel = True
        End If

        ' An amount of zero returns True at once, leaving piPaidAmt as the caller passed it and
        ' sending nothing to either device.
        If piCheckAmt = 0 Then
            bRC = True
            GoTo PortErr
        Else
            piPaidAmt = 0
        End If

        '
        If Not bmBase.PortOpen("COM1", lPort_L70, 9600, 2, 500) Then
            '連接L70失敗
            sMsg = bmBase._T("連接紙鈔機失敗", "") & "COM1"
            ' If the note acceptor port cannot be opened, neither device has been enabled yet.
            ' PortErr then only closes the handles.
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If
        '
        If Not bmBase.PortOpen("COM6", lPort_COIN, 115200, 0, 500) Then
            sMsg = bmBase._T("連接退幣機失敗:", "") & "COM6"
            bmBase.WriteLog(sMsg)
            '
            GoTo PortErr
        End If
        '
        bmBase.WriteLog("AcceptPay_PortOpen.")
        '
        ' Workaround
        bEnableCoin = False
        '
        bEnableL70 = False
        '
        '
        bmBase.WriteLog("AcceptPay_Enable_COIN.")
        ' The coin unit is enabled first. If enabling the note acceptor fails afterwards,
        ' bEnableCoin is already True, so PortErr switches the coin unit off again.
        If Not Enable_COIN(lPort_COIN, sMsg) Then
            sMsg = bmBase._T("啟用收幣模組失敗:", "") & sMsg
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If
        '
        bEnableCoin = True
        '
        bmBase.WriteLog("AcceptPay_Enable_L70.")
        ' sMsg carries the inner message into the log line and, on failure, into the label shown
        ' by PortErr.
        If Not Enable_L70(lPort_L70, sMsg) Then
            sMsg = bmBase._T("啟用收鈔機失敗:", "") & sMsg
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If
        '
        bEnableL70 = True
        '
        dTime = Now()
        iGotAmt = 0
        ' The timeout is reset here, so a value set by a caller is replaced for every session.
        giPayTimeOut = 90
        Do
            bmBase.Pause(0.1)
            bmBase.DoEvents()
            ' The limit counts from the start of the session, not from the last payment. For
            ' example, at 91 seconds with 80 due and 50 paid, the method logs the 30 still owed
            ' and returns False.
            If Math.Abs(DateDiff(DateInterval.Second, dTime, Now)) > giPayTimeOut Then
                sMsg = "作業逾時,尚欠:" & piCheckAmt - piPaidAmt
                bmBase.WriteLog(sMsg)
                GoTo PortErr
            End If
            '
            iGotAmt = 0
            sMsg = ""
            If Not GetPay_L70(lPort_L70, iGotAmt, sMsg) Then
                bmBase.WriteLog("AcceptPay_GetPay_L70:" & sMsg)
            Else
                bmBase.WriteLog("AcceptPay_GetPay_L70: iPayBuf=" & iGotAmt)
            End If
            ' A failed note poll adds nothing, because GetPay_L70 leaves iGotAmt at 0 in that
            ' case.
            piPaidAmt = piPaidAmt + iGotAmt
            If iGotAmt > 0 Then
                If bShowLabel Then
                    poLabel.Text = "收鈔:" & iGotAmt & vbCrLf & "已收金額:" & piPaidAmt
                    bmBase.DoEvents()
                End If
            End If
            '
            bmBase.WriteLog("AcceptPay_GetPay_COIN: ...")
            ' Drains every coin the unit has queued before the next note poll. The loop ends on
            ' the first poll that yields 0, whether that poll succeeded or failed.
            Do

                sMsg = ""
                iGotAmt = 0
                If Not GetPay_COIN(lPort_COIN, iGotAmt, sMsg) Then
                Else
                    bmBase.WriteLog("AcceptPay_GetPay_COIN: iPayBuf=" & iGotAmt)
                End If
                piPaidAmt = piPaidAmt + iGotAmt
                If iGotAmt > 0 Then
                    If bShowLabel Then
                        poLabel.Text = "收到硬幣:" & iGotAmt & vbCrLf & "已收金額:" & piPaidAmt
                        bmBase.DoEvents()
                    End If

                    ' Only these four values can come from GetPay_COIN, so each credited coin
                    ' lands in exactly one counter.
                    Select Case iGotAmt
                        Case 50
                            piC50 = piC50 + 1
                        Case 10
                            piC10 = piC10 + 1
                        Case 5
                            piC05 = piC05 + 1
                        Case 1
                            piC01 = piC01 + 1
                    End Select
                    '
                    bmBase.WriteLog("AcceptPay_GetPay_COIN: REPOLL.")
                Else
                    Exit Do
                End If
            Loop
            ' Payment is complete. The code enters the drain phase and then leaves the outer loop
            ' with bRC set True.
            If piPaidAmt >= piCheckAmt Then
                bmBase.WriteLog("AcceptPay_PayAmt_OK.")
' Target of the jump back when a coin turns up after the coin unit has been disabled. Draining
' then starts over.
RepollCoin:
                Do
                    iGotAmt = 0
                    If Not GetPay_COIN(lPort_COIN, iGotAmt, sMsg) Then
                    Else
                        bmBase.WriteLog("AcceptPay_GetPay_COIN_D: iPayBuf=" & iGotAmt)
                    End If
                    piPaidAmt = piPaidAmt + iGotAmt
                    If iGotAmt > 0 Then
                        If bShowLabel Then
                            poLabel.Text = "收幣:" & iGotAmt & vbCrLf & "已收金額:" & piPaidAmt
                            bmBase.DoEvents()
                        End If
                        '
                        Select Case iGotAmt
                            Case 50
                                piC50 = piC50 + 1
                            Case 10
                                piC10 = piC10 + 1
                            Case 5
                                piC05 = piC05 + 1
                            Case 1
                                piC01 = piC01 + 1
                        End Select
                        bmBase.WriteLog("AcceptPay_GetPay_COIN: REPOLL_D.")
                    Else
                        ' The coin unit is disabled on the first empty poll. Three more polls pick
                        ' up coins that were already in the mechanism. bEnableCoin is cleared so
                        ' PortErr does not disable it a second time.
                        Disable_COIN(lPort_COIN)
                        bEnableCoin = False
                        ' 
                        Dim iCount As Integer
                        For iCount = 1 To 3
                            iGotAmt = 0
                            If Not GetPay_COIN(lPort_COIN, iGotAmt, sMsg) Then
                            Else
                                bmBase.WriteLog("AcceptPay_GetPay_COIN_LASt: iPayBuf=" & iGotAmt)
                            End If
                            piPaidAmt = piPaidAmt + iGotAmt
                            If iGotAmt > 0 Then
                                If bShowLabel Then
                                    poLabel.Text = "收幣:" & iGotAmt & vbCrLf & "已收金額:" & piPaidAmt
                                    bmBase.DoEvents()
                                End If
                                '
                                Select Case iGotAmt
                                    Case 50
                                        piC50 = piC50 + 1
                                    Case 10
                                        piC10 = piC10 + 1
                                    Case 5
                                        piC05 = piC05 + 1
                                    Case 1
                                        piC01 = piC01 + 1
                                End Select
                                bmBase.WriteLog("AcceptPay_GetPay_COIN: After_Disable.")
                                ' A late coin restarts the drain loop. If that loop later meets
                                ' another empty poll, Disable_COIN is sent again before the next
                                ' three polls.
                                GoTo RepollCoin
                            End If
                        Next
                        Exit Do    ' Exit Loop
                    End If ' GetPay
                Loop

                ' Leaves the main polling loop after draining, so bRC = True below is reached only
                ' when the amount was collected.
                Exit Do    ' Exit Loop
            End If    ' PayNT OK
        Loop    ' getpay

        bRC = True

' Common exit for success, timeout and errors. The flags make sure only devices that were enabled
' are disabled. Both handles are closed even if one was never opened.
PortErr:
        On Error Resume Next
        ' On failure, the label shows the last message, for example the timeout text with the
        ' amount still owed.
        If bShowLabel And (Not bRC) Then
            poLabel.Text = sMsg
        End If
        ' 
        If bEnableCoin Then
            Disable_COIN(lPort_COIN)
        End If
        ' 
        If bEnableL70 Then
            Disable_L70(lPort_L70)
        End If

        bmBase.PortClose(lPort_COIN)
        bmBase.PortClose(lPort_L70)

        AcceptPay = bRC

        Exit Function
errHandle:
        bmBase.ErrorProc("AcceptPay")
        GoTo PortErr

        Resume Next
    End Function

    Public Function CheckEpson() As Boolean
        ' Checks the printer on RPT_PORT at 9600 baud. It resets the printer with ESC @, waits 0.1
        ' s, sends the status request 10 04 01 and reads up to three bytes. Bit 3 of the first
        ' byte, as GetBit numbers it, set means error and gives False. If no byte arrives,
        ' bBuff(0) stays 0, so the bit is clear and the result is True.
        On Error GoTo errHandle

        Dim bRC As Boolean = False
        Dim lPort As IntPtr

        Dim sMsg As String = ""
        Dim sResult As String = ""

        Dim bBuff() As Byte
        Dim iReadCount As Integer
        Dim bCmd As Byte()

        bBuff = New Byte(9) {}

        If Not bmBase.PortOpen(RPT_PORT, lPort, 9600, 0, 1000) Then
            sMsg = bmBase._T("無法連接印表機: " & RPT_PORT, "")
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If


        ' ESC @
        bCmd = {&H1B, &H40}

        bmBase.PortPut(lPort, bCmd)


        bmBase.Pause(0.1)   'write ESC @ to initial printer, prevent data leaking out from last dispense

        bCmd = {&H10, &H4, 1}

        bmBase.PortPut(lPort, bCmd)

        iReadCount = 0
        bmBase.PortRead(lPort, bBuff, 3, iReadCount)

        '
        If bmBase.GetBit(bBuff(0), 3) = 1 Then
            sMsg = bmBase._T("印表機狀態錯誤", "")
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If
        bRC = True
PortErr:
        On Error Resume Next
        bmBase.PortClose(lPort)

        CheckEpson = bRC

        Exit Function
errHandle:
        bmBase.ErrorProc("CheckEpson")
        GoTo PortErr

        Resume Next
    End Function

    Public Function L70Accept(ByRef piPayAmt As Integer, ByRef piPaidAmt As Integer) As Boolean
        ' Collects piPayAmt in notes only, on its own COM1 connection. It uses the same enable
        ' sequence and note codes as Enable_L70 and GetPay_L70, but adds each note to a running
        ' total. A zero amount returns False without opening the port. A timeout after
        ' giPayTimeOut seconds leaves the loop with False. The stop byte 5E is sent after the loop
        ' both on success and on timeout.
        On Error GoTo errHandle

        Dim bRC As Boolean = False

        Dim bData() As Byte, bCmd As Byte()
        Dim lPort As IntPtr
        Dim iReadCount As Integer
        Dim dTime As DateTime


        Dim sMsg As String = ""

        piPaidAmt = 0

        If piPayAmt = 0 Then
            GoTo PortErr
        End If

        '


        If Not bmBase.PortOpen("COM1", lPort, 9600, 2, 1000) Then
            sMsg = bmBase._T("連接紙鈔機失敗", "") & "COM1"
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If
        '
        bData = New Byte(10) {}

        iReadCount = 0


        iReadCount = 0

        Array.Clear(bData, 0, bData.Length)

        '02. 啟用L70
        ReDim bCmd(0)
        ' Start machine
        bCmd(0) = &H3E

        bmBase.PortPut(lPort, bCmd)
        bmBase.Pause(1)

        ReDim bCmd(0)
        bCmd(0) = &HC

        bmBase.PortPut(lPort, bCmd)
        bmBase.DoEvents()


        bmBase.Pause(0.1)

        ' If the status read after enabling fails, the method jumps to PortErr. The stop command
        ' after the loop is not sent on that path.
        If Not bmBase.PortRead(lPort, bData, 1, iReadCount) Then

            sMsg = "資料讀取錯誤-Enable CheckStatus"
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        Else
            bmBase.WriteLog("L70 Enabled status: " & bmBase.HexDumpA(bData, 10, " "))
        End If


        dTime = Now()

        Do
            bmBase.Pause(0.1)
            bmBase.DoEvents()
            If Math.Abs(DateDiff(DateInterval.Second, dTime, Now)) > giPayTimeOut Then
                sMsg = "作業逾時,尚欠:" & piPayAmt - piPaidAmt
                bmBase.WriteLog(sMsg)
                Exit Do
            End If

            ' Each round asks for two bytes. A count of zero jumps to ExitLoop, just before Loop,
            ' so polling goes on until the timeout.
            bmBase.PortRead(lPort, bData, 2, iReadCount)

            If iReadCount = 0 Then

                GoTo ExitLoop
            End If

            ReDim bCmd(0)
            bCmd(0) = 2

            bmBase.PortPut(lPort, bCmd)

            bmBase.WriteLog("L70 Get Amt  : " & bmBase.HexDumpA(bData, 10, " "))

            ' Each recognised note adds to the total. For example, 81 41 then 81 43 gives 200 +
            ' 1000 = 1200. An unrecognised pair adds nothing but still receives the 0x02 reply.
            If bData(0) = EXPANSION_POLL_HOPPER_COIN_INSUFFICIENT Then
                If bData(1) = &H40 Then
                    piPaidAmt = piPaidAmt + 100
                End If
                If bData(1) = &H41 Then
                    piPaidAmt = piPaidAmt + 200
                End If

                If bData(1) = &H42 Then
                    piPaidAmt = piPaidAmt + 500
                End If

                If bData(1) = &H43 Then
                    piPaidAmt = piPaidAmt + 1000
                End If
            End If

            ' The total is checked after every read, so the loop ends on the first note that
            ' covers the amount.
            If piPaidAmt >= piPayAmt Then
                bRC = True
                Exit Do
            End If
ExitLoop:

        Loop

        iReadCount = 0
        Array.Clear(bData, 0, bData.Length)

        ' 停用L70
        ReDim bCmd(0)
        ' Stop machine
        bCmd(0) = &H5E

        ' The 5E stop command is sent once, after the loop, both when the amount was reached and
        ' after a timeout.
        bmBase.PortPut(lPort, bCmd)

        ' 
PortErr:
        On Error Resume Next
        '

        bmBase.PortClose(lPort)

        L70Accept = bRC

        Exit Function
errHandle:
        bmBase.ErrorProc("L70Accept")
        GoTo PortErr

        Resume Next

    End Function

    '
    Public Function CheckCoinERR() As String
        ' Polls the coin unit once and reports its state as text. "" means status F0. "XX" means a
        ' short reply or an exception. "01" plus a message means the port did not open. A header
        ' error returns a message. Any other status returns the status and event in hex plus a
        ' label. For example, status F8 with event 81 gives "F881:缺幣請補幣". Hex() adds no leading
        ' zero, so event 0x0C becomes "C" and takes the Case Else label.
        On Error GoTo errHandle

        Dim lPort As IntPtr
        Dim iReadCount As Integer
        Dim bData() As Byte, bCRC As Byte(), bCmd As Byte(), bResp() As Byte
        Dim dTime As DateTime
        '
        Dim sState As String = "XX", sMsg As String = ""
        Dim sEventHex, sStatusHex As String
        Dim iDataLen As Integer
        '
        If Not bmBase.PortOpen("COM6", lPort, 115200, 0, 500) Then
            sMsg = bmBase._T("連接硬幣機失敗:", "") & "COM6"
            sState = "01" & sMsg
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If

        '
        bCRC = {&H80, &H1, &H7}
        bCmd = moCRC.ComputeCheckSumBytes(bCRC)

        '
        bCmd = {&H5A, &H80, &H1, &H7, &H12, &H2}
        '
        ReDim bData(10)
        ' The frame sent is the same fixed poll frame used by GetPay_COIN.
        bmBase.PortPut(lPort, bCmd)
        '
        iReadCount = 0
        dTime = Now()
        bmBase.PortRead(lPort, bData, 6, iReadCount)

        ' A short reply leaves sState at "XX", so QryDALBEZOStatus still counts the coin unit as
        ' failed.
        If iReadCount < 6 Then
            bmBase.WriteLog("CheckCoinERR_ERRMSG:不足六碼-" & bmBase.HexDumpA(bData, 10, " "))
            GoTo PortErr
        ElseIf bData(0) = &H5A And bData(1) = &H80 Then
        Else
            bmBase.WriteLog("CheckCoinERR_ERRMSG:Header不是5A 80 -" & bmBase.HexDumpA(bData, 10, " "))
            sMsg = bmBase._T("硬幣機回應訊息Header錯誤", "")
            sState = sMsg
            GoTo PortErr
        End If
        ReDim bResp(10)
        '
        iDataLen = bData(2) - 1

        bmBase.WriteLog("CheckCoinERR:" & bmBase.HexDumpA(bData, 10, " "))
        If iDataLen > 0 Then
            bmBase.PortRead(lPort, bResp, iDataLen, iReadCount)
            bmBase.WriteLog("CheckCoinERR:(" & iDataLen & ")" & bmBase.HexDumpA(bResp, 10, " "))
        End If
        '
        sStatusHex = Hex(bData(3))
        ' Only the status byte decides success. With F0, any event byte is ignored.
        If bData(3) = SSP_RESPONSE_OK Then
            sState = ""
        Else
            sEventHex = Hex(bData(4))

            sState = sStatusHex & sEventHex
            Select Case sEventHex
                Case "FD"
                    sState = sState & ":Hopper錯誤"
                Case "83"
                    sState = sState & ":退幣中..."
                Case "81"
                    sState = sState & ":缺幣請補幣"
                Case "82"
                    sState = sState & ":卡幣請檢查"
                Case Else
                    sState = sState & ":狀態錯誤"
            End Select
        End If
PortErr:
        On Error Resume Next
        '
        CheckCoinERR = sState
        bmBase.PortClose(lPort)

        Exit Function
errHandle:
        bmBase.ErrorSave("CheckCoinERR", "")
        GoTo PortErr

        Resume Next
    End Function

    Public Function CheckNDEERR() As String
        ' Sends the status frame, described in Pay100, to the dispenser on COM5. After 0.1 s it
        ' reads ten bytes and classifies byte 4: "" for 0x72, otherwise its hex plus a label. Byte
        ' 4 of 0x65 with byte 5 of 0x48 reports notes running low. "01" or "02" prefixes mark port
        ' or communication failures. The initial "XX" is returned only when an exception occurs.
        On Error GoTo errHandle
        Dim lPort As IntPtr
        Dim iReadCount As Integer
        Dim bData() As Byte, bCmd As Byte()
        Dim sMSG As String = "", sState As String = "XX"
        If Not bmBase.PortOpen("COM5", lPort, 9600, 0, 1000) Then
            sMSG = bmBase._T("連接退鈔機失敗:", "") & "COM5"
            sState = "01" & sMSG
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If

        '
        '
        bCmd = {&H2, &H30, &H30, &H53, &H30, &H30, &H30, &H30, &H75, &H3}
        '
        ReDim bData(10)
        bmBase.PortPut(lPort, bCmd)
        '
        iReadCount = 0
        bmBase.Pause(0.1)
        bmBase.DoEvents()
        bmBase.PortRead(lPort, bData, 10, iReadCount)
        ' Fewer than ten bytes is treated as a communication fault, with no wait beyond the single
        ' 0.1 s pause.
        If iReadCount < 10 Then
            sMSG = bmBase._T("退鈔機通訊錯誤", "")
            sState = "02" & sMSG
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If

        Dim sHex As String
        sHex = Hex(bData(4))

        ' Hex() gives uppercase digits, so the cases compare against text such as "72" and "65".
        Select Case sHex
            Case "72"
                sState = ""
                GoTo PortErr

            Case "57"
                sState = sHex & bmBase._T("Busy狀態", "")

            Case "65"
                If bData(5) = &H48 Then
                    sState = sHex & "H" & bmBase._T("紙鈔不足,需補鈔", "")
                Else
                    sState = sHex & Hex(bData(5)) & bmBase._T("錯誤請檢查退鈔機", "")
                End If

            Case "74"
                sState = sHex & bmBase._T("TEST模式", "")

            Case Else
                sState = sHex & bmBase._T("未知狀態", "")

        End Select

        bmBase.WriteLog(sState)
        bmBase.WriteLog(bmBase.HexDumpA(bData, 10, " "))

PortErr:
        On Error Resume Next
        CheckNDEERR = sState

        bmBase.PortClose(lPort)

        Exit Function
errHandle:

        bmBase.ErrorSave("CheckNDEERR", "")
        GoTo PortErr

        Resume Next
    End Function

    Public Function CheckNDE() As Boolean
        ' Returns True only when the dispenser answers the status frame with 0x72 in byte 4. The
        ' port is closed on every result.
        On Error GoTo errHandle
        Dim bRC As Boolean = False
        Dim lPort As IntPtr
        Dim iReadCount As Integer
        Dim bData() As Byte, bCmd As Byte()
        Dim sMsg As String = ""
        Dim dTime As DateTime

        If Not bmBase.PortOpen("COM5", lPort, 9600, 0, 1000) Then
            sMsg = bmBase._T("連接退鈔機失敗:", "") & "COM5"
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If

        '

        bCmd = {&H2, &H30, &H30, &H53, &H30, &H30, &H30, &H30, &H75, &H3}
        '
        ReDim bData(10)

        bmBase.PortPut(lPort, bCmd)
        '
        iReadCount = 0
        dTime = Now()

        ' The loop ends once at least one byte has been read, or after 3 seconds without an
        ' answer; then byte 4 is not "r" and the result is False.
        Do
            ' DateDiff counts whole-second boundaries, so "> 3" is reached after somewhere between
            ' three and four seconds.
            bmBase.PortRead(lPort, bData, 10, iReadCount)
            bmBase.DoEvents()
        Loop Until iReadCount > 0 Or Math.Abs(DateDiff(DateInterval.Second, dTime, Now())) > 3


        '
        Dim sHex As String

        ' For a single byte, BitConverter.ToString gives two uppercase hex digits with no dash,
        ' for example "72".
        sHex = BitConverter.ToString(bData, 4, 1)

        ' "r" (0x72) is "Ready"
        If sHex <> "72" Then
            GoTo PortErr
        End If

        bRC = True

        '3. The NDE Executes the command STOP1 (0x53) return response r which is “Ready”:
        '
PortErr:
        On Error Resume Next
        bmBase.PortClose(lPort)

        CheckNDE = bRC

        Exit Function
errHandle:
        bmBase.ErrorProc("CheckNDE")
        GoTo PortErr

        Resume Next
    End Function

    Public Function CheckNDELow() As Boolean
        ' Returns True only when byte 4 of the dispenser's ten-byte status reply is 0x6C. A failed
        ' connection, a short reply or any other state all return False, so False does not prove
        ' that enough notes are held.
        On Error GoTo errHandle
        Dim bRC As Boolean = False
        Dim lPort As IntPtr
        Dim iReadCount As Integer
        Dim bData() As Byte, bCmd As Byte()
        Dim sMSg As String = ""
        Dim sHex As String


        If Not bmBase.PortOpen("COM5", lPort, 9600, 0, 1000) Then
            sMSg = bmBase._T("連接退鈔機失敗:", "") & "COM5"
            bmBase.WriteLog(sMSg)
            GoTo PortErr
        End If

        '

        bCmd = {&H2, &H30, &H30, &H53, &H30, &H30, &H30, &H30, &H75, &H3}
        '
        ReDim bData(10)

        bmBase.PortPut(lPort, bCmd)
        '
        iReadCount = 0
        bmBase.Pause(0.1)
        bmBase.DoEvents()

        bmBase.PortRead(lPort, bData, 10, iReadCount)
        If iReadCount < 10 Then
            GoTo PortErr
        End If
        '
        '
        sHex = BitConverter.ToString(bData, 4, 1)


        bRC = False
        '
        If (bData(4) = &H6C) Then
            'Note Box is Low
            sMSg = bmBase._T("退鈔機中紙鈔存量過低", "")
            bRC = True
        End If

        '3. The NDE Executes the command STOP1 (0x53) return response r which is “Ready”:
        '
PortErr:
        On Error Resume Next
        bmBase.PortClose(lPort)

        CheckNDELow = bRC

        Exit Function
errHandle:
        bmBase.ErrorSave("CheckNDELow", "")
        GoTo PortErr

        Resume Next
    End Function

    Public Function CheckL70() As Boolean

        ' Queries the note acceptor with 0C and reads its state byte. 3E means enabled, so 5E is
        ' sent to switch it off. 5E means it is already off. Either way the result is True and the
        ' acceptor is left disabled. Any other byte, no byte or a failed send gives False.
        On Error GoTo errHandle

        Dim lPort As IntPtr
        Dim bData() As Byte, bCmd As Byte()
        Dim iReadCount As Integer
        Dim sMSG As String = ""
        Dim bPayOn As Boolean

        Dim bRC As Boolean = False


        If Not bmBase.PortOpen("COM1", lPort, 9600, 2, 1000) Then
            sMSG = bmBase._T("連接收鈔機失敗:", "") & "COM1"
            bmBase.WriteLog(sMSG)
            GoTo PortErr
        End If

        '0908 checkStatus
        ReDim bData(10)
        bCmd = {&HC}
        If Not bmBase.PortPut(lPort, bCmd) Then
            sMSG = bmBase._T("查詢收鈔機失敗:", "") & bmBase.HexDumpA(bCmd, 10, " ")
            bmBase.WriteLog(sMSG)
            GoTo PortErr
        End If
        '
        iReadCount = 0
        bmBase.Pause(0.1)
        bmBase.DoEvents()
        ' PortRead returning True with zero bytes is caught by the second test. Both cases end
        ' with False.
        If Not bmBase.PortRead(lPort, bData, 2, iReadCount) Then

            sMSG = "資料讀取錯誤-Connect CheckStatus"
            bmBase.WriteLog(sMSG)
            GoTo PortErr
        ElseIf iReadCount < 1 Then
            sMSG = "資料讀取錯誤"
            bmBase.WriteLog(sMSG)
            GoTo PortErr
        End If
        bPayOn = False
        If bData(0) = &H3E Then
            bPayOn = True
        ElseIf bData(0) = &H5E Then
            bPayOn = False
        Else
            GoTo PortErr
        End If
        '
        If bPayOn Then
            bCmd = {&H5E}
            bmBase.PortPut(lPort, bCmd)
        End If
        '
        bRC = True

PortErr:
        On Error Resume Next
        bmBase.PortClose(lPort)

        CheckL70 = bRC

        Exit Function
errHandle:
        bmBase.ErrorSave("CheckL70", "")

        GoTo PortErr

        Resume Next
    End Function

    Public Function CheckL70ERR() As String
        ' Does the same query and switch-off as CheckL70, but returns text instead of a flag. ""
        ' means the state was recognised. A "01" or "02" prefix marks port-open or send failures.
        ' Read failures and an unknown state byte return a message with no prefix; for the unknown
        ' state, the byte is appended in hex.
        On Error GoTo errHandle

        Dim sState As String = "XX"
        Dim sMsg As String = ""
        Dim bData() As Byte, bCmd As Byte()

        Dim lPort As IntPtr
        Dim iReadCount As Integer
        '
        Dim bPayOn As Boolean
        '
        If Not bmBase.PortOpen("COM1", lPort, 9600, 2, 1000) Then
            sMsg = bmBase._T("連接收鈔機失敗:", "") & "COM1"
            sState = "01" & sMsg
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If

        '0908 checkStatus
        ReDim bData(10)
        bCmd = {&HC}
        If Not bmBase.PortPut(lPort, bCmd) Then
            sMsg = bmBase._T("查詢收鈔機失敗:", "") & bmBase.HexDumpA(bCmd, 10, " ")
            sState = "02" & sMsg
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If
        '
        iReadCount = 0
        bmBase.Pause(0.1)
        bmBase.DoEvents()
        If Not bmBase.PortRead(lPort, bData, 2, iReadCount) Then

            sMsg = "資料讀取錯誤-Connect CheckStatus"
            sState = sMsg
            bmBase.WriteLog(sState)
            GoTo PortErr
        ElseIf iReadCount < 1 Then
            sMsg = "資料讀取錯誤"
            sState = sMsg
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If

        '
        bPayOn = False
        If bData(0) = &H3E Then
            bPayOn = True
        ElseIf bData(0) = &H5E Then
            bPayOn = False
        Else
            '
            sMsg = bmBase._T("紙鈔機狀態錯誤", "") & Hex(bData(0))
            sState = sMsg
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If
        '
        If bPayOn Then
            bCmd = {&H5E}
            bmBase.PortPut(lPort, bCmd)
        End If
        '
        sState = ""

PortErr:
        On Error Resume Next
        bmBase.PortClose(lPort)

        CheckL70ERR = sState

        Exit Function
errHandle:
        bmBase.ErrorSave("CheckL70ERR", "")

        GoTo PortErr

        Resume Next
    End Function

    '
    Public Function QryDALBEZOStatus(ByRef psErrMsg As String) As Boolean

        ' Runs four checks in a fixed order: note acceptor, note dispenser, coin unit, printer.
        ' Each check opens and closes its own port. Every non-empty result is appended to
        ' psErrMsg, separated by CRLF, and any one of them makes the result False. For example, if
        ' only the coin unit returns "F881:缺幣請補幣", psErrMsg holds just that line. A placeholder
        ' "XX" counts as a failure too.
        On Error GoTo errHandle

        Dim lPort As IntPtr
        Dim bRC As Boolean = False
        Dim bStatus As Boolean = True  ' Default DALBEZO OK
        Dim sMsg As String = ""

        psErrMsg = ""
        sMsg = ""

        ' 檢查收鈔機(紙鈔辨識器)
        bStatus = True
        sMsg = CheckL70ERR()
        If sMsg <> "" Then
            If psErrMsg <> "" Then
                psErrMsg = psErrMsg + vbCrLf
            End If
            psErrMsg = psErrMsg + sMsg
            sMsg = ""
            bStatus = False
        End If
        ' 檢查退鈔機 
        sMsg = CheckNDEERR()
        If sMsg <> "" Then
            If psErrMsg <> "" Then
                psErrMsg = psErrMsg + vbCrLf
            End If
            psErrMsg = psErrMsg + sMsg
            sMsg = ""
            bStatus = False
        End If
        ' 檢查退幣機 
        sMsg = CheckCoinERR()
        If sMsg <> "" Then
            If psErrMsg <> "" Then
                psErrMsg = psErrMsg + vbCrLf
            End If
            psErrMsg = psErrMsg + sMsg
            sMsg = ""
            bStatus = False
        End If

        ' 檢查印表機
        sMsg = CheckEpsonERR()
        If sMsg <> "" Then
            If psErrMsg <> "" Then
                psErrMsg = psErrMsg + vbCrLf
            End If
            psErrMsg = psErrMsg + sMsg
            sMsg = ""
            bStatus = False
        End If

        ' The result is set before PortErr. If an exception jumps to errHandle, the function keeps
        ' its default of False.
        QryDALBEZOStatus = bStatus

PortErr:
        On Error Resume Next
        bmBase.PortClose(lPort)

        Exit Function
errHandle:
        bmBase.ErrorProc("QryDALBEZOStatus")
        GoTo PortErr

        Resume Next

    End Function
    '
    Public Function CheckEpsonERR(Optional ByVal psPort As String = "") As String

        ' Same query as CheckEpson on psPort (RPT_PORT when none is given), returning "" on success
        ' and the message plus the status byte in hex on error.
        On Error GoTo errHandle
        ' Without a port argument, the printer on RPT_PORT is checked.
        If psPort = "" Then psPort = RPT_PORT

        Dim sState As String = "XX"
        Dim sMsg As String = ""
        Dim sPrinterError As String = ""
        Dim bBuff() As Byte
        Dim iReadCount As Integer
        Dim bCmd As Byte()
        Dim lPort As IntPtr

        bBuff = New Byte(9) {}

        If Not bmBase.PortOpen(psPort, lPort, 9600, 0, 1000) Then
            sMsg = bmBase._T("連接出單機失敗:" & psPort, "")
            sState = "01" & sMsg
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If


        ' ESC @
        bCmd = {&H1B, &H40}

        bmBase.PortPut(lPort, bCmd)

        bmBase.Pause(0.1)   'write ESC @ to initial printer, prevent data leaking out from last dispense

        bCmd = {&H10, &H4, 1}

        bmBase.PortPut(lPort, bCmd)

        iReadCount = 0
        bmBase.PortRead(lPort, bBuff, 3, iReadCount)
        '
        If bmBase.GetBit(bBuff(0), 3) = 1 Then
            sMsg = bmBase._T("印表機狀態錯誤", "")
            ' The status byte is appended in hex without padding, for example "8" for 0x08.
            sState = sMsg & Hex(bBuff(0))
            bmBase.WriteLog(sState)
            GoTo PortErr
        End If
        sState = ""
        '
PortErr:
        On Error Resume Next
        bmBase.PortClose(lPort)
        CheckEpsonERR = sState

        Exit Function
errHandle:
        bmBase.ErrorProc("CheckEpsonERR")
        GoTo PortErr

        Resume Next
    End Function

    Public Sub ResetCoin()
        ' Sends the fixed frame 5A 80 01 01 06 02, whose command byte 01 is the reset mentioned in
        ' the status notes above. After a 0.2 s pause it reads the reply header and the rest of
        ' the reply. The status is logged, not checked, and the Sub returns nothing, so callers
        ' cannot tell whether the reset worked.
        On Error GoTo errHandle

        Dim lPort As IntPtr
        Dim bData() As Byte, bCmd As Byte(), bResp() As Byte
        Dim iReadCount As Integer
        Dim iDataCount As Integer
        Dim sMsg As String = ""
        Dim sHex1 As String = ""

        If Not bmBase.PortOpen("COM6", lPort, 115200, 0, 500) Then
            sMsg = bmBase._T("連接退幣機失敗:", "") & "COM6"
            bmBase.WriteLog(sMsg)
            Exit Sub
        End If


        sMsg = "連接退幣機OK" & "COM6"
        bmBase.WriteLog(sMsg)


        bCmd = {&H5A, &H80, &H1, &H1, &H6, &H2}
        bmBase.PortPut(lPort, bCmd)
        '
        bmBase.Pause(0.2)
        bmBase.DoEvents()
        '
        ReDim bData(10)
        iReadCount = 0

        bmBase.PortRead(lPort, bData, 6, iReadCount)

        ' A short reply or a wrong header skips the success log but still closes the port.
        If iReadCount < 6 Then

            bmBase.WriteLog("ResetCoin_ERRMSG:不足六碼-" & bmBase.HexDumpA(bData, 10, " "))
            GoTo PortErr
        ElseIf bData(0) = &H5A And bData(1) = &H80 Then
        Else
            bmBase.WriteLog("ResetCoin_ERRMSG:Header不是5A 80 -" & bmBase.HexDumpA(bData, 10, " "))
            GoTo PortErr
        End If
        '
        bmBase.WriteLog("ResetCoin:" & bmBase.HexDumpA(bData, 10, " "))

        ReDim bResp(10)

        ' The remaining bytes are read using the length rule explained in PayCoin.
        iDataCount = bData(2) - 1
        If iDataCount > 0 Then
            bmBase.PortRead(lPort, bResp, iDataCount, iReadCount)
            bmBase.WriteLog("ResetCoin:(" & iDataCount & ")" & bmBase.HexDumpA(bResp, 10, " "))
        End If
        sMsg = "重置退幣機OK"
        bmBase.WriteLog(sMsg)

PortErr:
        On Error Resume Next

        bmBase.PortClose(lPort)

    Exit Sub
errHandle:
        bmBase.ErrorSave("ResetCoin", "")

        GoTo PortErr

        Resume Next
    End Sub

    ' Online Pay 
    Public Function CashDP(piAmt As Integer, ByRef piRefundAmt As Integer,
                           ByRef piPay_Bill As Integer, ByRef piPay_Coin As Integer,
                           ByRef piC50 As Integer, ByRef piC10 As Integer,
                           ByRef piC05 As Integer, ByRef piC01 As Integer) As Boolean
        ' Pays out piAmt as change. Whole hundreds go to Pay100 as notes. The rest, plus any 100
        ' notes not paid, goes to 50, 10 and 5 coins in turn, and each shortfall moves down to the
        ' next coin. For example, 385 with only two notes paid leaves 85 + 100 = 185, so three 50
        ' coins are requested and 35 remains. 1 coins are never paid. A remainder of 1 to 4 is
        ' returned in piRefundAmt and the result is False.
        On Error GoTo errHandle
        Dim bRC As Boolean = False
        Dim iCash100 As Integer = 0, iC50 As Integer = 0, iC10 As Integer = 0, iC05 As Integer = 0, iC01 As Integer = 0

        Dim sMsg As String = ""

        Dim iUnPay As Integer = 0
        Dim iPayAmt As Integer = 0
        Dim lPortCoin As IntPtr

        ' The counts are reset before the calculation. The ByRef outputs are assigned further
        ' down, and only on the paths that reach them.
        iCash100 = 0 : iC50 = 0 : iC10 = 0 : iC05 = 0 : iC01 = 0  'Hopper找零出幣數
        iUnPay = 0
        iPayAmt = piAmt

        'Setup CRC for COIN EApp Test, Eapp Need append 2 char
        moCRC = New CRC16CCITT(CRC16CCITT.InitialCRCValue.NonZero1)

        ' Refund caculation and pay

        ' 01. 100 NT
        iCash100 = CInt(Int(iPayAmt / 100))
        ' Int truncates the division. For 385, iCash100 is 3 and 85 is left for coins.
        iPayAmt = iPayAmt Mod 100

        iUnPay = 0
        If iCash100 > 0 Then
            ' Pay100 opens and closes COM5 itself. Its Boolean result is not used; only iUnPay
            ' affects the coin amounts.
            Pay100(iCash100, iUnPay)  ' 指令需要最少2秒
        End If
        '
        If iUnPay > 0 Then
            ' Notes that were not paid are turned back into money owed, so the coins make up the
            ' difference.
            iPayAmt = iPayAmt + (iUnPay * 100)
        End If
        ' piPay_Bill records only the notes actually paid. For example, three requested with one
        ' unpaid gives 200.
        piPay_Bill = (iCash100 - iUnPay) * 100 ' Real Payout

        sMsg = "100.Pay100=" & iCash100 & ",UnPayAmt=" & iPayAmt & ",iUnPay=" & iUnPay
        bmBase.WriteLog(sMsg)

        'Hopper找零出幣數
        iC50 = CInt(Int(iPayAmt / 50))
        iPayAmt = iPayAmt Mod 50
        ' Connect to COM6 COIN
        If Not bmBase.PortOpen("COM6", lPortCoin, 115200, 0, 500) Then
            sMsg = bmBase._T("連接退幣機失敗", "") & "COM6"
            bmBase.WriteLog(sMsg)
            ' If the coin port fails, the method returns False. piPay_Bill is already set, and the
            ' coin outputs keep whatever the caller passed in.
            GoTo PortErr
        End If
        iUnPay = 0
        piPay_Coin = 0
        ' All coin payouts share the one COM6 handle opened above. PayCoin does not open or close
        ' it.
        PayCoin(lPortCoin, "50", iC50, iUnPay)

        If iUnPay > 0 Then
            iPayAmt = iPayAmt + (iUnPay * 50) ' Real Payout
        End If
        ' piPay_Coin accumulates the value of coins actually paid across the three sizes. The
        ' unpaid count is first added back into iPayAmt for the next size.
        piPay_Coin = piPay_Coin + (iC50 - iUnPay) * 50
        piC50 = iC50 - iUnPay ' Real Payout

        sMsg = "50:UnPayAmt=" & iPayAmt & ",iUnPay=" & iUnPay
        bmBase.WriteLog(sMsg)

        iC10 = CInt(Int(iPayAmt / 10))   'Hopper找零出幣數
        iPayAmt = iPayAmt Mod 10
        iUnPay = 0
        PayCoin(lPortCoin, "10", iC10, iUnPay)
        If iUnPay > 0 Then iPayAmt = iPayAmt + (iUnPay * 10) ' Real Payout
        piPay_Coin = piPay_Coin + (iC10 - iUnPay) * 10
        piC10 = iC10 - iUnPay ' Real Payout

        sMsg = "10:UnPayAmt=" & iPayAmt & ",iUnPay=" & iUnPay
        bmBase.WriteLog(sMsg)


        iC05 = CInt(Int(iPayAmt / 5))   'Hopper找零出幣數
        iPayAmt = iPayAmt Mod 5
        iUnPay = 0
        PayCoin(lPortCoin, "5", iC05, iUnPay)
        If iUnPay > 0 Then
            iPayAmt = iPayAmt + (iUnPay * 5)
        End If ' Real Payout
        piPay_Coin = piPay_Coin + (iC05 - iUnPay) * 5
        piC05 = iC05 - iUnPay ' Real Payout

        sMsg = "5:UnPayAmt=" & iPayAmt & ",iUnPay=" & iUnPay
        bmBase.WriteLog(sMsg)

        ' No 1 coins are dispensed, so this counter is always reported as zero.
        piC01 = 0

        ' Anything left after the 5 coins is returned as piRefundAmt. That output is written only
        ' on this False path; on success, piRefundAmt keeps the caller's value.
        If iPayAmt > 0 Then
            piRefundAmt = iPayAmt                        '找零無法完成需轉手動
        Else
            bRC = True
        End If

PortErr:
        On Error Resume Next
        bmBase.PortClose(lPortCoin)
        CashDP = bRC

        Exit Function
errHandle:
        bmBase.ErrorProc("CashDP")
        GoTo PortErr

        Resume Next
    End Function


    Sub PayCoin(piPtr As IntPtr, psCoinType As String, piPayCount As Integer, ByRef piUnPay As Integer)
        ' Dispenses piPayCount coins of one value on an already open handle. The coins are paid in
        ' batches of at most ten, because the batch size is encoded as count minus one in a single
        ' hex digit. Each batch is sent with command 0x73, polled until the unit stops dispensing,
        ' and the count reported on the dispensed event is subtracted. For example, 23 coins of 10
        ' are sent as codes "39", "39" and "32". Any failure stops with piUnPay holding the coins
        ' not confirmed.
        On Error GoTo errHandle
        Dim bCRC As Byte(), bCmd As Byte()
        Dim iDataLen, iPayCount As Integer
        Dim dTime As DateTime
        Dim bPayoutCode As Byte
        Dim sPayoutCode As String
        '
        Dim bResp() As Byte, bData() As Byte, bDLSend() As Byte
        Dim iReadCount As Integer, iBatchCount As Integer


        'Setup CRC for COIN EApp Test, Eapp Need append 2 char
        moCRC = New CRC16CCITT(CRC16CCITT.InitialCRCValue.NonZero1)

        ' piUnPay starts at the full count. An exit before any dispensed event therefore reports
        ' every coin as unpaid.
        piUnPay = piPayCount
        Do
            If piUnPay > 10 Then
                iBatchCount = 10
            Else
                iBatchCount = piUnPay
            End If
            '
            Select Case psCoinType
                Case "1"   ' (Pay coin to cashbox)
                    ' The payout code is two hex digits, the channel then the count minus one,
                    ' parsed with Convert.ToByte base 16. Ten 50-coins give "49" (0x49) and three
                    ' 5-coins give "22". A count of 0 builds a code such as "4-1", which
                    ' Convert.ToByte rejects, so the call ends through errHandle with piUnPay
                    ' still 0.
                    sPayoutCode = "1" & CStr(iBatchCount - 1)
                Case "5"
                    sPayoutCode = "2" & CStr(iBatchCount - 1)
                Case "10"
                    sPayoutCode = "3" & CStr(iBatchCount - 1)
                Case "50"
                    sPayoutCode = "4" & CStr(iBatchCount - 1)
                Case Else
                    GoTo ErrExit
            End Select

            iReadCount = 0
            ' Read Buff()
            ReDim bData(12)
            ' Convert.ToByte with base 16 turns the two-digit text into the code byte, for example
            ' "32" becomes 0x32.
            bPayoutCode = Convert.ToByte(sPayoutCode, 16)
            '
            ' Setup the SSP header using the SSP Address 
            ' Number of bytes which will follow
            ' Command to move the selected channel to the cashbox
            ' The channel from which to payout
            bCRC = {&H80, &H2, &H73, bPayoutCode}
            bDLSend = moCRC.ComputeCheckSumBytes(bCRC)

            ' Now send the poll string re-using the crc buffer
            bCmd = {&H5A, &H80, &H2, &H73, bPayoutCode, bDLSend(0), bDLSend(1)}
            bmBase.PortPut(piPtr, bCmd)
            dTime = Now()
            bmBase.WriteLog("PayCoin_CMD73:" & bmBase.HexDumpA(bCmd, 10, " "))

            '
            ReDim bResp(10)
            bmBase.PortRead(piPtr, bData, 6, iReadCount)

            If iReadCount < 6 Then
                bmBase.WriteLog("PayCoin_ERRMSG:" & bmBase.HexDumpA(bData, 10, " "))
                GoTo ErrExit
            ElseIf bData(0) = &H5A And bData(1) = &H80 Then
            Else
                bmBase.WriteLog("PayCoin_ERRMSG:" & bmBase.HexDumpA(bData, 10, " "))
                GoTo ErrExit
            End If

            bmBase.WriteLog("PayCoin:" & bmBase.HexDumpA(bData, 10, " "))
            ' A reply is three header bytes, bData(2) data bytes and two CRC bytes. Six bytes are
            ' already read, so bData(2) - 1 remain. For example, a length of 3 means 8 bytes in
            ' all with 2 still pending. Reading them keeps the next reply aligned.
            iDataLen = bData(2) - 1
            If iDataLen > 0 Then
                bmBase.PortRead(piPtr, bResp, iDataLen, iReadCount)
                bmBase.WriteLog("PayCoin:(" & iDataLen & ")" & bmBase.HexDumpA(bResp, 10, " "))
            End If

            ' An F5 refusal stops the whole payout, leaving this batch and all later batches in
            ' piUnPay.
            If bData(3) = SSP_RESPONSE_COMMAND_NOT_PROCESSED Then
                bmBase.WriteLog("PayCoin_ERROR(F5):請檢查錢箱狀態燈號是否為綠燈")
                GoTo ErrExit

            End If


            '
            '
            bDLSend = {&H5A, &H80, &H1, &H7, &H12, &H2}
            ' The poll has no time limit. Only a non-dispensing reply, a short read or a bad
            ' header ends it.
            Do
                bmBase.Pause(0.5)
                bmBase.PortPut(piPtr, bDLSend)
                iReadCount = 0
                Array.Clear(bData, 0, bData.Length)
                Array.Clear(bResp, 0, bResp.Length)
                bmBase.PortRead(piPtr, bData, 6, iReadCount)
                If iReadCount < 6 Then
                    bmBase.WriteLog("PayCoin_ERRMSG:不足六碼-" & bmBase.HexDumpA(bData, 10, " "))
                    GoTo ErrExit
                ElseIf bData(0) = &H5A And bData(1) = &H80 Then
                Else
                    bmBase.WriteLog("PayCoin_ERRMSG:Header不是5A 80 -" & bmBase.HexDumpA(bData, 10, " "))
                    GoTo ErrExit
                End If
                bmBase.WriteLog("PayCoin_Query:" & bmBase.HexDumpA(bData, 10, " "))
                iDataLen = bData(2) - 1
                If iDataLen > 0 Then
                    bmBase.PortRead(piPtr, bResp, iDataLen, iReadCount)
                    bmBase.WriteLog("PayCoin_Query:(" & iDataLen & ")" & bmBase.HexDumpA(bResp, 10, " "))
                End If
            Loop While bData(4) = EXPANSION_POLL_HOPPER_DISPENSING
            '
            iPayCount = 0
            ' Only the dispensed event reduces piUnPay. Any other event ends the loop with the
            ' remaining count unpaid.
            If bData(4) = EXPANSION_POLL_HOPPER_DISPENSED Then
                Dim sHex As String = BitConverter.ToString(bData, 5, 1)
                iPayCount = CInt(Val(bmBase.RightFS(sHex, 1)) + 1)
                piUnPay = piUnPay - iPayCount
                ' More coins remain, so the outer loop sends another batch of up to ten.
                If piUnPay > 0 Then
                    bmBase.WriteLog("...Repay process...piUnPay:" & piUnPay)
                Else
                    GoTo ErrExit
                End If
            Else
                ' Leaving here falls through to the error log line. The fully paid path jumps past
                ' it to ErrExit.
                Exit Do
            End If
        Loop    ' piUnPay
        '
        bmBase.WriteLog("退幣錯誤!")

ErrExit:
        On Error Resume Next
        ' 
        Exit Sub
errHandle:
        bmBase.ErrorSave("PayCoin", "")
        GoTo ErrExit

        Resume Next
    End Sub

    Private Function Pay100(piPayCount As Integer, ByRef piUnPay As Integer) As Boolean
        ' Dispenses piPayCount 100 notes from the unit on COM5. It first sends the status frame
        ' and checks only that a reply arrives. It then sends the dispense frame and rejects a
        ' first reply byte of 0x0A. Next it polls every 0.1 s for up to 30 s for the result frame.
        ' Byte 3 of 0x62 means complete, 0x45 means stopped early, and byte 7 minus 48 gives the
        ' notes paid. Any other byte 3 leaves every note unpaid.
        On Error GoTo errHandle

        Dim bRC As Boolean = False
        Dim bData() As Byte, bCmd As Byte()
        Dim lPort As IntPtr, iReadCount As Integer
        Dim dTime As DateTime
        Dim sMsg As String
        Dim bCnt(), bCRC() As Byte
        Dim iPay As Integer

        piUnPay = piPayCount

        If Not bmBase.PortOpen("COM5", lPort, 9600, 0, 1000) Then
            sMsg = bmBase._T("連接退鈔機失敗", "") & "COM5"
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If
        '
        sMsg = bmBase._T("連接退鈔機:", "") & "COM5"


        ReDim bData(20)

        ' Query status
        bCmd = {&H2, &H30, &H30, &H53, &H30, &H30, &H30, &H30, &H75, &H3}

        ' The status frame is STX, "00S0000", checksum, ETX. Its checksum 0x75 is the low byte of
        ' the sum of the first eight bytes (0x175), the same rule CalcSum applies.
        bmBase.PortPut(lPort, bCmd)
        '
        iReadCount = 0
        bmBase.Pause(0.1)
        bmBase.DoEvents()


        If Not bmBase.PortRead(lPort, bData, 10, iReadCount) Then
            sMsg = bmBase._T("Pay100:退鈔機無回應(1)", "")
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If

        ' Dispense 100
        bCnt = BitConverter.GetBytes(piPayCount + 48)
        ' The count is sent as one byte equal to 48 plus the count, so 1 to 9 become the ASCII
        ' digits. On a little-endian machine, bCnt(0) is the low byte of the Integer.
        bCRC = {&H2, &H30, &H30, &H42, &H30, &H30, &H30, bCnt(0)}

        bCmd = {&H2, &H30, &H30, &H42, &H30, &H30, &H30, bCnt(0), &H64, &H3}

        ' The 0x64 placeholder is replaced by the real checksum. For three notes the sum is 0x167,
        ' so the byte sent is 0x67.
        bCmd(8) = CalcSum(bCRC)
        bmBase.PortPut(lPort, bCmd)
        '
        If Not bmBase.PortRead(lPort, bData, 1, iReadCount) Then
            sMsg = bmBase._T("Pay100:退鈔機無回應(2)", "")
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If
        '
        If bData(0) = &HA Then
            sMsg = "退鈔機回應錯誤"
            bmBase.WriteLog(sMsg)
            GoTo PortErr
        End If
        '
        dTime = Now()
        iReadCount = 0
        iPay = 0
        Do
            bmBase.Pause(0.1)
            bmBase.DoEvents()
            If Math.Abs(DateDiff(DateInterval.Second, dTime, Now())) > 30 Then
                bmBase.WriteLog("退鈔機作業逾時  ")
                Exit Do
            End If
            ' Each round reads up to ten bytes. The loop ends on the first non-empty read or after
            ' 30 seconds.
            bmBase.PortRead(lPort, bData, 10, iReadCount)
        Loop While iReadCount <= 0

        If bData(3) <> &H45 And bData(3) <> &H62 Then
            piUnPay = piPayCount
            bmBase.WriteLog("退鈔機有錯誤發生:" & bmBase.HexDumpA(bData, 10, " "))
            GoTo PortErr
        Else
            ' Byte 7 is an ASCII digit. For example, 0x32 gives 2 paid, and with 3 requested
            ' piUnPay becomes 1.
            iPay = bData(7) - 48
            piUnPay = piPayCount - iPay

            If bData(3) = &H45 Then
                bmBase.WriteLog("退鈔機有錯誤發生,已退張數:" & iPay & "/" & bmBase.HexDumpA(bData, 10, " "))
            Else
                bRC = True
            End If
        End If
        '
PortErr:
        On Error Resume Next

        bmBase.PortClose(lPort)
        Pay100 = bRC

        Exit Function
errHandle:
        bmBase.ErrorSave("Pay100", "")
        GoTo PortErr

        Resume Next
    End Function

    Function CalcSum(pArray As Byte()) As Byte
        ' Adds the bytes as unsigned values into an Integer and keeps the low eight bits. For
        ' example, a sum of 0x167 gives 0x67. An empty array gives 0.
        Dim iValue As Integer = 0
        Dim i As Integer
        For i = 0 To pArray.Count - 1
            iValue = iValue + pArray(i)
        Next

        CalcSum = CByte(iValue Mod 256)

        Exit Function
    End Function

End Module

'
