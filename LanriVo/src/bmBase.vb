Option Strict Off
Option Explicit On

Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' Helpers shared by the three parts: serial ports and printers, logs, ini files, text measured in
''' Big5 bytes, and starting programs. LanriVo holds the one copy; RALVENEX and InvPost reach it
''' through their reference to LanriVo.
''' </summary>
Public Module bmBase

    Public gLOGFile As String = ""
    Public gERRFile As String = ""
    Public gWorkDir As String = ""
    Public gINIFile As String = ""
    Public gCalendar As String = "yyyy/MM/dd"
    Public gAmtFmt As String = "#,##0"

    ' Receipts, slips and the kiosk's text files use the Traditional Chinese code page.
    Private ReadOnly moBig5 As Encoding = Encoding.GetEncoding(950)
    ' Open ports and printers by handle: a SerialPort or, for a network printer, a TcpClient.
    Private ReadOnly moPorts As New Dictionary(Of IntPtr, Object)
    Private miLastHandle As Integer = 0

#Region " Ports and printers "

    ''' <summary>Opens a serial port; parity 0 is none, 2 is even.</summary>
    Public Function PortOpen(ByVal psPort As String, ByRef phPort As IntPtr, ByVal piBaud As Integer, ByVal piParity As Integer, ByVal piTimeOut As Integer, Optional ByVal piDataBits As Integer = 8) As Boolean
        Try
            Dim oPort As New SerialPort(psPort, piBaud, CType(piParity, Parity), piDataBits, StopBits.One)
            oPort.ReadTimeout = piTimeOut
            oPort.WriteTimeout = piTimeOut
            oPort.Open()
            phPort = AddHandle(oPort)
            Return True
        Catch ex As Exception
            WriteLog("PortOpen(" & psPort & "):" & ex.Message)
            phPort = IntPtr.Zero
            Return False
        End Try
    End Function

    Public Function PortPut(ByVal phPort As IntPtr, ByVal pBytes As Byte()) As Boolean
        Try
            Dim oPort As Object = moPorts(phPort)
            If TypeOf oPort Is SerialPort Then
                CType(oPort, SerialPort).Write(pBytes, 0, pBytes.Length)
            Else
                CType(oPort, TcpClient).GetStream().Write(pBytes, 0, pBytes.Length)
            End If
            Return True
        Catch ex As Exception
            WriteLog("PortPut:" & ex.Message)
            Return False
        End Try
    End Function

    Public Function PortPut(ByVal phPort As IntPtr, ByVal psText As String) As Boolean
        Return PortPut(phPort, moBig5.GetBytes(psText))
    End Function

    ''' <summary>
    ''' Reads into pBuffer from index 0 until piCount bytes have come or the port's timeout has
    ''' passed; piRead holds what came. False only when the port can't be read.
    ''' </summary>
    Public Function PortRead(ByVal phPort As IntPtr, ByRef pBuffer() As Byte, ByVal piCount As Integer, ByRef piRead As Integer) As Boolean
        piRead = 0
        Try
            Dim oPort As Object = moPorts(phPort)
            If pBuffer Is Nothing OrElse pBuffer.Length < piCount Then ReDim Preserve pBuffer(piCount - 1)
            Dim oStream As Stream
            Dim iTimeOut As Integer
            If TypeOf oPort Is SerialPort Then
                oStream = CType(oPort, SerialPort).BaseStream
                iTimeOut = CType(oPort, SerialPort).ReadTimeout
            Else
                oStream = CType(oPort, TcpClient).GetStream()
                iTimeOut = oStream.ReadTimeout
            End If
            Dim dEnd As DateTime = Now.AddMilliseconds(iTimeOut)
            Do While piRead < piCount
                Dim iLeft As Integer = CInt((dEnd - Now).TotalMilliseconds)
                If iLeft <= 0 Then Exit Do
                oStream.ReadTimeout = iLeft
                Try
                    Dim iGot As Integer = oStream.Read(pBuffer, piRead, piCount - piRead)
                    If iGot <= 0 Then Exit Do
                    piRead += iGot
                Catch ex As TimeoutException
                    Exit Do
                Catch ex As IOException When TypeOf ex.InnerException Is SocketException
                    Exit Do
                End Try
            Loop
            Return True
        Catch ex As Exception
            WriteLog("PortRead:" & ex.Message)
            Return False
        End Try
    End Function

    Public Function PortClose(ByVal phPort As IntPtr) As Boolean
        Try
            If Not moPorts.ContainsKey(phPort) Then Return False
            CType(moPorts(phPort), IDisposable).Dispose()
            moPorts.Remove(phPort)
            Return True
        Catch ex As Exception
            WriteLog("PortClose:" & ex.Message)
            Return False
        End Try
    End Function

    Private Function AddHandle(ByVal poPort As Object) As IntPtr
        miLastHandle += 1
        moPorts(New IntPtr(miLastHandle)) = poPort
        Return New IntPtr(miLastHandle)
    End Function

    ''' <summary>
    ''' Opens a printer by the name the settings give it: a serial port (COMn), or a network
    ''' printer as address[:port] (port 9100 when none is given).
    ''' </summary>
    Public Function EP_Open(ByVal psPrinter As String, ByRef phPrinter As IntPtr, Optional ByVal piBaud As Integer = 9600, Optional ByVal piParity As Integer = 0) As Boolean
        If psPrinter.ToUpper.StartsWith("COM") Then
            Return PortOpen(psPrinter, phPrinter, piBaud, piParity, 1000)
        End If
        Dim sMsg As String = ""
        Dim oClient As TcpClient = ConnectPrinter(psPrinter, sMsg)
        If oClient Is Nothing Then
            WriteLog("EP_Open(" & psPrinter & "):" & sMsg)
            Return False
        End If
        oClient.GetStream().ReadTimeout = 1000
        phPrinter = AddHandle(oClient)
        Return True
    End Function

    Public Function EP_Put(ByVal psPrinter As String, ByVal phPrinter As IntPtr, ByVal psText As String) As Boolean
        Return PortPut(phPrinter, psText)
    End Function

    Public Function EP_Close(ByVal psPrinter As String, ByVal phPrinter As IntPtr) As Boolean
        Return PortClose(phPrinter)
    End Function

    Public Function EscP_Open(ByVal psPrinter As String, ByRef phPrinter As IntPtr) As Boolean
        Return EP_Open(psPrinter, phPrinter)
    End Function

    Public Function EscP_Text(ByVal phPrinter As IntPtr, ByVal psText As String) As Boolean
        Return PortPut(phPrinter, psText)
    End Function

    Public Function EscP_Line(ByVal phPrinter As IntPtr, ByVal psText As String) As Boolean
        Return PortPut(phPrinter, psText & vbCrLf)
    End Function

    Public Function EscP_Close(ByVal phPrinter As IntPtr) As Boolean
        Return PortClose(phPrinter)
    End Function

    ''' <summary>
    ''' Asks an ESC/POS printer for its status (DLE EOT 1) and its paper sensor (DLE EOT 4). True
    ''' when it answers online (bit 3 clear) with paper (bits 5 and 6 clear).
    ''' </summary>
    Public Function CheckPrinterStatus(ByVal psType As String, ByVal psPrinter As String) As Boolean
        Dim hPrinter As IntPtr
        Dim bData() As Byte = New Byte(0) {}
        Dim iRead As Integer
        If Not EP_Open(psPrinter, hPrinter) Then Return False
        Try
            PortPut(hPrinter, New Byte() {&H10, &H4, 1})
            PortRead(hPrinter, bData, 1, iRead)
            If iRead < 1 OrElse GetBit(bData(0), 3) = 1 Then
                WriteLog("CheckPrinterStatus(" & psType & "," & psPrinter & "):" & HexDumpA(bData, iRead, " "))
                Return False
            End If
            PortPut(hPrinter, New Byte() {&H10, &H4, 4})
            PortRead(hPrinter, bData, 1, iRead)
            If iRead < 1 OrElse (bData(0) And &H60) <> 0 Then
                WriteLog("CheckPrinterStatus(" & psType & "," & psPrinter & ") paper:" & HexDumpA(bData, iRead, " "))
                Return False
            End If
            Return True
        Finally
            PortClose(hPrinter)
        End Try
    End Function

    ''' <summary>True when a network printer (address[:port]) accepts a connection.</summary>
    Public Function CheckNetPrinter(ByVal psAddress As String, ByRef psMsg As String) As Boolean
        Dim oClient As TcpClient = ConnectPrinter(psAddress, psMsg)
        If oClient Is Nothing Then Return False
        oClient.Close()
        Return True
    End Function

    Private Function ConnectPrinter(ByVal psAddress As String, ByRef psMsg As String) As TcpClient
        Dim sPart() As String = psAddress.Split(":"c)
        Dim iPort As Integer = If(sPart.Length > 1, CInt(Val(sPart(1))), 9100)
        Dim oClient As New TcpClient
        Try
            If oClient.ConnectAsync(sPart(0), iPort).Wait(2000) Then Return oClient
            psMsg = psAddress & " timeout"
        Catch ex As Exception
            psMsg = psAddress & " " & If(ex.InnerException, ex).Message
        End Try
        oClient.Close()
        Return Nothing
    End Function

#End Region

#Region " Logs and errors "

    ''' <summary>Appends a time-stamped line to gLOGFile, or to psFile (in gWorkDir when it names no folder).</summary>
    Public Sub WriteLog(ByVal psMsg As String, Optional ByVal psFile As String = "")
        Try
            Dim sFile As String = If(psFile = "", gLOGFile, psFile)
            If sFile = "" Then Exit Sub
            If Not sFile.Contains("\") AndAlso Not sFile.Contains("/") Then sFile = gWorkDir & sFile
            File.AppendAllText(sFile, Format(Now, "yyyy/MM/dd HH:mm:ss") & " " & psMsg & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Logs the current Err without showing anything.</summary>
    Public Sub ErrorSave(ByVal psProc As String, Optional ByVal psExtra As String = "")
        Dim sMsg As String = "Error " & psProc & ":" & Err.Number & " " & Err.Description & " " & psExtra
        WriteLog(sMsg)
        If gERRFile <> "" Then WriteLog(sMsg, gERRFile)
    End Sub

    ''' <summary>Logs the current Err and shows it in a message that closes by itself.</summary>
    Public Sub ErrorProc(ByVal psProc As String)
        Dim sMsg As String = psProc & ":" & Err.Description
        ErrorSave(psProc)
        frmMsg.ShowMsg(sMsg, 10, False)
    End Sub

    Public Sub WriteErr(ByVal ex As Exception, ByVal psProc As String)
        WriteLog(psProc & ":" & ex.Message)
        If gERRFile <> "" Then WriteLog(psProc & ":" & ex.ToString, gERRFile)
    End Sub

    ''' <summary>The calling procedure as Class.Method.</summary>
    Public ReadOnly Property FullProcName As String
        <MethodImpl(MethodImplOptions.NoInlining)>
        Get
            Dim oMethod = New StackFrame(1).GetMethod
            Return oMethod.DeclaringType.Name & "." & oMethod.Name
        End Get
    End Property

    Public Function HexDumpA(ByVal pBytes As Byte(), ByVal piMax As Integer, ByVal psSep As String) As String
        Dim sHex As New List(Of String)
        For i As Integer = 0 To Math.Min(piMax, pBytes.Length) - 1
            sHex.Add(pBytes(i).ToString("X2"))
        Next
        Return String.Join(psSep, sHex)
    End Function

    Public Function HexDump(ByVal psText As String, ByVal piMax As Integer) As String
        Return HexDumpA(moBig5.GetBytes(psText), piMax, " ")
    End Function

    Public Function GetBit(ByVal pByte As Byte, ByVal piBit As Integer) As Integer
        Return (pByte >> piBit) And 1
    End Function

#End Region

#Region " Text "

    ''' <summary>The text to show; the kiosk keeps its captions in one language.</summary>
    Public Function _T(ByVal psText As String, Optional ByVal psKey As String = "") As String
        Return psText
    End Function

    Public Sub initCaption(ByVal poControl As Control)
        poControl.Text = _T(poControl.Text)
        For Each oChild As Control In poControl.Controls
            initCaption(oChild)
        Next
    End Sub

    Public Function LeftFS(ByVal pvText As Object, ByVal piLen As Integer) As String
        If piLen <= 0 Then Return ""
        Return Left(pvText & "", piLen)
    End Function

    Public Function RightFS(ByVal pvText As Object, ByVal piLen As Integer) As String
        If piLen <= 0 Then Return ""
        Return Right(pvText & "", piLen)
    End Function

    ''' <summary>Val that takes Nothing, DBNull and amounts with thousands separators.</summary>
    Public Function ValFS(ByVal pvValue As Object) As Double
        If pvValue Is Nothing OrElse IsDBNull(pvValue) Then Return 0
        Return Val(CStr(pvValue).Replace(",", ""))
    End Function

    Public Function QuotStr(ByVal pvText As Object, Optional ByVal pbTrim As Boolean = True) As String
        Dim sText As String = pvText & ""
        If pbTrim Then sText = sText.Trim
        Return "'" & sText.Replace("'", "''") & "'"
    End Function

    ''' <summary>A date as a quoted SQL literal in gCalendar's form; NULL for an empty value.</summary>
    Public Function QuotDate(ByVal pvDate As Object, Optional ByVal psFormat As String = "") As String
        If pvDate Is Nothing OrElse IsDBNull(pvDate) OrElse CStr(pvDate) = "" Then Return "NULL"
        Return "'" & Format(CDate(pvDate), If(psFormat = "", gCalendar, psFormat)) & "'"
    End Function

    Public Function CVDate(ByVal pvDate As Object) As Date
        Return CDate(pvDate)
    End Function

    ''' <summary>
    ''' Format that takes the VB6 tokens the callers use (YYYY, DD, hh as the 24-hour clock) and
    ''' dates or numbers held in strings.
    ''' </summary>
    Public Function FormatFS(ByVal pvValue As Object, ByVal psFormat As String) As String
        If pvValue Is Nothing OrElse IsDBNull(pvValue) OrElse pvValue.ToString = "" Then Return ""
        Dim sFormat As String = psFormat.Replace("YYYY", "yyyy").Replace("DD", "dd")
        If Not sFormat.ToUpper.Contains("AM/PM") Then sFormat = sFormat.Replace("h", "H")
        If TypeOf pvValue Is String Then
            If IsNumeric(pvValue) Then
                pvValue = CDbl(pvValue)
            ElseIf IsDate(pvValue) Then
                pvValue = CDate(pvValue)
            End If
        End If
        Return Format(pvValue, sFormat)
    End Function

    ''' <summary>Length in Big5 bytes: a Chinese character counts 2.</summary>
    Public Function LenB(ByVal pvText As Object) As Integer
        Return moBig5.GetByteCount(pvText & "")
    End Function

    ' The longest start of the text that fits in piLen Big5 bytes.
    Private Function CutB(ByVal pvText As Object, ByVal piLen As Integer) As String
        Dim sText As String = pvText & ""
        Do While moBig5.GetByteCount(sText) > piLen
            sText = sText.Substring(0, sText.Length - 1)
        Loop
        Return sText
    End Function

    Public Function FixLenLeft(ByVal pvText As Object, ByVal piLen As Integer) As String
        Dim sText As String = CutB(pvText, piLen)
        Return sText & Space(piLen - LenB(sText))
    End Function

    Public Function FixLenRight(ByVal pvText As Object, ByVal piLen As Integer) As String
        Dim sText As String = CutB(pvText, piLen)
        Return Space(piLen - LenB(sText)) & sText
    End Function

    Public Function FixLenRightWith0(ByVal pvText As Object, ByVal piLen As Integer) As String
        Dim sText As String = CutB(pvText, piLen)
        Return New String("0"c, piLen - LenB(sText)) & sText
    End Function

    Public Function TranslateColor(ByVal psColor As String, ByVal pDefault As Color, ByVal pbOleColor As Boolean) As Color
        Try
            Dim iColor As Integer = CInt(Val(psColor.TrimEnd("&"c)))
            If pbOleColor Then Return ColorTranslator.FromOle(iColor)
            Return Color.FromArgb(iColor Or &HFF000000)
        Catch ex As Exception
            Return pDefault
        End Try
    End Function

    ''' <summary>
    ''' Kept for the caller that would encrypt a database password; the kiosk's cipher and key are
    ''' not part of this source, so it raises an error instead of inventing one.
    ''' </summary>
    Public Function Encrypt(ByVal psText As String, ByVal psKey As String) As String
        Throw New NotSupportedException("Encrypt")
    End Function

#End Region

#Region " Files and ini "

    ' MONO_IOMAP does not reach Mono's File.Exists and Directory.Exists, so a Windows path's "\"
    ' become this machine's separator here.
    Public Function DirExists(ByVal psPath As String) As Boolean
        Return Directory.Exists(psPath.Replace("\"c, Path.DirectorySeparatorChar))
    End Function

    Public Function FileExists(ByVal psPath As String) As Boolean
        Return File.Exists(psPath.Replace("\"c, Path.DirectorySeparatorChar))
    End Function

    Public Function AddBackslash(ByVal psPath As String, Optional ByVal psSep As String = "\") As String
        If psPath.EndsWith(psSep) Then Return psPath
        Return psPath & psSep
    End Function

    Public Function GetFileName(ByVal psPath As String) As String
        Return psPath.Substring(psPath.LastIndexOfAny({"\"c, "/"c}) + 1)
    End Function

    Public Function GetFileNameNoExt(ByVal psPath As String) As String
        Dim sName As String = GetFileName(psPath)
        If sName.Contains(".") Then sName = sName.Substring(0, sName.LastIndexOf("."c))
        Return sName
    End Function

    ''' <summary>Writes the file anew, in Big5 unless an encoding is given.</summary>
    Public Sub WriteText(ByVal psText As String, ByVal psFile As String, ByVal pEncoding As Encoding)
        File.WriteAllText(psFile, psText, If(pEncoding, moBig5))
    End Sub

    ''' <summary>
    ''' Reads an ini value: (key) from section PARAM of gINIFile, (section, key) from gINIFile, or
    ''' (file, section, key).
    ''' </summary>
    Public Function getIni(ByVal psArg1 As String, Optional ByVal psArg2 As String = Nothing, Optional ByVal psArg3 As String = Nothing) As String
        Dim sFile As String = gINIFile, sSection As String = "PARAM", sKey As String = psArg1
        If psArg3 IsNot Nothing Then
            sFile = psArg1 : sSection = psArg2 : sKey = psArg3
        ElseIf psArg2 IsNot Nothing Then
            sSection = psArg1 : sKey = psArg2
        End If
        If Not File.Exists(sFile) Then Return ""
        Dim sCurrent As String = ""
        For Each sLine As String In File.ReadAllLines(sFile, moBig5)
            sLine = sLine.Trim
            If sLine.StartsWith("[") Then
                sCurrent = sLine.Trim("["c, "]"c)
            ElseIf String.Equals(sCurrent, sSection, StringComparison.OrdinalIgnoreCase) AndAlso sLine.Contains("=") Then
                If String.Equals(sLine.Split("="c)(0).Trim, sKey, StringComparison.OrdinalIgnoreCase) Then
                    Return sLine.Substring(sLine.IndexOf("="c) + 1).Trim
                End If
            End If
        Next
        Return ""
    End Function

    ''' <summary>Writes an ini value: (section, key, value) into gINIFile, or (file, section, key, value).</summary>
    Public Sub putIni(ByVal psArg1 As String, ByVal psArg2 As String, ByVal psArg3 As String, Optional ByVal psArg4 As String = Nothing)
        Dim sFile As String = gINIFile, sSection As String = psArg1, sKey As String = psArg2, sValue As String = psArg3
        If psArg4 IsNot Nothing Then
            sFile = psArg1 : sSection = psArg2 : sKey = psArg3 : sValue = psArg4
        End If
        Dim oLines As New List(Of String)
        If File.Exists(sFile) Then oLines.AddRange(File.ReadAllLines(sFile, moBig5))
        Dim sCurrent As String = "", iSectionEnd As Integer = -1
        For i As Integer = 0 To oLines.Count - 1
            Dim sLine As String = oLines(i).Trim
            If sLine.StartsWith("[") Then
                sCurrent = sLine.Trim("["c, "]"c)
            ElseIf String.Equals(sCurrent, sSection, StringComparison.OrdinalIgnoreCase) Then
                If sLine.Contains("=") AndAlso String.Equals(sLine.Split("="c)(0).Trim, sKey, StringComparison.OrdinalIgnoreCase) Then
                    oLines(i) = sKey & "=" & sValue
                    File.WriteAllLines(sFile, oLines, moBig5)
                    Exit Sub
                End If
            End If
            If String.Equals(sCurrent, sSection, StringComparison.OrdinalIgnoreCase) AndAlso sLine <> "" Then iSectionEnd = i
        Next
        If iSectionEnd < 0 Then
            oLines.Add("[" & sSection & "]")
            iSectionEnd = oLines.Count - 1
        End If
        oLines.Insert(iSectionEnd + 1, sKey & "=" & sValue)
        File.WriteAllLines(sFile, oLines, moBig5)
    End Sub

#End Region

#Region " Programs and forms "

    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

    ''' <summary>Waits the seconds given while the forms go on answering.</summary>
    Public Sub Pause(ByVal pdSeconds As Double)
        Dim dEnd As DateTime = Now.AddSeconds(pdSeconds)
        Do While Now < dEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Starts a program: a name without a folder is looked for beside this program first. A
    ''' command line whose program does not exist is split at its first space.
    ''' </summary>
    Public Function StartProg(ByVal psCmd As String, ByVal psArgs As String, ByVal piStyle As Integer) As Boolean
        Dim sFile As String = psCmd
        If Not File.Exists(sFile) AndAlso sFile.Contains(" ") Then
            psArgs = (sFile.Substring(sFile.IndexOf(" "c) + 1) & " " & psArgs).Trim
            sFile = sFile.Substring(0, sFile.IndexOf(" "c))
        End If
        If Not Path.IsPathRooted(sFile) AndAlso File.Exists(Path.Combine(App.Path, sFile)) Then
            sFile = Path.Combine(App.Path, sFile)
        End If
        Try
            Dim oInfo As New ProcessStartInfo(sFile, psArgs)
            oInfo.UseShellExecute = False
            oInfo.CreateNoWindow = (piStyle = 0)
            Process.Start(oInfo)
            Return True
        Catch ex As Exception
            WriteLog("StartProg(" & psCmd & "):" & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens a program or document in its own folder. The path goes to the system as it is, so
    ''' its "\" become this machine's separator.
    ''' </summary>
    Public Function StartDoc(ByVal psFile As String, ByVal piStyle As Integer) As Boolean
        Try
            psFile = psFile.Replace("\"c, Path.DirectorySeparatorChar)
            Dim oInfo As New ProcessStartInfo(psFile)
            oInfo.UseShellExecute = False
            oInfo.WorkingDirectory = Path.GetDirectoryName(Path.GetFullPath(psFile))
            Process.Start(oInfo)
            Return True
        Catch ex As Exception
            WriteLog("StartDoc(" & psFile & "):" & ex.Message)
            Return False
        End Try
    End Function

    Public Function IsProcessRunning(ByVal psName As String) As Boolean
        Return Process.GetProcessesByName(Path.GetFileNameWithoutExtension(psName)).Length > 0
    End Function

    Public Sub KillProcessFS(ByVal psName As String)
        For Each oProc As Process In Process.GetProcessesByName(Path.GetFileNameWithoutExtension(psName))
            Try
                oProc.Kill()
            Catch ex As Exception
                WriteLog("KillProcessFS(" & psName & "):" & ex.Message)
            End Try
        Next
    End Sub

    Public Function CheckIDE() As Boolean
        Return Debugger.IsAttached
    End Function

    ''' <summary>Blinks a control's colours the number of times given, to draw the eye to it.</summary>
    Public Sub FlashControl(ByVal poControl As Control, ByVal piTimes As Integer)
        Dim oBack As Color = poControl.BackColor, oFore As Color = poControl.ForeColor
        For i As Integer = 1 To piTimes
            poControl.BackColor = oFore : poControl.ForeColor = oBack
            Pause(0.15)
            poControl.BackColor = oBack : poControl.ForeColor = oFore
            Pause(0.15)
        Next
    End Sub

    Public Sub CCenterForm(ByVal poForm As Form)
        Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        poForm.StartPosition = FormStartPosition.Manual
        poForm.Location = New Point(oArea.Left + (oArea.Width - poForm.Width) \ 2, oArea.Top + (oArea.Height - poForm.Height) \ 2)
    End Sub

    Public Sub RBottomForm(ByVal poForm As Form)
        Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        poForm.StartPosition = FormStartPosition.Manual
        poForm.Location = New Point(oArea.Right - poForm.Width, oArea.Bottom - poForm.Height)
    End Sub

#End Region

End Module
