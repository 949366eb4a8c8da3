Imports bmBase

''' <summary>
''' Record for the MENUNOTE table. All three constructors pass the same table name to FitsData and
''' differ only in the connection or recordset handed on with it.
''' </summary>
Public Class MENUNOTE
   Inherits FitsData

   Public Sub New()
      MyBase.New("MENUNOTE")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("MENUNOTE", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("MENUNOTE", pRS)
   End Sub

   Public Property TypeNo() As Integer
      Get
         ' Val reads only the leading number and returns 0 for empty or non-numeric text, so a
         ' missing TypeNo reads as 0, not as an error. The Double is narrowed to Integer with
         ' round-half-to-even: "2.5" gives 2 and "3.5" gives 4. Text beyond the Integer range
         ' throws OverflowException.
         Return Val(Me.Item("TypeNo"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("TypeNo") = value
      End Set
   End Property
   Public Property ListNo() As Long
      Get
         ' ListNo is Long, so it holds values that would overflow TypeNo. Val still passes through
         ' Double, which is exact only up to 2^53.
         Return Val(Me.Item("ListNo"))
      End Get
      Set(ByVal value As Long)
         Me.Item("ListNo") = value
      End Set
   End Property
   Public Property ItemNote() As String
      Get
         Return Me.Item("ItemNote")
      End Get
      Set(ByVal value As String)
         Me.Item("ItemNote") = value
      End Set
   End Property

End Class


Public Class MENUTYPE
   Inherits FitsData

   Public Sub New()
      MyBase.New("MENUTYPE")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("MENUTYPE", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("MENUTYPE", pRS)
   End Sub

   Public Property TypeNo() As Integer
      Get
         Return Val(Me.Item("TypeNo"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("TypeNo") = value
      End Set
   End Property
   Public Property TypeName() As String
      Get
         Return Me.Item("TypeName")
      End Get
      Set(ByVal value As String)
         Me.Item("TypeName") = value
      End Set
   End Property
   Public Property Price1Cap() As String
      Get
         Return Me.Item("Price1Cap")
      End Get
      Set(ByVal value As String)
         Me.Item("Price1Cap") = value
      End Set
   End Property
   Public Property Price2Cap() As String
      Get
         Return Me.Item("Price2Cap")
      End Get
      Set(ByVal value As String)
         Me.Item("Price2Cap") = value
      End Set
   End Property
   Public Property Price3Cap() As String
      Get
         Return Me.Item("Price3Cap")
      End Get
      Set(ByVal value As String)
         Me.Item("Price3Cap") = value
      End Set
   End Property
   Public Property Discount() As Integer
      Get
         ' An Integer here, unlike the Decimal Discount of OCHECK. A stored "12.5" reads back as
         ' 12, because Val gives 12.5 and rounding to even gives 12.
         Return Val(Me.Item("Discount"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("Discount") = value
      End Set
   End Property

End Class

''' <summary>
''' Record for the OCHECK table. Each date column has two readers: the property returns the text
''' reformatted with gCalendar, and the matching Get function returns it as stored.
''' </summary>
Public Class OCHECK
   Inherits FitsData

   Public Sub New()
      MyBase.New("OCHECK")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("OCHECK", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("OCHECK", pRS)
   End Sub

   Public Property OPDate() As String
      Get
         ' Empty and unparsable dates both read back as "", so this getter cannot tell a blank
         ' column from bad text. IsDate follows the current culture, so the same stored text may
         ' pass on one machine and give "" on another.
         Dim wTemp As String = Me.Item("OPDate")
         If wTemp = "" Then Return ""
         If Not IsDate(wTemp) Then Return ""
         Return Format(CVDate(wTemp), gCalendar)
      End Get
      Set(ByVal value As String)
         ' Stored unchecked and unformatted. A value that fails IsDate is still saved, but OPDate
         ' then returns "" for it.
         Me.Item("OPDate") = value
      End Set
   End Property
   ''' <summary>
   ''' Returns the raw column text without the gCalendar formatting, and gives the stored text even
   ''' when OPDate returns "".
   ''' </summary>
   Public Function GetOPDate() As String
      Return Me.Item("OPDate")
   End Function
   ''' <summary>
   ''' Follows the same rule as OPDate: "" for empty or unparsable text. GetCheckDate gives the raw
   ''' value.
   ''' </summary>
   Public Property CheckDate() As String
      Get
         Dim wTemp As String = Me.Item("CheckDate")
         If wTemp = "" Then Return ""
         If Not IsDate(wTemp) Then Return ""
         Return Format(CVDate(wTemp), gCalendar)
      End Get
      Set(ByVal value As String)
         Me.Item("CheckDate") = value
      End Set
   End Property
   Public Function GetCheckDate() As String
      Return Me.Item("CheckDate")
   End Function
   Public Property ShiftID() As String
      Get
         Return Me.Item("ShiftID")
      End Get
      Set(ByVal value As String)
         Me.Item("ShiftID") = value
      End Set
   End Property
   Public Property ShiftName() As String
      Get
         Return Me.Item("ShiftName")
      End Get
      Set(ByVal value As String)
         Me.Item("ShiftName") = value
      End Set
   End Property
   Public Property CheckNo() As String
      Get
         Return Me.Item("CheckNo")
      End Get
      Set(ByVal value As String)
         Me.Item("CheckNo") = value
      End Set
   End Property
   Public Property BillTime() As String
      Get
         Return Me.Item("BillTime")
      End Get
      Set(ByVal value As String)
         Me.Item("BillTime") = value
      End Set
   End Property
   Public Property OrderAmt() As Decimal
      Get
         ' Money columns go through Val, which yields a Double before the Decimal conversion and
         ' only accepts "." as the decimal point, whatever the regional settings. "1,250.50" reads
         ' as 1 and "12,5" as 12. Val skips spaces, so "1 250" reads as 1250, and digits past
         ' about 15 significant figures are lost.
         Return Val(Me.Item("OrderAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("OrderAmt") = value
      End Set
   End Property
   Public Property Service() As Decimal
      Get
         Return Val(Me.Item("Service"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("Service") = value
      End Set
   End Property
   Public Property Discount() As Decimal
      Get
         Return Val(Me.Item("Discount"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("Discount") = value
      End Set
   End Property
   Public Property Tax() As Decimal
      Get
         Return Val(Me.Item("Tax"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("Tax") = value
      End Set
   End Property
   ''' <summary>
   ''' CheckAmt is its own column. Nothing in this class derives it from OrderAmt, Service, Discount
   ''' or Tax, so callers keep those columns consistent.
   ''' </summary>
   Public Property CheckAmt() As Decimal
      Get
         Return Val(Me.Item("CheckAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("CheckAmt") = value
      End Set
   End Property
   Public Property CashAmt() As Decimal
      Get
         Return Val(Me.Item("CashAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("CashAmt") = value
      End Set
   End Property
   Public Property PayType() As String
      Get
         Return Me.Item("PayType")
      End Get
      Set(ByVal value As String)
         Me.Item("PayType") = value
      End Set
   End Property
   Public Property CustNo() As String
      Get
         Return Me.Item("CustNo")
      End Get
      Set(ByVal value As String)
         Me.Item("CustNo") = value
      End Set
   End Property
   Public Property VIPNO() As String
      Get
         Return Me.Item("VIPNO")
      End Get
      Set(ByVal value As String)
         Me.Item("VIPNO") = value
      End Set
   End Property
   ''' <summary>
   ''' CustTotal is an Integer while CustCount01 to CustCount04 are Long. This class does not keep
   ''' CustTotal equal to their sum.
   ''' </summary>
   Public Property CustTotal() As Integer
      Get
         Return Val(Me.Item("CustTotal"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("CustTotal") = value
      End Set
   End Property
   Public Property CustCount01() As Long
      Get
         Return Val(Me.Item("CustCount01"))
      End Get
      Set(ByVal value As Long)
         Me.Item("CustCount01") = value
      End Set
   End Property
   Public Property CustCount02() As Long
      Get
         Return Val(Me.Item("CustCount02"))
      End Get
      Set(ByVal value As Long)
         Me.Item("CustCount02") = value
      End Set
   End Property
   Public Property CustCount03() As Long
      Get
         Return Val(Me.Item("CustCount03"))
      End Get
      Set(ByVal value As Long)
         Me.Item("CustCount03") = value
      End Set
   End Property
   Public Property CustCount04() As Long
      Get
         Return Val(Me.Item("CustCount04"))
      End Get
      Set(ByVal value As Long)
         Me.Item("CustCount04") = value
      End Set
   End Property
   Public Property ServID() As String
      Get
         Return Me.Item("ServID")
      End Get
      Set(ByVal value As String)
         Me.Item("ServID") = value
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
   Public Property DelMark() As String
      Get
         Return Me.Item("DelMark")
      End Get
      Set(ByVal value As String)
         Me.Item("DelMark") = value
      End Set
   End Property
   Public Property StoreID() As String
      Get
         Return Me.Item("StoreID")
      End Get
      Set(ByVal value As String)
         Me.Item("StoreID") = value
      End Set
   End Property
   Public Property RoomAmt() As Decimal
      Get
         Return Val(Me.Item("RoomAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("RoomAmt") = value
      End Set
   End Property
   Public Property MiscAmt() As Decimal
      Get
         Return Val(Me.Item("MiscAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("MiscAmt") = value
      End Set
   End Property
   Public Property DeductAmt() As Decimal
      Get
         Return Val(Me.Item("DeductAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("DeductAmt") = value
      End Set
   End Property
   Public Property PayAmt1() As Decimal
      Get
         Return Val(Me.Item("PayAmt1"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("PayAmt1") = value
      End Set
   End Property
   Public Property PayAmt2() As Decimal
      Get
         Return Val(Me.Item("PayAmt2"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("PayAmt2") = value
      End Set
   End Property
   Public Property PayAmt3() As Decimal
      Get
         Return Val(Me.Item("PayAmt3"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("PayAmt3") = value
      End Set
   End Property
   Public Property PayAmt4() As Decimal
      Get
         Return Val(Me.Item("PayAmt4"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("PayAmt4") = value
      End Set
   End Property
   Public Property DOAmt() As Decimal
      Get
         Return Val(Me.Item("DOAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("DOAmt") = value
      End Set
   End Property
   Public Property PrePayAmt() As Decimal
      Get
         Return Val(Me.Item("PrePayAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("PrePayAmt") = value
      End Set
   End Property
End Class

Public Class ORDERH
   Inherits FitsData

   Public Sub New()
      MyBase.New("ORDERH")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("ORDERH", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("ORDERH", pRS)
   End Sub

   ''' <summary>
   ''' Follows the same rule as OCHECK.OPDate: "" for empty or unparsable text, otherwise formatted
   ''' with gCalendar.
   ''' </summary>
   Public Property OPDate() As String
      Get
         Dim wTemp As String = Me.Item("OPDate")
         If wTemp = "" Then Return ""
         If Not IsDate(wTemp) Then Return ""
         Return Format(CVDate(wTemp), gCalendar)
      End Get
      Set(ByVal value As String)
         Me.Item("OPDate") = value
      End Set
   End Property
   Public Function GetOPDate() As String
      Return Me.Item("OPDate")
   End Function
   Public Property OrderPID() As String
      Get
         Return Me.Item("OrderPID")
      End Get
      Set(ByVal value As String)
         Me.Item("OrderPID") = value
      End Set
   End Property
   ''' <summary>
   ''' Follows the same rule as OPDate. GetOrderDate returns the stored text unformatted.
   ''' </summary>
   Public Property OrderDate() As String
      Get
         Dim wTemp As String = Me.Item("OrderDate")
         If wTemp = "" Then Return ""
         If Not IsDate(wTemp) Then Return ""
         Return Format(CVDate(wTemp), gCalendar)
      End Get
      Set(ByVal value As String)
         Me.Item("OrderDate") = value
      End Set
   End Property
   Public Function GetOrderDate() As String
      Return (Me.Item("OrderDate"))
   End Function
   ''' <summary>
   ''' An empty AreaNo or TblNo column reads as 0, since Val("") is 0, and looks the same as a
   ''' stored 0.
   ''' </summary>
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
   Public Property TblSeq() As Integer
      Get
         Return Val(Me.Item("TblSeq"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("TblSeq") = value
      End Set
   End Property
   Public Property OrderAmt() As Decimal
      Get
         Return Val(Me.Item("OrderAmt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("OrderAmt") = value
      End Set
   End Property
   Public Property CheckNo() As String
      Get
         Return Me.Item("CheckNo")
      End Get
      Set(ByVal value As String)
         Me.Item("CheckNo") = value
      End Set
   End Property
   Public Property BillTime() As String
      Get
         Return Me.Item("BillTime")
      End Get
      Set(ByVal value As String)
         Me.Item("BillTime") = value
      End Set
   End Property
   Public Property CustTotal() As Integer
      Get
         Return Val(Me.Item("CustTotal"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("CustTotal") = value
      End Set
   End Property
   Public Property CustCount01() As Long
      Get
         Return Val(Me.Item("CustCount01"))
      End Get
      Set(ByVal value As Long)
         Me.Item("CustCount01") = value
      End Set
   End Property
   Public Property CustCount02() As Long
      Get
         Return Val(Me.Item("CustCount02"))
      End Get
      Set(ByVal value As Long)
         Me.Item("CustCount02") = value
      End Set
   End Property
   Public Property CustCount03() As Long
      Get
         Return Val(Me.Item("CustCount03"))
      End Get
      Set(ByVal value As Long)
         Me.Item("CustCount03") = value
      End Set
   End Property
   Public Property CustCount04() As Long
      Get
         Return Val(Me.Item("CustCount04"))
      End Get
      Set(ByVal value As Long)
         Me.Item("CustCount04") = value
      End Set
   End Property
   Public Property ServID() As String
      Get
         Return Me.Item("ServID")
      End Get
      Set(ByVal value As String)
         Me.Item("ServID") = value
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
   Public Property StoreID() As String
      Get
         Return Me.Item("StoreID")
      End Get
      Set(ByVal value As String)
         Me.Item("StoreID") = value
      End Set
   End Property
End Class
''' <summary>
''' Record for the ORDERI table. Price1 to Price3, CtrlFlag, ItemRemark and AvailQty are plain
''' fields, not columns: nothing here reads them from the record or writes them back. A new
''' instance, including one built from a recordset row, always starts with them at their defaults.
''' </summary>
Public Class ORDERI
   Inherits FitsData

   Public Sub New()
      MyBase.New("ORDERI")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("ORDERI", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("ORDERI", pRS)
   End Sub
   Public Property OPDate() As String
      Get
         Dim wTemp As String = Me.Item("OPDate")
         If wTemp = "" Then Return ""
         If Not IsDate(wTemp) Then Return ""
         Return Format(CVDate(wTemp), gCalendar)
      End Get
      Set(ByVal value As String)
         Me.Item("OPDate") = value
      End Set
   End Property
   Public Function GetOPDate() As String
      Return Me.Item("OPDate")
   End Function
   Public Property OrderPID() As String
      Get
         Return Me.Item("OrderPID")
      End Get
      Set(ByVal value As String)
         Me.Item("OrderPID") = value
      End Set
   End Property
   Public Property OrderDate() As String
      Get
         Dim wTemp As String = Me.Item("OrderDate")
         If wTemp = "" Then Return ""
         If Not IsDate(wTemp) Then Return ""
         Return Format(CVDate(wTemp), gCalendar)
      End Get
      Set(ByVal value As String)
         Me.Item("OrderDate") = value
      End Set
   End Property
   Public Function GetOrderDate() As String
      Return (Me.Item("OrderDate"))
   End Function
   Public Property OrderTime() As String
      Get
         Return Me.Item("OrderTime")
      End Get
      Set(ByVal value As String)
         Me.Item("OrderTime") = value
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
   Public Property TblSeq() As Integer
      Get
         Return Val(Me.Item("TblSeq"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("TblSeq") = value
      End Set
   End Property
   Public Property TypeNo() As Integer
      Get
         Return Val(Me.Item("TypeNo"))
      End Get
      Set(ByVal value As Integer)
         Me.Item("TypeNo") = value
      End Set
   End Property
   Public Property ListNo() As Long
      Get
         Return Val(Me.Item("ListNo"))
      End Get
      Set(ByVal value As Long)
         Me.Item("ListNo") = value
      End Set
   End Property
   Public Property ItemName() As String
      Get
         Return Me.Item("ItemName")
      End Get
      Set(ByVal value As String)
         Me.Item("ItemName") = value
      End Set
   End Property
   Public Property ItemType() As String
      Get
         Return Me.Item("ItemType")
      End Get
      Set(ByVal value As String)
         Me.Item("ItemType") = value
      End Set
   End Property

   Public Property Price() As Decimal
      Get
         Return Val(Me.Item("Price"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("Price") = value
      End Set
   End Property
   ''' <summary>
   ''' Qty alone is read with ValFS, while Price, Amt and every other numeric column here use Val.
   ''' Its parsing can therefore differ from theirs, so keep that call when editing this getter.
   ''' </summary>
   Public Property Qty() As Decimal
      Get
         Return ValFS(Me.Item("Qty"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("Qty") = value
      End Set
   End Property
   ''' <summary>
   ''' Amt is read as stored. Nothing here computes it from Price and Qty.
   ''' </summary>
   Public Property Amt() As Decimal
      Get
         Return Val(Me.Item("Amt"))
      End Get
      Set(ByVal value As Decimal)
         Me.Item("Amt") = value
      End Set
   End Property

   Public Property PriceType() As String
      Get
         Return Me.Item("PriceType")
      End Get
      Set(ByVal value As String)
         Me.Item("PriceType") = value
      End Set
   End Property
   Public Property PriceCap() As String
      Get
         Return Me.Item("PriceCap")
      End Get
      Set(ByVal value As String)
         Me.Item("PriceCap") = value
      End Set
   End Property
   Public Property KPort() As String
      Get
         Return Me.Item("KPort")
      End Get
      Set(ByVal value As String)
         Me.Item("KPort") = value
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
   Public Property DelMark() As String
      Get
         Return Me.Item("DelMark")
      End Get
      Set(ByVal value As String)
         Me.Item("DelMark") = value
      End Set
   End Property
   Public Property KPMark() As String
      Get
         Return Me.Item("KPMark")
      End Get
      Set(ByVal value As String)
         Me.Item("KPMark") = value
      End Set
   End Property
   Public Property StoreID() As String
      Get
         Return Me.Item("StoreID")
      End Get
      Set(ByVal value As String)
         Me.Item("StoreID") = value
      End Set
   End Property
   Public Property ItemCode() As String
      Get
         Return Me.Item("ItemCode")
      End Get
      Set(ByVal value As String)
         Me.Item("ItemCode") = value
      End Set
   End Property
   Public Property OrderUserID() As String
      Get
         Return Me.Item("OrderUserID")
      End Get
      Set(ByVal value As String)
         Me.Item("OrderUserID") = value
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
   Public Property KSMark() As String
      Get
         Return Me.Item("KSMark")
      End Get
      Set(ByVal value As String)
         Me.Item("KSMark") = value
      End Set
   End Property

   Public Property ServType() As String
      Get
         Return Me.Item("ServType")
      End Get
      Set(ByVal value As String)
         Me.Item("ServType") = value
      End Set
   End Property

   Public Property RefKPType() As String
      Get
         Return Me.Item("RefKPType")
      End Get
      Set(ByVal value As String)
         Me.Item("RefKPType") = value
      End Set
   End Property

   ''' <summary>
   ''' Price1 to Price3 start as Nothing, so check for Nothing before reading PriceCap or Price from
   ''' them.
   ''' </summary>
   Private _Price1 As PriceObj = Nothing
   Public Property Price1() As PriceObj
      Get
         Return _Price1
      End Get
      Set(ByVal value As PriceObj)
         _Price1 = value
      End Set
   End Property
   Private _Price2 As PriceObj = Nothing
   Public Property Price2() As PriceObj
      Get
         Return _Price2
      End Get
      Set(ByVal value As PriceObj)
         _Price2 = value
      End Set
   End Property
   Private _Price3 As PriceObj = Nothing
   Public Property Price3() As PriceObj
      Get
         Return _Price3
      End Get
      Set(ByVal value As PriceObj)
         _Price3 = value
      End Set
   End Property
   Private _CtrlFlag As String = ""
   Public Property CtrlFlag() As String
      Get
         Return _CtrlFlag
      End Get
      Set(ByVal value As String)
         _CtrlFlag = value
      End Set
   End Property
   Private _ItemRemark As String = ""
   Public Property ItemRemark() As String
      Get
         Return _ItemRemark
      End Get
      Set(ByVal value As String)
         _ItemRemark = value
      End Set
   End Property
   ''' <summary>
   ''' Unlike CtrlFlag and ItemRemark, this field has no initializer, so AvailQty starts as Nothing
   ''' rather than "".
   ''' </summary>
   Private _AvailQty As String
   Public Property AvailQty() As String
      Get
         Return _AvailQty
      End Get
      Set(ByVal value As String)
         _AvailQty = value
      End Set
   End Property
End Class

''' <summary>
''' A caption and amount pair held only in memory; it is not a FitsData record. A new instance has
''' PriceCap Nothing and Price 0.
''' </summary>
Public Class PriceObj
   Private _PriceCap As String
   Public Property PriceCap() As String
      Get
         Return _PriceCap
      End Get
      Set(ByVal value As String)
         _PriceCap = value
      End Set
   End Property
   Private _Price As Decimal
   Public Property Price() As Decimal
      Get
         Return _Price
      End Get
      Set(ByVal value As Decimal)
         _Price = value
      End Set
   End Property
End Class
