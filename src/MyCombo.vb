Imports System.Drawing.Drawing2D
''' <summary>
''' A class to extend the inbuilt TextBox class.
''' </summary>
Public Class MyCombo
    Inherits TextBox

    ''' <summary>
    ''' Inherits TextBox. The dropdown is drawn separately through DrawDrop.
    ''' </summary>
    Public Sql As String
    Public Drop As Object
    Public Items(0) As String
    Public Initialising As Boolean
    Public OptionType As String
    Public OptionButton As Object
    Public Format As String
    Public LimitToList As Integer
    Public Table As DataTable
    Public DropGrid As MyDropGrid

    ''' <summary>
    ''' Creates a new instance of a textbox
    ''' </summary>
    Public Sub New()
        Font = Segoe85
        AutoSize = False '---------------------BorderStyle.None stops working without AutoSize false
        BackColor = grey0
        ForeColor = grey9
        BorderStyle = BorderStyle.None
        ContextMenuStrip = ComboShortcut '----The copy, cut, paste, undo shortcuts
        DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' Turn off focus cues (dotted line)
    ''' </summary>
    Protected Overrides ReadOnly Property ShowFocusCues As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Open the dropdown on a down arrow
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' The down arrow is caught before the textbox handles it. Returning True consumes the key,
        ' so the caret does not move. All other keys get the normal handling.
        Select Case keyData
            Case Keys.Down
                DrawDrop(OptionButton)
                Return True
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function

End Class
