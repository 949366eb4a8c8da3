' Exposes shared facts about the running program (startup folder, assembly name, version, title,
' executable timestamp, other running copies) and defines an exception for communication errors.
' UpdateDate and PrevInstance both build on EXEName.
Option Strict Off
Option Explicit On
Imports System.IO
Class App
  Public Shared ReadOnly Property Path() As String
    Get
      Return System.Windows.Forms.Application.StartupPath
    End Get
  End Property
  Public Shared ReadOnly Property EXEName() As String
    Get
      Return My.Application.Info.AssemblyName
    End Get
  End Property
  Public Shared ReadOnly Property Version() As String
    Get
      Return My.Application.Info.Version.ToString
    End Get
  End Property
  Public Shared ReadOnly Property Title() As String
    Get
      Return My.Application.Info.Title
    End Get
  End Property
  '程式更新日期
  Public Shared ReadOnly Property UpdateDate() As String
    Get
      Dim f As FileInfo
      ' Assumes the executable sits in the startup folder and is named after the assembly plus
      ' ".exe".
      f = New FileInfo(Path & "\" & EXEName & ".exe")
      UpdateDate = Format(f.LastWriteTime, "yyyy-MM-dd HH:mm:ss")
    End Get
  End Property
  '檢查先前版本
  Public Shared ReadOnly Property PrevInstance() As Boolean
    Get
      Dim myProcesses() As Process

      myProcesses = Diagnostics.Process.GetProcessesByName(EXEName)
      ' The current process is always in this list, so any count above one means another process
      ' of the same name is running.
      If myProcesses.Length > 1 Then
        Return True
      End If
      Return False
    End Get
  End Property
End Class
'通信錯誤
Class CommException
  Inherits System.ApplicationException
  Public Sub New(ByVal Reason As String)
    MyBase.New(Reason)
  End Sub
End Class
