''' <summary>
''' Record for the xxCODE table. Every column is text and this class returns it without numeric or
''' date conversion.
''' </summary>
Public Class xxCODE
   Inherits FitsData

   Public Sub New()
      MyBase.New("xxCODE")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("xxCODE", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("xxCODE", pRS)
   End Sub

   Public Property CodeType() As String
      Get
         Return Me.Item("CodeType")
      End Get
      Set(ByVal value As String)
         Me.Item("CodeType") = value
      End Set
   End Property

   Public Property Code() As String
      Get
         Return Me.Item("Code")
      End Get
      Set(ByVal value As String)
         Me.Item("Code") = value
      End Set
   End Property

   Public Property Dscp() As String
      Get
         Return Me.Item("Dscp")
      End Get
      Set(ByVal value As String)
         Me.Item("Dscp") = value
      End Set
   End Property

   Public Property ProgCode() As String
      Get
         Return Me.Item("ProgCode")
      End Get
      Set(ByVal value As String)
         Me.Item("ProgCode") = value
      End Set
   End Property
   Public Property DscpE() As String
      Get
         Return Me.Item("DscpE")
      End Get
      Set(ByVal value As String)
         Me.Item("DscpE") = value
      End Set
   End Property
End Class

Public Class xxPARAM
   Inherits FitsData

   Public Sub New()
      MyBase.New("xxPARAM")
   End Sub

   Public Sub New(ByVal pCnt As FitsConnection)
      MyBase.New("xxPARAM", pCnt)
   End Sub

   Public Sub New(ByVal pRS As FitsRS)
      MyBase.New("xxPARAM", pRS)
   End Sub

   Public Property ParamID() As String
      Get
         Return Me.Item("ParamID")
      End Get
      Set(ByVal value As String)
         Me.Item("ParamID") = value
      End Set
   End Property

   Public Property ParamName() As String
      Get
         Return Me.Item("ParamName")
      End Get
      Set(ByVal value As String)
         Me.Item("ParamName") = value
      End Set
   End Property

   ''' <summary>
   ''' ParamValue is always text, and callers convert it themselves. Because no Val is applied, an
   ''' empty value stays "" rather than becoming 0, unlike the numeric columns elsewhere.
   ''' </summary>
   Public Property ParamValue() As String
      Get
         Return Me.Item("ParamValue")
      End Get
      Set(ByVal value As String)
         Me.Item("ParamValue") = value
      End Set
   End Property


End Class
