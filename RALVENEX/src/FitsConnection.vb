''' <summary>
''' The kiosk's connection to a database, over an ADODB.Connection: SQL text in, FitsRS out (for
''' UPDATE and DELETE too), the xxPARAM settings, the xxNO numbering and transactions.
''' </summary>
Public Class FitsConnection
    Private moCnt As ADODB.Connection

    ''' <summary>Opens psConnStr; IsOpen tells whether it opened.</summary>
    Public Sub New(ByVal psConnStr As String)
        ConnectADO(psConnStr, moCnt, 15)
    End Sub

    ''' <summary>Works on poCnt, already opened with psConnStr.</summary>
    Public Sub New(ByVal poCnt As ADODB.Connection, ByVal psConnStr As String)
        moCnt = poCnt
    End Sub

    ''' <summary>Lets goFC stand where an ADODB.Connection is asked for.</summary>
    Public Shared Widening Operator CType(ByVal poFC As FitsConnection) As ADODB.Connection
        Return poFC.moCnt
    End Operator

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return moCnt IsNot Nothing AndAlso moCnt.State = ADODB.ObjectStateEnum.adStateOpen
        End Get
    End Property

    ''' <summary>The statement Execute runs when it is given none.</summary>
    Public Property SQL As String = ""

    ''' <summary>Runs psSQL, or SQL when psSQL is ""; piRecAffected gets the rows changed.</summary>
    Public Function Execute(Optional ByVal psSQL As String = "", Optional ByRef piRecAffected As Integer = 0) As FitsRS
        If psSQL = "" Then psSQL = SQL
        Return New FitsRS(moCnt.Execute(psSQL, piRecAffected))
    End Function

    Public Function ExecuteSet(ByVal psSQL As String) As FitsRS
        Return Execute(psSQL)
    End Function

    ''' <summary>Runs psSQL with pvValues for its "?" marks.</summary>
    Friend Function ExecuteParam(ByVal psSQL As String, ByRef piRecAffected As Integer, ByVal ParamArray pvValues() As Object) As FitsRS
        Dim oCmd As New ADODB.Command
        oCmd.ActiveConnection = moCnt
        oCmd.CommandText = psSQL
        Return New FitsRS(oCmd.Execute(piRecAffected, pvValues))
    End Function

    Public Sub BeginTrans()
        moCnt.BeginTrans()
    End Sub

    Public Sub CommitTrans()
        moCnt.CommitTrans()
    End Sub

    Public Sub RollbackTrans()
        moCnt.RollbackTrans()
    End Sub

    ''' <summary>A date as an SQL literal; dates are kept as text in gCalendar's form.</summary>
    Public Function QuotDate(ByVal pvDate As Object, Optional ByVal psFormat As String = "") As String
        Dim sDate As String = bmBase.QuotDate(pvDate, psFormat)
        If gDBType = DBType.Access AndAlso sDate <> "NULL" Then sDate = "#" & sDate.Trim("'"c) & "#"
        Return sDate
    End Function

    Public Function TableExists(ByVal psTable As String) As Boolean
        Try
            Execute("SELECT * FROM " & psTable & " WHERE 1 = 0")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>xxPARAM's value for psParamID; False when there is no such row.</summary>
    Public Function GetParamValue(ByVal psParamID As String, ByRef psValue As String) As Boolean
        Try
            Dim oRS As FitsRS = ExecuteParam("SELECT ParamValue FROM xxPARAM WHERE ParamID = ?", 0, psParamID)
            If oRS.EOF Then Return False
            psValue = oRS("ParamValue")
            Return True
        Catch ex As Exception
            WriteErr(ex, "GetParamValue " & psParamID)
            Return False
        End Try
    End Function

    Public Function Param(ByVal psParamID As String, ByVal psDefault As String) As String
        Dim sValue As String = ""
        If GetParamValue(psParamID, sValue) Then Return sValue
        Return psDefault
    End Function

    ''' <summary>Stores pvValue as xxPARAM's value for psParamID, adding the row if it is new.</summary>
    Public Sub SetParamValue(ByVal psParamID As String, ByVal pvValue As String)
        Dim iRec As Integer
        ExecuteParam("UPDATE xxPARAM SET ParamValue = ? WHERE ParamID = ?", iRec, pvValue, psParamID)
        If iRec = 0 Then ExecuteParam("INSERT INTO xxPARAM (ParamID, ParamName, ParamValue) VALUES (?, ?, ?)", 0, psParamID, psParamID, pvValue)
    End Sub

    ''' <summary>
    ''' The next number for psType under the key psNoBy (a date such as 20240131, or a date and a
    ''' suffix): 1, 2, 3 ... for each type and key, kept in xxNO. psNo gets the number as text, or
    ''' the error when it fails.
    ''' </summary>
    Public Function GetNextXXNo(ByVal psType As String, ByVal psNoBy As String, ByRef pvSeq As Object, ByRef psNo As String) As Boolean
        Try
            Dim iRec As Integer
            ExecuteParam("UPDATE xxNO SET LastNo = LastNo + 1 WHERE NoType = ? AND NoBy = ?", iRec, psType, psNoBy)
            If iRec = 0 Then ExecuteParam("INSERT INTO xxNO (NoType, NoBy, LastNo) VALUES (?, ?, 1)", 0, psType, psNoBy)
            Dim oRS As FitsRS = ExecuteParam("SELECT LastNo FROM xxNO WHERE NoType = ? AND NoBy = ?", 0, psType, psNoBy)
            pvSeq = CInt(oRS("LastNo"))
            psNo = CStr(pvSeq)
            Return True
        Catch ex As Exception
            psNo = ex.Message
            WriteErr(ex, "GetNextXXNo " & psType & "/" & psNoBy)
            Return False
        End Try
    End Function
End Class
