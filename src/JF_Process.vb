' Looks up running processes by name and then by main window title or by command-line text, and
' can change the show state of a process's main window through the Win32 ShowWindow function.
' CommandLineGet builds each candidate's command line from the executable path plus the text
' reported by the WMI Win32_Process class. The command-line lookup calls it for every process with
' the given name. ShowWindow passes a value of SHOW_WINDOW to the native call declared at the end.
Option Strict Off
Public Class JF_Process
#Region "Types"
    ''' <summary>
    ''' Values follow the Win32 nCmdShow numbering. An alias such as SW_NORMAL = SW_SHOWNORMAL does
    ''' not shift the count, so SW_SHOWMINIMIZED is 2, SW_RESTORE is 9 and SW_FORCEMINIMIZE is 11.
    ''' </summary>
    Public Enum SHOW_WINDOW
        SW_HIDE
        SW_SHOWNORMAL
        SW_NORMAL = SW_SHOWNORMAL
        SW_SHOWMINIMIZED
        SW_SHOWMAXIMIZED
        SW_MAXIMIZE = SW_SHOWMAXIMIZED
        SW_SHOWNOACTIVATE
        SW_SHOW
        SW_MINIMIZE
        SW_SHOWMINNOACTIVE
        SW_SHOWNA
        SW_RESTORE
        SW_SHOWDEFAULT
        SW_FORCEMINIMIZE
        SW_MAX = SW_FORCEMINIMIZE
    End Enum
#End Region
#Region "Get Process"
    ''' <summary>
    ''' Return a Process of a specified process name and window title or nothing.
    ''' </summary>
    Public Shared Function ProcessByNameAndWindowTitleGet(ByVal processName_p As String, ByVal windowTitle_p As String) As Process
        ' Both titles are upper-cased, so the match ignores case. Processes without a window have
        ' an empty title. When nothing matches, FirstOrDefault returns Nothing.
        Return _
        (From proc As Process In Process.GetProcessesByName(processName_p)
         Where proc.MainWindowTitle.ToUpper.Equals(windowTitle_p.ToUpper)
        ).FirstOrDefault
    End Function
    ''' <summary>
    ''' Return a Process of a specified Process Name und Command Line Argument Content or nothing
    ''' </summary>
    Public Shared Function ProcessByNameAndCommandLineContentGet(ByVal processName_p As String, ByVal commandLineContent_p As String) As Process
        ' A process whose command line cannot be read yields "". An empty search text therefore
        ' matches the first process with that name.
        Return _
        (From proc As Process In Process.GetProcessesByName(processName_p)
         Where JF_Process.CommandLineGet(proc).ToUpper.Contains(commandLineContent_p.ToUpper)
        ).FirstOrDefault
    End Function
#End Region
#Region "Get Command Line"
    ''' <summary>Wie bekomme ich die komplett Kommandozeile (mitsamt Parameter) eines Prozesses?</summary>
    ''' <remarks>To use this sample, you must add a reference to System.Management.dll.</remarks>
    Public Shared Function CommandLineGet(ByVal process_p As Process) As String
        Try
            ' The result is the executable path, a space, the WMI command line and a trailing
            ' space. Any failure, for example when reading MainModule, returns "".
            Dim CommandLine_lv As New Text.StringBuilder(process_p.MainModule.FileName)
            CommandLine_lv.Append(" ")
            Using searcher As New Management.ManagementObjectSearcher(
"SELECT CommandLine FROM Win32_Process WHERE ProcessId = " & process_p.Id)
                For Each obj As Management.ManagementObject In searcher.Get
                    CommandLine_lv.Append(obj("CommandLine"))
                    CommandLine_lv.Append(" ")
                Next
            End Using
            Return CommandLine_lv.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region
#Region "ShowWindow"
    Public Shared Sub ShowWindow(ByVal process_p As Process, ByVal ShowWindow_p As SHOW_WINDOW)
        Try
            ' Resolves to the native overload taking the main window handle.
            ShowWindow(process_p.MainWindowHandle, ShowWindow_p)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Declare Function ShowWindow Lib "user32" (
                                                      ByVal handle As IntPtr,
                                                      ByVal nCmdShow As Integer) As Integer
#End Region
End Class
