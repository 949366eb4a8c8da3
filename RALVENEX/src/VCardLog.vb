Public Class VCardLog
   Inherits FitsData

   Public Sub New()
      MyBase.New("VCardLog")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("VCardLog", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("VCardLog", pRS)
   End Sub

   Public Property TxnDept() As String
      Get
         Return Me.Item("TxnDept")
      End Get
      Set(ByVal value As String)
         Me.Item("TxnDept") = value
      End Set
   End Property
   Public Property TxnType() As String
      Get
         Return Me.Item("TxnType")
      End Get
      Set(ByVal value As String)
         Me.Item("TxnType") = value
      End Set
   End Property
   Public Property CardNo() As String
      Get
         Return Me.Item("CardNo")
      End Get
      Set(ByVal value As String)
         Me.Item("CardNo") = value
      End Set
   End Property
   ''' <summary>
   ''' Same rule as the other date columns: "" for empty or unparsable text, otherwise reformatted
   ''' with gCalendar. GetTxnDate returns the raw text.
   ''' </summary>
   Public Property TxnDate() As String
      Get
         Dim wTemp As String = Me.Item("TxnDate")
         If wTemp = "" Then Return ""
         If Not IsDate(wTemp) Then Return ""
         Return Format(CVDate(wTemp), gCalendar)
      End Get
      Set(ByVal value As String)
         Me.Item("TxnDate") = value
      End Set
   End Property
   Public Function GetTxnDate() As String
      Return Me.Item("TxnDate")
   End Function
   Public Property TxnAmt() As Decimal
      Get
         ' An empty column reads as 0, so a missing amount looks like a zero-value transaction.
         ' The sign is kept: Val("-50") is -50.
         Return Val(Me.Item("TxnAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("TxnAmt") = value
      End Set
   End Property
   Public Property TxnPoint() As Long
      Get
         ' Read via Val into a Long, so "12.5" rounds to even and gives 12.
         Return Val(Me.Item("TxnPoint"))
      End Get
      Set(ByVal value As Long)
         Me.Item("TxnPoint") = value
      End Set
   End Property
   Public Property RefCheckNo() As String
      Get
         Return Me.Item("RefCheckNo")
      End Get
      Set(ByVal value As String)
         Me.Item("RefCheckNo") = value
      End Set
   End Property
   Public Property POSID() As String
      Get
         Return Me.Item("POSID")
      End Get
      Set(ByVal value As String)
         Me.Item("POSID") = value
      End Set
   End Property


End Class
