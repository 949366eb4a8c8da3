Imports System.IO
Imports Xunit

''' <summary>The kiosk's start, from My.MyApplication's Startup to the welcome screen.</summary>
<Collection("Kiosk")>
Public Class KioskStartTests

    Private ReadOnly K As KioskFixture

    Public Sub New(ByVal poKiosk As KioskFixture)
        K = poKiosk
    End Sub

    <Fact>
    Public Sub StartOpensBothDatabasesAndShowsTheWelcomeScreen()
        Assert.True(K.Read(Function() RALVENEX.FitsDB.goFC_IDMENU.IsOpen))
        Assert.NotNull(K.OpenForm("fmWelcome"))
        Assert.True(K.Read(Function() K.Forms.fmWelcome.Controls.Find("cmdTblType1", True)(0).Visible))
        ' The counter tables for dine-in and take-away, today's business date, the next start's
        ' branch written back, and the old order purged.
        Assert.Equal({"內用AM", "外帶AM"}, K.Query("SELECT TblName FROM TBLINFO ORDER BY AreaNo"))
        Assert.Equal({Now.ToString("yyyy\/MM\/dd")}, K.Query("SELECT ParamValue FROM xxPARAM WHERE ParamID = 'OPDate'"))
        Assert.Contains("DALBEZO=Y", File.ReadAllLines(Path.Combine(K.TestDir, "DAT", "AP7.ini")))
        Assert.Empty(K.Query("SELECT CheckNo FROM ORDERH WHERE CheckNo = 'OLD1'"))
    End Sub

End Class
