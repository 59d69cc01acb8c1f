Imports System.Runtime.InteropServices

''' <summary>
''' Declares two Win32 entry points, ShellExecuteA from shell32 to open a file or command and
''' ShowWindow from user32 to show or hide a window by its handle.
''' </summary>
Module fnct_win_api

    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
    (ByVal hwnd As Integer, ByVal OPERATION As String, ByVal FILENAME As String, _
    ByVal PARAMETERS As String, ByVal PATH As String, ByVal SHOWCMD As Integer) As Integer

    ' hides or shows the window
    ' returns true if the window was previously visible, false if it was
    ' previously hidden.

    Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As Integer, ByVal ncmdshow As Integer) As Boolean

End Module
