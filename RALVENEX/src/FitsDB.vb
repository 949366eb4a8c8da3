''' <summary>The kiosk's open databases: goFC (BKSQL, everything but the staff login) and goFC_IDMENU (BK35MENU, the staff login).</summary>
Public Module FitsDB
    Public goFC As FitsConnection
    Public goFC_IDMENU As FitsConnection
End Module
