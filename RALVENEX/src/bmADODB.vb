''' <summary>
''' Database helpers reached without a connection at hand: the ADO connection gCnt behind goFC,
''' the kind of database (gDBType), and xxPARAM, xxNO, xxAPLog and xxCode through poFC or goFC.
''' </summary>
Public Module bmADODB
    ''' <summary>The statement being built; the printing code shares it.</summary>
    Public vSQL As String = ""
    Public gCnt As ADODB.Connection
    Public gDBType As DBType = DBType.Unknow

    ''' <summary>Opens psCntStr into poCnt; False (and a log line) when it can't be opened.</summary>
    Public Function ConnectADO(ByVal psCntStr As String, ByRef poCnt As ADODB.Connection, Optional ByVal piTimeOut As Integer = 15) As Boolean
        Try
            poCnt = New ADODB.Connection
            poCnt.ConnectionTimeout = piTimeOut
            poCnt.Open(psCntStr)
            Return True
        Catch ex As Exception
            WriteErr(ex, "ConnectADO")
            Return False
        End Try
    End Function

    ''' <summary>Sets gDBType from the words of a connection string.</summary>
    Public Sub SetDBType(ByVal psCntStr As String)
        Dim sCnt As String = UCase(psCntStr)
        If sCnt.Contains("SQLITE") Then
            gDBType = DBType.SQLite
        ElseIf sCnt.Contains("SQLOLEDB") OrElse sCnt.Contains("SQL SERVER") Then
            gDBType = DBType.MSSQL
        ElseIf sCnt.Contains("POSTGRESQL") Then
            gDBType = DBType.Postgres
        ElseIf sCnt.Contains("JET") Then
            gDBType = DBType.Access
        ElseIf sCnt.Contains("ORACLE") OrElse sCnt.Contains("ORAOLEDB") Then
            gDBType = DBType.Oracle
        Else
            gDBType = DBType.Unknow
        End If
    End Sub

    Public Function GetParamValue(ByVal psParamID As String, ByRef psValue As String, Optional ByVal poFC As FitsConnection = Nothing) As Boolean
        Return If(poFC, goFC).GetParamValue(psParamID, psValue)
    End Function

    Public Function GetNextXXNo(ByVal psType As String, ByVal psNoBy As String, ByRef pvSeq As Object, ByRef psNo As String, Optional ByVal poFC As FitsConnection = Nothing) As Boolean
        Return If(poFC, goFC).GetNextXXNo(psType, psNoBy, pvSeq, psNo)
    End Function

    ''' <summary>Adds a row to xxAPLog (program, function, message); a failure is only logged.</summary>
    Public Sub WriteAPLog(ByVal psAPName As String, ByVal psFuncName As String, ByVal psMsg As String, Optional ByVal poFC As FitsConnection = Nothing)
        Try
            Dim oFC As FitsConnection = If(poFC, goFC)
            oFC.ExecuteParam("INSERT INTO xxAPLog (APName, FuncName, LogMsg) VALUES (?, ?, ?)", 0, psAPName, psFuncName, psMsg)
        Catch ex As Exception
            WriteErr(ex, "WriteAPLog " & psFuncName & ":" & psMsg)
        End Try
    End Sub

    ''' <summary>xxCode's Dscp (and ProgCode, e.g. a slip colour) for psCode of psCodeType; False when there is none.</summary>
    Public Function GetCodeDscp(ByVal psCodeType As String, ByVal psCode As String, ByRef psDscp As String, Optional ByRef psProgCode As String = "", Optional ByVal poFC As FitsConnection = Nothing) As Boolean
        Try
            Dim oRS As FitsRS = If(poFC, goFC).ExecuteParam("SELECT Dscp, ProgCode FROM xxCode WHERE CodeType = ? AND Code = ?", 0, psCodeType, psCode)
            If oRS.EOF Then Return False
            psDscp = oRS("Dscp")
            psProgCode = oRS("ProgCode")
            Return True
        Catch ex As Exception
            WriteErr(ex, "GetCodeDscp " & psCodeType & "/" & psCode)
            Return False
        End Try
    End Function
End Module
