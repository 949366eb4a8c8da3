' Stand-in for COM ADO (ADODB.Connection, Command, Recordset, Fields, Field), which can't be had
' here: only the members the kiosk calls, handing on to System.Data.Odbc.
'  - An ODBC string (DRIVER=...) goes to ODBC as it is, with the Database path's "\" made "/".
'  - SQL Server can't be had: PROVIDER=SQLOLEDB;DATA SOURCE=(LOCAL);INITIAL CATALOG=X opens the
'    SQLite database X.db through the "SQLite3 ODBC Driver", in the folder named by the environment
'    variable KIOSK_DB_DIR (default ..\DB, from the working folder). A missing X.db fails to open, as
'    a missing catalog would; any other provider or server fails to open, as if it can't be reached.
'  - SQLite lacks T-SQL's Left(s, n) and len(s) (LEFT is even a keyword there), so on SQLite they
'    are rewritten as substr(s, 1, n) and length(s) before the SQL runs.
'  - A Recordset holds all its rows (a static cursor), so it moves both ways.
Imports System.Text
Imports System.Text.RegularExpressions

Public Enum ObjectStateEnum
    adStateClosed = 0
    adStateOpen = 1
End Enum

Public Class Connection
    Private moConn As OdbcConnection
    Private moTrans As OdbcTransaction
    Private mbSQLite As Boolean

    ''' <summary>Seconds to wait for the open.</summary>
    Public Property ConnectionTimeout As Integer = 15

    Public ReadOnly Property State As ObjectStateEnum
        Get
            If moConn IsNot Nothing AndAlso moConn.State = ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
            Return ObjectStateEnum.adStateClosed
        End Get
    End Property

    Public Sub Open(ByVal ConnectionString As String)
        Dim sOdbc As String = OdbcString(ConnectionString)
        mbSQLite = sOdbc.ToUpper.Contains("SQLITE")
        moConn = New OdbcConnection(sOdbc)
        moConn.ConnectionTimeout = ConnectionTimeout
        moConn.Open()
    End Sub

    ''' <summary>Runs one statement; RecordsAffected is -1 for a SELECT.</summary>
    Public Function Execute(ByVal CommandText As String, Optional ByRef RecordsAffected As Integer = 0) As Recordset
        Return Run(CommandText, Nothing, RecordsAffected)
    End Function

    Public Sub BeginTrans()
        moTrans = moConn.BeginTransaction()
    End Sub

    Public Sub CommitTrans()
        moTrans.Commit()
        moTrans = Nothing
    End Sub

    Public Sub RollbackTrans()
        moTrans.Rollback()
        moTrans = Nothing
    End Sub

    Friend Function Run(ByVal psSQL As String, ByVal pvParams() As Object, ByRef piRecAffected As Integer) As Recordset
        If mbSQLite Then psSQL = SQLiteSql(psSQL)
        Using oCmd As New OdbcCommand(psSQL, moConn, moTrans)
            If pvParams IsNot Nothing Then
                For Each vValue As Object In pvParams
                    oCmd.Parameters.AddWithValue("?", If(vValue, DBNull.Value))
                Next
            End If
            Using oReader As OdbcDataReader = oCmd.ExecuteReader()
                Dim oRS As New Recordset(oReader)
                piRecAffected = oReader.RecordsAffected
                Return oRS
            End Using
        End Using
    End Function

    ''' <summary>The ODBC string for an ADO connection string (see the top of this file).</summary>
    Private Shared Function OdbcString(ByVal psConnStr As String) As String
        Dim oKeys As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each sPart As String In psConnStr.Split(";"c)
            Dim iEq As Integer = sPart.IndexOf("="c)
            If iEq > 0 Then oKeys(sPart.Substring(0, iEq).Trim) = sPart.Substring(iEq + 1).Trim
        Next
        If Not oKeys.ContainsKey("Provider") Then
            Return Regex.Replace(psConnStr, "(?i)(\bDatabase\s*=)([^;]*)", Function(m) m.Groups(1).Value & m.Groups(2).Value.Replace("\", "/"))
        End If
        Dim sServer As String = ""
        oKeys.TryGetValue("Data Source", sServer)
        If oKeys("Provider").ToUpper.StartsWith("SQLOLEDB") AndAlso sServer.ToUpper = "(LOCAL)" AndAlso oKeys.ContainsKey("Initial Catalog") Then
            Dim sDir As String = Environment.GetEnvironmentVariable("KIOSK_DB_DIR")
            If String.IsNullOrEmpty(sDir) Then sDir = "..\DB"
            Dim sFile As String = (sDir.TrimEnd("\"c, "/"c) & "/" & oKeys("Initial Catalog") & ".db").Replace("\", "/")
            Return "DRIVER=SQLite3 ODBC Driver;Database=" & sFile & ";NoCreat=1;"
        End If
        Throw New InvalidOperationException("Provider " & oKeys("Provider") & " at " & sServer & " can't be reached here.")
    End Function

    ''' <summary>T-SQL's Left(s, n) and len(s) as SQLite's substr(s, 1, n) and length(s); quoted text is kept.</summary>
    Friend Shared Function SQLiteSql(ByVal psSQL As String) As String
        Dim oOut As New StringBuilder
        Dim i As Integer = 0
        Do While i < psSQL.Length
            Dim iEnd As Integer = i + 1
            If psSQL(i) = "'"c Then
                iEnd = psSQL.IndexOf("'"c, i + 1) + 1
                If iEnd = 0 Then iEnd = psSQL.Length
            ElseIf Char.IsLetter(psSQL(i)) OrElse psSQL(i) = "_"c Then
                Do While iEnd < psSQL.Length AndAlso (Char.IsLetterOrDigit(psSQL(iEnd)) OrElse "_.".Contains(psSQL(iEnd)))
                    iEnd += 1
                Loop
                Dim sWord As String = psSQL.Substring(i, iEnd - i).ToUpper
                Dim iOpen As Integer = iEnd
                Do While iOpen < psSQL.Length AndAlso psSQL(iOpen) = " "c
                    iOpen += 1
                Loop
                If (sWord = "LEFT" OrElse sWord = "LEN") AndAlso iOpen < psSQL.Length AndAlso psSQL(iOpen) = "("c Then
                    Dim iClose As Integer
                    Dim oArgs As List(Of String) = CallArgs(psSQL, iOpen, iClose)
                    If oArgs IsNot Nothing AndAlso oArgs.Count = If(sWord = "LEN", 1, 2) Then
                        If sWord = "LEN" Then
                            oOut.Append("length(" & SQLiteSql(oArgs(0)) & ")")
                        Else
                            oOut.Append("substr(" & SQLiteSql(oArgs(0)) & ", 1, " & SQLiteSql(oArgs(1)) & ")")
                        End If
                        i = iClose + 1
                        Continue Do
                    End If
                End If
            End If
            oOut.Append(psSQL, i, iEnd - i)
            i = iEnd
        Loop
        Return oOut.ToString
    End Function

    ''' <summary>The top-level arguments of the call whose "(" is at piOpen; piClose gets its ")".</summary>
    Private Shared Function CallArgs(ByVal psSQL As String, ByVal piOpen As Integer, ByRef piClose As Integer) As List(Of String)
        Dim oArgs As New List(Of String)
        Dim iDepth As Integer = 0
        Dim iStart As Integer = piOpen + 1
        Dim j As Integer = piOpen
        Do While j >= 0 AndAlso j < psSQL.Length
            Select Case psSQL(j)
                Case "'"c
                    j = psSQL.IndexOf("'"c, j + 1)
                    If j < 0 Then Return Nothing
                Case "("c
                    iDepth += 1
                Case ")"c
                    iDepth -= 1
                    If iDepth = 0 Then
                        oArgs.Add(psSQL.Substring(iStart, j - iStart))
                        piClose = j
                        Return oArgs
                    End If
                Case ","c
                    If iDepth = 1 Then
                        oArgs.Add(psSQL.Substring(iStart, j - iStart))
                        iStart = j + 1
                    End If
            End Select
            j += 1
        Loop
        Return Nothing
    End Function
End Class

Public Class Command
    Public Property ActiveConnection As Connection
    Public Property CommandText As String = ""

    ''' <summary>Runs CommandText; Parameters holds the values of its "?" marks, in order.</summary>
    Public Function Execute(Optional ByRef RecordsAffected As Integer = 0, Optional ByVal Parameters As Object() = Nothing) As Recordset
        Return ActiveConnection.Run(CommandText, Parameters, RecordsAffected)
    End Function
End Class

Public Class Recordset
    Private ReadOnly moRows As New List(Of Object())
    Private miPos As Integer = 0
    Friend ReadOnly msNames() As String

    Friend Sub New(ByVal poReader As OdbcDataReader)
        ReDim msNames(poReader.FieldCount - 1)
        For i As Integer = 0 To poReader.FieldCount - 1
            msNames(i) = poReader.GetName(i)
        Next
        Do While poReader.Read()
            Dim vRow(poReader.FieldCount - 1) As Object
            poReader.GetValues(vRow)
            moRows.Add(vRow)
        Loop
        Fields = New Fields(Me)
    End Sub

    Public ReadOnly Property Fields As Fields

    Public ReadOnly Property EOF As Boolean
        Get
            Return miPos >= moRows.Count
        End Get
    End Property

    Public ReadOnly Property BOF As Boolean
        Get
            Return miPos < 0 OrElse moRows.Count = 0
        End Get
    End Property

    Public Sub MoveNext()
        If EOF Then Throw New InvalidOperationException("EOF is True.")
        miPos += 1
    End Sub

    Public Sub MovePrevious()
        If BOF Then Throw New InvalidOperationException("BOF is True.")
        miPos -= 1
    End Sub

    Public Sub MoveFirst()
        miPos = 0
    End Sub

    Public Sub MoveLast()
        miPos = Math.Max(moRows.Count - 1, 0)
    End Sub

    Friend Function Value(ByVal piField As Integer) As Object
        If EOF OrElse BOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
        Return moRows(miPos)(piField)
    End Function
End Class

Public Class Fields
    Private ReadOnly moRS As Recordset

    Friend Sub New(ByVal poRS As Recordset)
        moRS = poRS
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return moRS.msNames.Length
        End Get
    End Property

    ''' <summary>A field by position or by name, the name matched without regard to case.</summary>
    Default Public ReadOnly Property Item(ByVal Index As Object) As Field
        Get
            If TypeOf Index Is String Then
                For i As Integer = 0 To moRS.msNames.Length - 1
                    If String.Equals(moRS.msNames(i), Index, StringComparison.OrdinalIgnoreCase) Then Return New Field(moRS, i)
                Next
                Throw New ArgumentException("Item cannot be found in the collection corresponding to the requested name: " & Index)
            End If
            Return New Field(moRS, CInt(Index))
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly moRS As Recordset
    Private ReadOnly miIndex As Integer

    Friend Sub New(ByVal poRS As Recordset, ByVal piIndex As Integer)
        moRS = poRS
        miIndex = piIndex
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return moRS.msNames(miIndex)
        End Get
    End Property

    ''' <summary>The value in the current row; DBNull for NULL.</summary>
    Public ReadOnly Property Value As Object
        Get
            Return moRS.Value(miIndex)
        End Get
    End Property
End Class
