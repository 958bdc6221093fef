Imports System.Runtime.InteropServices

''' <summary>
''' Base on screen keyboard class.
''' </summary>
Public MustInherit Class OnScreenKeyboardBase
    ''' <summary>
    ''' Opens the windows based on screen keyboard supplied with windows.
    ''' </summary>
    Public MustOverride Sub Open()
    ''' <summary>
    ''' Closes the windows based on screen keyboard supplied with windows.
    ''' </summary>
    Public MustOverride Sub Close()
End Class

''' <summary>
''' Provides the ability to open and close the windows 
''' supplied on screen keyboard.
''' </summary>
Public Class OSKWindows : Inherits OnScreenKeyboardBase
    ''' <summary>
    ''' FindWindow matches this title exactly, so a keyboard window under any other title is not
    ''' found and Open starts a new osk process.
    ''' </summary>
    Const OSK_WINDOW_TITLE As String = "On-Screen Keyboard"

    Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindow" _
    (ByVal lpClassName As String, _
     ByVal lpWindowName As String) As Integer

    Private Declare Function ShowWindow Lib "user32.dll" Alias "ShowWindow" _
    (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

    ''' <summary>
    ''' Values passed as nCmdShow to ShowWindow; only HIDE and RESTORE are used here.
    ''' </summary>
    Private Enum SW As Integer
        HIDE = 0
        SHOWNORMAL = 1                'Activates and displays a window. If the window is minimized 
        'or maximized, the system restores it to its original size and 
        'position. An application should specify this flag when displaying 
        'the window for the first time. 
        NORMAL = 1                    'Activates and displays a window. If the window is minimized 
        'or maximized, the system restores it to its original size and 
        'position. An application should specify this flag when displaying 
        'the window for the first time. 
        SHOWMINIMIZED = 2             'Activates the window and displays it as a minimized window. 
        SHOWMAXIMIZED = 3             'Activates the window and displays it as a maximized window. 
        MAXIMIZE = 3                  'Activates the window and displays it as a maximized window. 
        SHOWNOACTIVATE = 4            'Displays a window in its most recent size and position. This 
        'value is similar to SW.SHOWNORMAL, except that the window is 
        'not activated. 
        SHOW = 5                      'Activates the window and displays it in its current size and 
        'position. 
        MINIMIZE = 6                  'Minimizes the specified window and activates the next top-level 
        'window in the Z order. 
        SHOWMINNOACTIVE = 7           'Displays the window as a minimized window. This value is 
        'similar to SHOWMINIMIZED, except the window is not activated. 
        SHOWNA = 8                    'Displays the window in its current size and position. This value 
        's similar to SW.SHOW, except the window is not activated. 
        RESTORE = 9                   'Activates and displays the window. If the window is minimized 
        'or maximized, the system restores it to its original size and 
        'position. An application should specify this flag when restoring 
        'a minimized window. 
        SHOWDEFAULT = 10              'Sets the show state based on the SW.* value specified in the 
        'STARTUPINFO structure passed to the CreateProcess function by 
        'the program that started the application. 
        FORCEMINIMIZE = 11            'Windows 2000/XP: Minimizes a window, even if the thread 
        'that owns the window is not responding. This flag should only 
        'be used when minimizing windows from a different thread. 
        MAX = 11                      'Same as SW.FORCEMINIMIZE. 
    End Enum

    ''' <summary>
    ''' Opens the windows on screen keyboard.
    ''' </summary>
    Public Overrides Sub Open()
        Dim hOSKwindow As Integer

        ' A null class name accepts any window class; only the title is compared.
        hOSKwindow = FindWindow(Nothing, OSK_WINDOW_TITLE)
        If (hOSKwindow <> 0) Then
            ' RESTORE rather than SHOW so a minimized or hidden keyboard comes back at its normal
            ' size and position.
            ShowWindow(hOSKwindow, SW.RESTORE)
        Else
            ' Shell does not wait for osk; a second Open before its window exists finds nothing
            ' and starts another copy.
            Shell("osk", AppWinStyle.NormalFocus, False)
        End If

    End Sub

    ''' <summary>
    ''' Closes the windows on screen keyboard.
    ''' </summary>
    Public Overrides Sub Close()
        Dim hOSKwindow As Integer

        hOSKwindow = FindWindow(Nothing, OSK_WINDOW_TITLE)
        If (hOSKwindow <> 0) Then
            ' Only hides the window; the osk process keeps running and the next Open finds and
            ' restores it. Nothing happens when no keyboard window exists.
            ShowWindow(hOSKwindow, SW.HIDE)
        End If

    End Sub

End Class
