''' <summary>
''' One row of a table (the base of MENUNOTE, ORDERI, VCardLog ...): its columns by name, without
''' regard to case, as text. A column never set reads "". AddNew inserts the columns set so far;
''' RNo is the table's own record number, read back after each insert.
''' </summary>
Public Class FitsData
    Private ReadOnly msTable As String
    Private ReadOnly moFC As FitsConnection
    Private ReadOnly moCols As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal psTable As String)
        msTable = psTable
    End Sub

    ''' <summary>AddNew without a connection of its own uses poFC.</summary>
    Public Sub New(ByVal psTable As String, ByVal poFC As FitsConnection)
        msTable = psTable
        moFC = poFC
    End Sub

    ''' <summary>Copies the current row of poRS.</summary>
    Public Sub New(ByVal psTable As String, ByVal poRS As FitsRS)
        msTable = psTable
        If poRS.EOF Then Exit Sub
        For i As Integer = 0 To poRS.FieldCount - 1
            moCols(poRS.FieldName(i)) = poRS(i)
        Next
    End Sub

    Default Public Property Item(ByVal psColumn As String) As String
        Get
            Dim sValue As String = ""
            moCols.TryGetValue(psColumn, sValue)
            Return sValue
        End Get
        Set(ByVal value As String)
            moCols(psColumn) = value
        End Set
    End Property

    Public ReadOnly Property RNo() As Long
        Get
            Return Val(Me.Item("RNo"))
        End Get
    End Property

    Public Property Remark() As String
        Get
            Return Me.Item("Remark")
        End Get
        Set(ByVal value As String)
            Me.Item("Remark") = value
        End Set
    End Property

    Public Property UserID() As String
        Get
            Return Me.Item("UserID")
        End Get
        Set(ByVal value As String)
            Me.Item("UserID") = value
        End Set
    End Property

    Public Property FileDate() As String
        Get
            Return Me.Item("FileDate")
        End Get
        Set(ByVal value As String)
            Me.Item("FileDate") = value
        End Set
    End Property

    Public Property UpdDate() As String
        Get
            Return Me.Item("UpdDate")
        End Get
        Set(ByVal value As String)
            Me.Item("UpdDate") = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the columns set so far as a new row, every call again, and reads its RNo back. A ""
    ''' in a column whose name ends in Date goes in as NULL (an open order's OPDate is NULL).
    ''' </summary>
    Public Function AddNew(Optional ByVal poFC As FitsConnection = Nothing) As Boolean
        Try
            Dim oFC As FitsConnection = If(poFC, If(moFC, goFC))
            Dim oNames As New List(Of String)
            Dim oValues As New List(Of Object)
            For Each oCol As KeyValuePair(Of String, String) In moCols
                If String.Equals(oCol.Key, "RNo", StringComparison.OrdinalIgnoreCase) Then Continue For
                oNames.Add(oCol.Key)
                If oCol.Value = "" AndAlso oCol.Key.EndsWith("Date", StringComparison.OrdinalIgnoreCase) Then
                    oValues.Add(DBNull.Value)
                Else
                    oValues.Add(oCol.Value)
                End If
            Next
            Dim sMarks As String = String.Join(", ", Enumerable.Repeat("?", oNames.Count))
            oFC.ExecuteParam("INSERT INTO " & msTable & " (" & String.Join(", ", oNames) & ") VALUES (" & sMarks & ")", 0, oValues.ToArray)
            moCols("RNo") = oFC.ExecuteParam("SELECT MAX(RNo) FROM " & msTable, 0)(0)
            Return True
        Catch ex As Exception
            WriteErr(ex, "FitsData.AddNew " & msTable)
            Return False
        End Try
    End Function
End Class
