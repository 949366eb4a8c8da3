Imports System.IO
Imports RALVENEX
Imports Xunit

' RALVENEX's data layer (FitsConnection, FitsRS, FitsData, bmADODB) over the ADODB stand-in, on
' databases made from the shipped schema in a temp folder.
Public Class DataLayerTests
    Implements IDisposable
    Private msDir As String = ""

    Public Sub Dispose() Implements IDisposable.Dispose
        If msDir <> "" Then Directory.Delete(msDir, True)
    End Sub

    ' A temp folder with bin\ (the working folder) and DB\ holding BKSQL.db and BK35MENU.db from schema.sql.
    Private Function NewDBFolder() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "kiosk-data-" & Guid.NewGuid.ToString("N"))
        msDir = sDir
        Directory.CreateDirectory(Path.Combine(sDir, "bin"))
        Directory.CreateDirectory(Path.Combine(sDir, "DB"))
        Dim sSchema As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "RALVENEX", "DB", "schema.sql"))
        For Each sName As String In {"BKSQL", "BK35MENU"}
            Dim oCnt As ADODB.Connection = Nothing
            Assert.True(ConnectADO("DRIVER=SQLite3 ODBC Driver;Database=" & Path.Combine(sDir, "DB", sName & ".db") & ";", oCnt, 10))
            For Each sStmt As String In sSchema.Split(";"c)
                If sStmt.Trim <> "" Then oCnt.Execute(sStmt)
            Next
        Next
        Return sDir
    End Function

    Private Shared Function OpenBKSQL(ByVal psDir As String) As FitsConnection
        Dim oCnt As ADODB.Connection = Nothing
        Dim sCnt As String = "DRIVER=SQLite3 ODBC Driver;Database=" & Path.Combine(psDir, "DB", "BKSQL.db") & ";"
        Assert.True(ConnectADO(sCnt, oCnt, 10))
        Return New FitsConnection(oCnt, sCnt)
    End Function

    Private Shared Function NewOrderItem(ByVal psName As String, ByVal pdQty As Decimal) As ORDERI
        Dim oItem As New ORDERI
        oItem.OPDate = ""
        oItem.OrderPID = "A1-1"
        oItem.ItemName = psName
        oItem.Qty = pdQty
        oItem.Remark = "少冰"
        Return oItem
    End Function

    ' The start: the SQLite branch's ODBC strings (relative, with "\") and, on every later start,
    ' the SQLOLEDB strings, which the stand-in opens as the same files in ..\DB.
    <Fact>
    Public Sub BothStartBranchesOpenTheSameDatabases()
        Dim sDir As String = NewDBFolder()
        Dim sWorkDir As String = Environment.CurrentDirectory
        Try
            Environment.CurrentDirectory = Path.Combine(sDir, "bin")
            Assert.True(New FitsConnection("DRIVER=SQLite3 ODBC Driver;Database=..\DB\BK35MENU.db;").IsOpen)
            Dim oCnt As ADODB.Connection = Nothing
            Assert.True(ConnectADO("DRIVER=SQLite3 ODBC Driver;Database=..\DB\BKSQL.db;", oCnt, 10))
            Dim oFC As New FitsConnection(oCnt, "")
            oFC.SetParamValue("OPDate", "2024/01/31")

            Assert.True(New FitsConnection("PROVIDER=SQLOLEDB;DATA SOURCE=(LOCAL);INITIAL CATALOG=BK35MENU;USER ID=idsa;Password=x;").IsOpen)
            Assert.True(ConnectADO("PROVIDER=SQLOLEDB;DATA SOURCE=(LOCAL);INITIAL CATALOG=BKSQL;USER ID=idsa;Password=x;", oCnt, 10))
            Assert.Equal("2024/01/31", New FitsConnection(oCnt, "").Param("OPDate", ""))
        Finally
            Environment.CurrentDirectory = sWorkDir
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionsThatCannotOpenSayFalse()
        Dim sDir As String = NewDBFolder()
        Dim oCnt As ADODB.Connection = Nothing
        Assert.False(New FitsConnection("DRIVER=SQLite3 ODBC Driver;Database=" & Path.Combine(sDir, "none", "BKSQL.db") & ";").IsOpen)
        Environment.SetEnvironmentVariable("KIOSK_DB_DIR", Path.Combine(sDir, "DB"))
        Try
            Assert.True(ConnectADO("PROVIDER=SQLOLEDB;DATA SOURCE=(LOCAL);INITIAL CATALOG=BKSQL;", oCnt, 10))
            Assert.False(ConnectADO("PROVIDER=SQLOLEDB;DATA SOURCE=(LOCAL);INITIAL CATALOG=NOSUCH;", oCnt, 10))
            Assert.False(ConnectADO("PROVIDER=SQLOLEDB;DATA SOURCE=SERVER2;INITIAL CATALOG=BKSQL;", oCnt, 10))
        Finally
            Environment.SetEnvironmentVariable("KIOSK_DB_DIR", Nothing)
        End Try
    End Sub

    ' An open order's OPDate is NULL: it goes in from "" and reads back as "", under any case of
    ' its name, as do the grouped sums the slips print.
    <Fact>
    Public Sub RowsReadNullAsEmptyAndNamesWithoutCase()
        Dim oFC As FitsConnection = OpenBKSQL(NewDBFolder())
        Assert.True(NewOrderItem("紅茶", 2).AddNew(oFC))
        Assert.True(NewOrderItem("紅茶", 1).AddNew(oFC))
        Dim oRS As FitsRS = oFC.Execute("SELECT OPDate, ItemName, Sum(Qty) as SumQty FROM ORDERI WHERE OPDate Is Null GROUP BY OPDate, ItemName")
        Assert.False(oRS.EOF)
        Assert.Equal("", oRS("opdate"))
        Assert.Equal("3", oRS("SumQTy"))
        Assert.Equal("紅茶", oRS.Fields("ITEMNAME"))
        Assert.Equal("紅茶", oRS!ItemName)
        Assert.Equal("少冰", New ORDERI(oFC.Execute("SELECT * FROM ORDERI")).Remark)
        Assert.False(oRS.MoveNext())
        Assert.True(oRS.EOF)
    End Sub

    ' fmList saves one ORDERI object per row inside a transaction: each AddNew is a new row, and a
    ' rollback takes them all back.
    <Fact>
    Public Sub TransactionRollsBackRowsAndCommitKeepsThem()
        Dim oFC As FitsConnection = OpenBKSQL(NewDBFolder())
        Dim oItem As ORDERI = NewOrderItem("咖啡", 1)
        oFC.BeginTrans()
        Assert.True(oItem.AddNew(oFC))
        Dim lFirst As Long = oItem.RNo
        Assert.True(oItem.AddNew(oFC))
        Assert.Equal(lFirst + 1, oItem.RNo)
        oFC.RollbackTrans()
        Assert.Equal("0", oFC.Execute("SELECT count(*) FROM ORDERI")(0))
        oFC.BeginTrans()
        oItem.AddNew(oFC)
        oItem.AddNew(oFC)
        oFC.CommitTrans()
        Assert.Equal("2", oFC.Execute("SELECT count(*) FROM ORDERI")(0))
    End Sub

    <Fact>
    Public Sub NumbersRisePerTypeAndDateKey()
        Dim oFC As FitsConnection = OpenBKSQL(NewDBFolder())
        Dim vSeq As Object = "ON23"
        Dim sNo As String = ""
        For Each sCase As String In {"CK 20240131 1", "CK 20240131 2", "CK 20240201 1", "O 20240131 1", "CK 20240131 3"}
            Dim s() As String = sCase.Split(" "c)
            Assert.True(GetNextXXNo(s(0), s(1), vSeq, sNo, oFC))
            Assert.Equal(s(2), CStr(vSeq))
        Next
        oFC.Execute("DROP TABLE xxNO")
        Assert.False(oFC.GetNextXXNo("CK", "20240131", vSeq, sNo))
        Assert.Contains("xxNO", sNo)
    End Sub

    ' PrintKPort's kitchen-slip SQL uses T-SQL's Left() and len(), which SQLite lacks.
    <Fact>
    Public Sub KitchenSlipSqlRunsOnSQLite()
        Dim oFC As FitsConnection = OpenBKSQL(NewDBFolder())
        NewOrderItem("^分隔", 1).AddNew(oFC)
        NewOrderItem("Left(x, 1)", 1).AddNew(oFC)
        Dim oRS As FitsRS = oFC.Execute("SELECT ItemName FROM ORDERI WHERE Left(ItemName, 1) <> '^' AND len(OrderPID) <= 6 AND ItemName <> 'Left(y, 1)' ORDER BY ListNO")
        Assert.Equal("Left(x, 1)", oRS("ItemName"))
        Assert.False(oRS.MoveNext())
    End Sub

    <Fact>
    Public Sub ParamsAreReadAddedAndChanged()
        Dim oFC As FitsConnection = OpenBKSQL(NewDBFolder())
        Dim sValue As String = "kept"
        Assert.False(oFC.GetParamValue("DALBEZO_Discount", sValue))
        Assert.Equal("kept", sValue)
        Assert.Equal("14", oFC.Param("ItemNoteFontSize", "14"))
        oFC.SetParamValue("UseDALBEZO", "N")
        oFC.SetParamValue("UseDALBEZO", "Y")
        Assert.True(GetParamValue("UseDALBEZO", sValue, oFC))
        Assert.Equal("Y", sValue)
        Assert.Equal("1", oFC.Execute("SELECT count(*) FROM xxPARAM")(0))
    End Sub
End Class
