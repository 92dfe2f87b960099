Option Compare Text

Imports System.Runtime.InteropServices

Module ViewGeneral

    ''' <summary>
    ''' Type and Index are shared by both sections below. Each section resets them, so a
    ''' section's rows always start at slot 0 of its own Type.
    ''' </summary>
    Private Type As Integer
    Private Index As Integer

    ''' <summary>
    ''' Fills the rows for Type 50 and then Type 30. Each row begins with its kind in slot 0:
    ''' one "View" row, then each "Grid" row followed by its "Column" row. Calling it again
    ''' rewrites the same slots.
    ''' </summary>
    Public Sub LoadArray()
        'Client - General - 50 - index 0
        x = 20
        ' Every grid in this section uses this y, so they all share one top edge.
        y = 20
        Type = 50
        Index = 0
        ' View rows use slots 0 to 18, Grid rows 0 to 23 and Column rows 0 to 6. A reader of
        ' this table has to tell the kinds apart by slot 0.
        Views(Type, Index, 0) = "View"
        Views(Type, Index, 1) = "Client"
        Views(Type, Index, 2) = "General"
        Views(Type, Index, 3) = ""
        Views(Type, Index, 4) = ""
        Views(Type, Index, 5) = 6
        Views(Type, Index, 6) = 0
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = 0
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = 0
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = "Codes"
        Views(Type, Index, 17) = "miscellaneous"
        ' Each token is wrapped in tildes, so the list can be searched for a whole "~name~"
        ' without matching part of another token.
        Views(Type, Index, 18) = "~new~~refresh~~close~~excel~~print~"
        Index = Index + 1
        Views(Type, Index, 0) = "Grid"
        Views(Type, Index, 1) = "Codes"
        Views(Type, Index, 2) = "tblGeneral"
        Views(Type, Index, 3) = 0
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 1
        Views(Type, Index, 6) = 2
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = ""
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        ' Besides name and placement, slot 12 is the only value that differs between the grids
        ' of a section: 4, 5, 6 and 8 here, and 20, 24, 21 and 22 under Type 30.
        Views(Type, Index, 12) = 4
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = "ASC"
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = 0
        Views(Type, Index, 17) = 0
        Views(Type, Index, 18) = "~new~~refresh~~close~~delete~"
        ' Anchored top and bottom, the grid keeps its distance to both edges when the form is
        ' resized. Without Right, its width stays fixed.
        Views(Type, Index, 19) = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        ' Only the first grid takes its left edge from x. The later ones use fixed lefts.
        Views(Type, Index, 20) = x
        Views(Type, Index, 21) = y
        Views(Type, Index, 22) = 305
        Views(Type, Index, 23) = -20
        Index = Index + 1
        Views(Type, Index, 0) = "Column"
        Views(Type, Index, 1) = "tblGeneral.value1"
        Views(Type, Index, 2) = 24
        Views(Type, Index, 3) = "Codes"
        Views(Type, Index, 4) = 1
        Views(Type, Index, 5) = ""
        Views(Type, Index, 6) = ""
        Index = Index + 1
        Views(Type, Index, 0) = "Grid"
        Views(Type, Index, 1) = "Types"
        Views(Type, Index, 2) = "tblGeneral"
        Views(Type, Index, 3) = 0
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 1
        Views(Type, Index, 6) = 2
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = ""
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 5
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = "ASC"
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = 0
        Views(Type, Index, 17) = 0
        Views(Type, Index, 18) = "~new~~refresh~~close~~delete~"
        Views(Type, Index, 19) = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        ' Left edges step by 325, which is the 305 in slot 22 plus a 20 gap: 20, 345, 670,
        ' 995. Changing one width means shifting every grid to its right.
        Views(Type, Index, 20) = 345
        Views(Type, Index, 21) = y
        Views(Type, Index, 22) = 305
        Views(Type, Index, 23) = -20
        Index = Index + 1
        Views(Type, Index, 0) = "Column"
        Views(Type, Index, 1) = "tblGeneral.value1"
        Views(Type, Index, 2) = 24
        Views(Type, Index, 3) = "Types"
        Views(Type, Index, 4) = 1
        Views(Type, Index, 5) = ""
        Views(Type, Index, 6) = ""
        Index = Index + 1
        Views(Type, Index, 0) = "Grid"
        Views(Type, Index, 1) = "Status"
        Views(Type, Index, 2) = "tblGeneral"
        Views(Type, Index, 3) = 0
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 1
        Views(Type, Index, 6) = 2
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = ""
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 6
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = "ASC"
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = 0
        Views(Type, Index, 17) = 0
        Views(Type, Index, 18) = "~new~~refresh~~close~~delete~"
        Views(Type, Index, 19) = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        Views(Type, Index, 20) = 670
        Views(Type, Index, 21) = y
        Views(Type, Index, 22) = 305
        Views(Type, Index, 23) = -20
        Index = Index + 1
        Views(Type, Index, 0) = "Column"
        Views(Type, Index, 1) = "tblGeneral.value1"
        Views(Type, Index, 2) = 24
        Views(Type, Index, 3) = "Status"
        Views(Type, Index, 4) = 1
        Views(Type, Index, 5) = ""
        Views(Type, Index, 6) = ""
        Index = Index + 1
        Views(Type, Index, 0) = "Grid"
        Views(Type, Index, 1) = "Calendar Events"
        Views(Type, Index, 2) = "tblGeneral"
        Views(Type, Index, 3) = 0
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 1
        Views(Type, Index, 6) = 2
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = ""
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 8
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = "ASC"
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = 0
        Views(Type, Index, 17) = 0
        Views(Type, Index, 18) = "~new~~refresh~~close~~delete~"
        ' The last grid also anchors Right, so it is the only one that stretches when the form
        ' grows wider.
        Views(Type, Index, 19) = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Views(Type, Index, 20) = 995
        Views(Type, Index, 21) = y
        Views(Type, Index, 22) = -20
        Views(Type, Index, 23) = -20
        Index = Index + 1
        Views(Type, Index, 0) = "Column"
        Views(Type, Index, 1) = "tblGeneral.value1"
        Views(Type, Index, 2) = 24
        Views(Type, Index, 3) = "Events"
        Views(Type, Index, 4) = 1
        Views(Type, Index, 5) = ""
        Views(Type, Index, 6) = ""
        'account - 30 - index 0
        x = 0
        y = 20
        ' Type 30 gets its own rows from Index 0 and does not touch the Type 50 rows written
        ' above.
        Type = 30
        Index = 0
        Views(Type, Index, 0) = "View"
        Views(Type, Index, 1) = "Contract"
        Views(Type, Index, 2) = "Financial"
        Views(Type, Index, 3) = ""
        Views(Type, Index, 4) = ""
        Views(Type, Index, 5) = 6
        Views(Type, Index, 6) = 0
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = 0
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = 0
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = "Types"
        Views(Type, Index, 17) = "accounting16"
        ' Unlike the Type 50 view, this view row lists no tokens.
        Views(Type, Index, 18) = ""
        Index = Index + 1
        Views(Type, Index, 0) = "Grid"
        Views(Type, Index, 1) = "Types"
        Views(Type, Index, 2) = "tblGeneral"
        Views(Type, Index, 3) = 0
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 1
        Views(Type, Index, 6) = 2
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = ""
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 20
        Views(Type, Index, 13) = 0
        ' These grids leave slot 14 empty, where the Type 50 grids set "ASC".
        Views(Type, Index, 14) = ""
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = 0
        Views(Type, Index, 17) = 0
        Views(Type, Index, 18) = "~new~~refresh~~close~~delete~"
        Views(Type, Index, 19) = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        Views(Type, Index, 20) = 20
        Views(Type, Index, 21) = y
        Views(Type, Index, 22) = 305
        Views(Type, Index, 23) = -20
        Index = Index + 1
        Views(Type, Index, 0) = "Column"
        Views(Type, Index, 1) = "tblGeneral.value1"
        Views(Type, Index, 2) = 24
        Views(Type, Index, 3) = "Types"
        Views(Type, Index, 4) = 1
        Views(Type, Index, 5) = ""
        Views(Type, Index, 6) = ""
        Index = Index + 1
        Views(Type, Index, 0) = "Grid"
        Views(Type, Index, 1) = "Status"
        Views(Type, Index, 2) = "tblGeneral"
        Views(Type, Index, 3) = 0
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 1
        Views(Type, Index, 6) = 2
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = ""
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 24
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = ""
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = 0
        Views(Type, Index, 17) = 0
        Views(Type, Index, 18) = "~new~~refresh~~close~~delete~"
        Views(Type, Index, 19) = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        Views(Type, Index, 20) = 345
        Views(Type, Index, 21) = y
        Views(Type, Index, 22) = 305
        Views(Type, Index, 23) = -20
        Index = Index + 1
        Views(Type, Index, 0) = "Column"
        Views(Type, Index, 1) = "tblGeneral.value1"
        Views(Type, Index, 2) = 24
        Views(Type, Index, 3) = "Status"
        Views(Type, Index, 4) = 1
        Views(Type, Index, 5) = ""
        Views(Type, Index, 6) = ""
        Index = Index + 1
        Views(Type, Index, 0) = "Grid"
        Views(Type, Index, 1) = "Terms"
        Views(Type, Index, 2) = "tblGeneral"
        Views(Type, Index, 3) = 0
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 1
        Views(Type, Index, 6) = 2
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = ""
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 21
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = ""
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = 0
        Views(Type, Index, 17) = 0
        Views(Type, Index, 18) = "~new~~refresh~~close~~delete~"
        Views(Type, Index, 19) = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        Views(Type, Index, 20) = 670
        Views(Type, Index, 21) = y
        Views(Type, Index, 22) = 305
        Views(Type, Index, 23) = -20
        Index = Index + 1
        Views(Type, Index, 0) = "Column"
        Views(Type, Index, 1) = "tblGeneral.value1"
        Views(Type, Index, 2) = 24
        Views(Type, Index, 3) = "Terms"
        Views(Type, Index, 4) = 1
        Views(Type, Index, 5) = ""
        Views(Type, Index, 6) = ""
        Index = Index + 1
        Views(Type, Index, 0) = "Grid"
        Views(Type, Index, 1) = "Category"
        Views(Type, Index, 2) = "tblGeneral"
        Views(Type, Index, 3) = 0
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 1
        Views(Type, Index, 6) = 2
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = ""
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 22
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = ""
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = 0
        Views(Type, Index, 17) = 0
        Views(Type, Index, 18) = "~new~~refresh~~close~~delete~"
        Views(Type, Index, 19) = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        Views(Type, Index, 20) = 995
        Views(Type, Index, 21) = y
        Views(Type, Index, 22) = 305
        Views(Type, Index, 23) = -20
        Index = Index + 1
        Views(Type, Index, 0) = "Column"
        Views(Type, Index, 1) = "tblGeneral.value1"
        Views(Type, Index, 2) = 24
        Views(Type, Index, 3) = "Categories"
        Views(Type, Index, 4) = 1
        Views(Type, Index, 5) = ""
        Views(Type, Index, 6) = ""
    End Sub

End Module

Public Class Wiggle

    ''' <summary>
    ''' In dwFlags, 0 presses the key and 2 (KEYEVENTF_KEYUP) releases it. The event goes to
    ''' whichever window has keyboard focus, not to a chosen window.
    ''' </summary>
    Private Declare Sub keybd_event Lib "user32.dll" Alias "keybd_event" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    Public Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWnd As IntPtr, ByVal hWndChildAfterA As IntPtr, ByVal lpszClass As String, ByVal lpszWindow As String) As IntPtr
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As String) As IntPtr
    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Integer) As Integer
    Private Const WM_SETTEXT As Integer = &HC
    ''' <summary>
    ''' These values follow the Win32 MapVirtualKey map types.
    ''' </summary>
    Enum MapVirtualKeyMapTypes As UInteger
        MAPVK_VK_TO_VSC = &H0UI
        MAPVK_VSC_TO_VK = &H1UI
        MAPVK_VK_TO_CHAR = &H2UI
        MAPVK_VSC_TO_VK_EX = &H3UI
        MAPVK_VK_TO_VSC_EX = &H4UI
    End Enum

    <DllImport("User32.dll", CharSet:=CharSet.Auto, CallingConvention:=CallingConvention.StdCall)>
    Public Shared Function MapVirtualKey(ByVal uCode As UInt32, ByVal uMapType As MapVirtualKeyMapTypes) As UInt32
    End Function

    ''' <summary>
    ''' Option Compare Text makes the "World" title test ignore case. Every matching process
    ''' starts its own four threads, so two matching windows mean each key is pressed twice,
    ''' overlapping.
    ''' </summary>
    Public Shared Sub Wiggle()
        Dim Key As Char = Nothing
        For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
            If Left(p.MainWindowTitle, 5) = "World" Then
                Key = "I"c
                ' For uppercase letters the character code equals the virtual-key code, e.g.
                ' "I" is 73 (&H49). Lowercase letters would map to other keys.
                Dim thread1 As New Threading.Thread(New Threading.ParameterizedThreadStart(Sub(Pressed) HoldKeyDown(Convert.ToByte(Pressed), 4)))
                thread1.Start(Key)
                Key = "O"c
                Dim thread2 As New Threading.Thread(New Threading.ParameterizedThreadStart(Sub(Pressed) HoldKeyDown(Convert.ToByte(Pressed), 8)))
                thread2.Start(Key)
                Key = "T"c
                Dim thread3 As New Threading.Thread(New Threading.ParameterizedThreadStart(Sub(Pressed) HoldKeyDown(Convert.ToByte(Pressed), 12)))
                thread3.Start(Key)
                Key = "D"c
                Dim thread4 As New Threading.Thread(New Threading.ParameterizedThreadStart(Sub(Pressed) HoldKeyDown(Convert.ToByte(Pressed), 12)))
                thread4.Start(Key)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Blocks the calling thread for the whole duration. With zero or a negative duration the
    ''' wait loop is skipped and the key is released right after it is pressed.
    ''' </summary>
    Public Shared Sub HoldKeyDown(ByVal key As Byte, ByVal durationInSeconds As Integer)

        ' Uses the wall clock, so changing the system time while the key is held makes the
        ' hold shorter or longer.
        Dim endTime As Date = Date.Now.AddSeconds(durationInSeconds)

        ' press down
        keybd_event(key, MapVirtualKey(key, MapVirtualKeyMapTypes.MAPVK_VK_TO_VSC), 0, 0)

        ' wait here
        While endTime.Subtract(Date.Now).TotalSeconds > 0
            ' The loop never sleeps, so each holding thread keeps a processor core busy until
            ' endTime passes.
            Application.DoEvents()
        End While

        ' release key
        keybd_event(key, MapVirtualKey(key, MapVirtualKeyMapTypes.MAPVK_VK_TO_VSC), 2, 0)

    End Sub

End Class
