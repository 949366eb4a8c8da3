Public Class TBLAREA
   Inherits FitsData

   Public Sub New()
      MyBase.New("TBLAREA")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("TBLAREA", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("TBLAREA", pRS)
   End Sub

   Public Property AreaNo() As Integer
      Get
         Return Val(Me.Item("AreaNo"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("AreaNo") = value
      End Set
   End Property

   Public Property AreaName() As String
      Get
         Return Me.Item("AreaName")
      End Get
      Set(ByVal value As String)
         Me.Item("AreaName") = value
      End Set
   End Property

End Class
''' <summary>
''' Record for the TBLINFO table. The four Disp properties scale by 15 between column and property;
''' every other column is read unscaled.
''' </summary>
Public Class TBLINFO
   Inherits FitsData

   Public Sub New()
      MyBase.New("TBLINFO")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("TBLINFO", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("TBLINFO", pRS)
   End Sub

   Public Property AreaNo() As Integer
      Get
         Return Val(Me.Item("AreaNo"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("AreaNo") = value
      End Set
   End Property

   Public Property TblNo() As Integer
      Get
         Return Val(Me.Item("TblNo"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("TblNo") = value
      End Set
   End Property

   Public Property TblName() As String
      Get
         Return Me.Item("TblName")
      End Get
      Set(ByVal value As String)
         Me.Item("TblName") = value
      End Set
   End Property

   Public Property TblType() As String
      Get
         Return Me.Item("TblType")
      End Get
      Set(ByVal value As String)
         Me.Item("TblType") = value
      End Set
   End Property

   Public Property TblSeat() As Integer
      Get
         Return Val(Me.Item("TblSeat"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("TblSeat") = value
      End Set
   End Property
   Public Property SeqCount() As Long
      Get
         Return Val(Me.Item("SeqCount"))
      End Get
      Set(ByVal value As Long)
         Me.Item("SeqCount") = value
      End Set
   End Property

   Public Property DispTop() As Long
      Get
         ' The column holds 15 times the property value, and Int floors after the division. A
         ' stored 100 reads as 6 (100 / 15 = 6.67), and -10 reads as -1, not 0. Setting 7 stores
         ' 105, which reads back as 7, so only multiples of 15 survive a read and write unchanged.
         Return Int(Val(Me.Item("DispTop")) / 15)
      End Get
      Set(ByVal value As Long)
         ' Multiplying by 15 throws OverflowException once value exceeds Long.MaxValue / 15.
         Me.Item("DispTop") = value * 15
      End Set
   End Property

   Public Property DispLeft() As Long
      Get
         ' Uses the same scale of 15 and the same flooring as DispTop.
         Return Int(Val(Me.Item("DispLeft")) / 15)
      End Get
      Set(ByVal value As Long)
         Me.Item("DispLeft") = value * 15
      End Set
   End Property

   Public Property DispWidth() As Long
      Get
         ' Uses the same scale of 15 and the same flooring as DispTop.
         Return Int(Val(Me.Item("DispWidth")) / 15)
      End Get
      Set(ByVal value As Long)
         Me.Item("DispWidth") = value * 15
      End Set
   End Property


   Public Property DispHeight() As Long
      Get
         ' Uses the same scale of 15 and the same flooring as DispTop.
         Return Int(Val(Me.Item("DispHeight")) / 15)
      End Get
      Set(ByVal value As Long)
         Me.Item("DispHeight") = value * 15
      End Set
   End Property

   Public Property Status() As String
      Get
         Return Me.Item("Status")
      End Get
      Set(ByVal value As String)
         Me.Item("Status") = value
      End Set
   End Property

   Public Property RoomPrice() As Decimal '房價
      Get
         Return Val(Me.Item("RoomPrice"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("RoomPrice") = value
      End Set
   End Property
   Public Property RoomPriceS() As Decimal '房價
      Get
         Return Val(Me.Item("RoomPriceS"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("RoomPriceS") = value
      End Set
   End Property
   Public Property MiscFee() As Decimal '雜項費率
      Get
         Return Val(Me.Item("MiscFee"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("MiscFee") = value
      End Set
   End Property
   Public Property MiscFeeS() As Decimal
      Get
         Return Val(Me.Item("MiscFeeS"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("MiscFeeS") = value
      End Set
   End Property

End Class
