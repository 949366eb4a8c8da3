Imports System.Globalization

''' <summary>
''' A query's rows over an ADODB.Recordset, read as text: rs("Name"), rs!Name, rs(0) and
''' rs.Fields("Name") give the current row's value, "" for NULL, the name matched without regard
''' to case. The rows are all held, so the cursor moves both ways.
''' </summary>
Public Class FitsRS
    Private ReadOnly moRS As ADODB.Recordset

    Friend Sub New(ByVal poRS As ADODB.Recordset)
        moRS = poRS
    End Sub

    ''' <summary>Lets a recordset from gCnt.Execute be read as a FitsRS.</summary>
    Public Shared Widening Operator CType(ByVal poRS As ADODB.Recordset) As FitsRS
        Return New FitsRS(poRS)
    End Operator

    Default Public ReadOnly Property Item(ByVal Index As Integer) As String
        Get
            Return AsText(moRS.Fields(Index).Value)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal FieldName As String) As String
        Get
            Return AsText(moRS.Fields(FieldName).Value)
        End Get
    End Property

    Public ReadOnly Property Fields(ByVal FieldName As String) As String
        Get
            Return Item(FieldName)
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return moRS.EOF
        End Get
    End Property

    ''' <summary>False once past the last row.</summary>
    Public Function MoveNext() As Boolean
        If moRS.EOF Then Return False
        moRS.MoveNext()
        Return Not moRS.EOF
    End Function

    ''' <summary>False once before the first row.</summary>
    Public Function MovePrevious() As Boolean
        If moRS.BOF Then Return False
        moRS.MovePrevious()
        Return Not moRS.BOF
    End Function

    ''' <summary>False when there are no rows.</summary>
    Public Function MoveFirst() As Boolean
        moRS.MoveFirst()
        Return Not moRS.EOF
    End Function

    Public Function MoveLast() As Boolean
        moRS.MoveLast()
        Return Not moRS.EOF
    End Function

    Public ReadOnly Property FieldCount As Integer
        Get
            Return moRS.Fields.Count
        End Get
    End Property

    Friend ReadOnly Property FieldName(ByVal Index As Integer) As String
        Get
            Return moRS.Fields(Index).Name
        End Get
    End Property

    ''' <summary>NULL as ""; numbers with "." whatever the culture.</summary>
    Private Shared Function AsText(ByVal pvValue As Object) As String
        If IsDBNull(pvValue) Then Return ""
        Return Convert.ToString(pvValue, CultureInfo.InvariantCulture)
    End Function
End Class
