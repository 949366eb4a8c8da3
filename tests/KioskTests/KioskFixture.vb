Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Xunit

''' <summary>
''' The kiosk in the test process, started as its own start does it: the run folder (out/test:
''' DAT\AP7.ini from the shipped settings, DB\*.db from the shipped schema and sample menu, the
''' C:\ folders under the working folder, the device stand-in), then My.MyApplication's Startup
''' on a UI thread of its own. Tests act on the program's own forms (RALVENEX's My.Forms) through
''' Post/Read, which run on that thread; a modal dialog the program opens keeps serving them.
''' </summary>
Public Class KioskFixture
    Implements IDisposable

    Public ReadOnly Devices As DeviceFixture
    Public ReadOnly TestDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ".."))
    Public ReadOnly RootDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", ".."))
    Private ReadOnly moUI As Thread
    Private moInvoker As Control

    ' The kiosk finds its files from App.Path, the folder of the program Mono was started with. In
    ' the test host that is the test runner's; this makes it RALVENEX.exe's in out/test/bin, as when
    ' the kiosk is started there.
    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(ByVal argc As Integer, <MarshalAs(UnmanagedType.LPArray, ArraySubType:=UnmanagedType.LPStr)> ByVal argv As String()) As Integer
    End Function

    Public Sub New()
        For Each sDir As String In {"DAT", "DB"}
            Directory.CreateDirectory(Path.Combine(TestDir, sDir))
        Next
        For Each sDir As String In {"C:/APClient", "C:/Image", "C:/CTK"}
            Directory.CreateDirectory(sDir)
        Next
        ' The LINE Pay bridge's stand-in, where bmCTK starts it.
        File.Copy(Path.Combine(RootDir, "stubs", "ctk", "ctk.py"), "C:/CTK/CTK.EXE", True)
        For Each sDB As String In {"BKSQL", "BK35MENU"}
            Dim sFile As String = Path.Combine(TestDir, "DB", sDB & ".db")
            File.Delete(sFile)
            Sqlite(sFile, File.ReadAllText(Path.Combine(RootDir, "RALVENEX", "DB", "schema.sql")))
            Sqlite(sFile, File.ReadAllText(Path.Combine(RootDir, "RALVENEX", "DB", "sample.sql")))
        Next
        ' An order from before the 90 days the start keeps.
        Sqlite(Path.Combine(TestDir, "DB", "BKSQL.db"), "INSERT INTO ORDERH (CheckNo, OPDate) VALUES ('OLD1', '" & Now.AddDays(-100).ToString("yyyy\/MM\/dd") & "');")
        File.Copy(Path.Combine(RootDir, "RALVENEX", "DAT", "AP7.ini"), Path.Combine(TestDir, "DAT", "AP7.ini"), True)
        SaveSetting("SYS", "AP7", "WorkDir", Path.Combine(Directory.GetCurrentDirectory(), "C:/APClient"))
        Try
            DeleteSetting("BK3", "IP")
        Catch ex As Exception
        End Try
        Environment.SetEnvironmentVariable("VSPRINTER_OUT", Path.Combine(TestDir, "VSP"))
        mono_runtime_set_main_args(1, {Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RALVENEX.exe")})
        Devices = New DeviceFixture

        Dim oReady As New ManualResetEvent(False)
        moUI = New Thread(Sub()
                              moInvoker = New Control
                              moInvoker.CreateControl()
                              Dim h As IntPtr = moInvoker.Handle
                              oReady.Set()
                              Application.Run()
                          End Sub)
        moUI.SetApartmentState(ApartmentState.STA)
        moUI.IsBackground = True
        moUI.Start()
        oReady.WaitOne()
        Read(Function()
                 Dim oApp As New RALVENEX.My.MyApplication
                 GetType(RALVENEX.My.MyApplication).GetMethod("MyApplication_Startup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
                     .Invoke(oApp, {oApp, New Microsoft.VisualBasic.ApplicationServices.StartupEventArgs(New ObjectModel.ReadOnlyCollection(Of String)(New List(Of String)))})
                 Return True
             End Function)
    End Sub

    Public Sub Sqlite(ByVal psDB As String, ByVal psSQL As String)
        Dim oInfo As New ProcessStartInfo("sqlite3", """" & psDB & """")
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardInput = True
        Using oProc As Process = Process.Start(oInfo)
            oProc.StandardInput.Write(psSQL)
            oProc.StandardInput.Close()
            oProc.WaitForExit()
        End Using
    End Sub

    ''' <summary>Runs on the kiosk's UI thread without waiting (what it starts may open a modal dialog).</summary>
    Public Sub Post(ByVal poAction As Action)
        moInvoker.BeginInvoke(poAction)
    End Sub

    ''' <summary>Runs on the kiosk's UI thread and returns the result.</summary>
    Public Function Read(Of T)(ByVal poFunc As Func(Of T)) As T
        Return CType(moInvoker.Invoke(poFunc), T)
    End Function

    ''' <summary>Presses a button (or any control) of a form, found by name, on the UI thread.</summary>
    Public Sub Click(ByVal poForm As Form, ByVal psControl As String)
        Post(Sub()
                 Dim oControl As Control = poForm.Controls.Find(psControl, True)(0)
                 If TypeOf oControl Is Button Then
                     CType(oControl, Button).PerformClick()
                 Else
                     GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oControl, {EventArgs.Empty})
                 End If
             End Sub)
    End Sub

    ''' <summary>Waits until the condition, read on the UI thread, holds; fails after the seconds given.</summary>
    Public Sub WaitFor(ByVal poCondition As Func(Of Boolean), Optional ByVal piSeconds As Integer = 20)
        Dim dEnd As DateTime = Now.AddSeconds(piSeconds)
        Do Until Read(poCondition)
            If Now > dEnd Then Throw New TimeoutException("The kiosk did not get there in " & piSeconds & " s")
            Thread.Sleep(100)
        Loop
    End Sub

    ''' <summary>The open form of that name (Name, or class name), once it is shown; Nothing after the seconds given.</summary>
    Public Function OpenForm(ByVal psName As String, Optional ByVal piSeconds As Integer = 20) As Form
        Dim oForm As Form = Nothing
        Dim dEnd As DateTime = Now.AddSeconds(piSeconds)
        Do
            oForm = Read(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso (f.Name = psName OrElse f.GetType.Name = psName)))
            If oForm IsNot Nothing OrElse Now > dEnd Then Return oForm
            Thread.Sleep(100)
        Loop
    End Function

    ''' <summary>The kiosk's own forms, as its code reaches them on its UI thread (My.Forms is per thread).</summary>
    Friend ReadOnly Property Forms As RALVENEX.My.MyProject.MyForms
        Get
            Return Read(Function() RALVENEX.My.MyProject.Forms)
        End Get
    End Property

    ''' <summary>Rows of the kiosk's database.</summary>
    Public Function Query(ByVal psSQL As String) As List(Of String)
        Return Read(Function()
                        Dim oRows As New List(Of String)
                        Dim oRS As RALVENEX.FitsRS = RALVENEX.FitsDB.goFC.Execute(psSQL)
                        Do Until oRS.EOF
                            Dim sFields As New List(Of String)
                            For i As Integer = 0 To oRS.FieldCount - 1
                                sFields.Add(oRS(i))
                            Next
                            oRows.Add(String.Join("|", sFields))
                            oRS.MoveNext()
                        Loop
                        Return oRows
                    End Function)
    End Function

    ''' <summary>
    ''' Ends the kiosk with its tests: its forms and their timers go with its UI thread, so that the
    ''' forms later tests open on threads of their own don't draw beside it (two threads drawing at
    ''' once can crash Mono's X11 driver).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Read(Function()
                 For Each oForm As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) Not f.InvokeRequired).ToList()
                     oForm.Dispose()
                 Next
                 Application.ExitThread()
                 Return True
             End Function)
        moUI.Join(10000)
        Devices.Dispose()
    End Sub

End Class

<CollectionDefinition("Kiosk")>
Public Class KioskCollection
    Implements ICollectionFixture(Of KioskFixture)
End Class
