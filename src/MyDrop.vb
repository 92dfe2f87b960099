' Panel that holds a drop list's MyDropGrid as its first control. A combo list sets Combo, and a
' grid-cell list sets TargetGrid and TargetCell instead. Its key handling returns focus to the
' combo on Tab or Escape, and selects the first or last row on Down or Up when nothing is
' selected. On Return it copies a selected cell into the combo's text.
Imports System.Data.SqlClient

Public Class MyDrop
    Inherits Panel

    Public Combo As MyCombo
    Public TargetGrid As MyGrid
    Public TargetCell As MyCell
    Public Edit As DataGridViewTextBoxEditingControl

    Public Sub New()
        AutoScroll = True
        BackColor = grey0
        DoubleBuffered = True
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim myGrid As MyDropGrid
        Dim myPanel As MyDrop
        Dim myCombo As MyCombo

        Select Case keyData

            Case Keys.Tab
                ' A list dropped under a grid cell has no Combo; the key goes on to the base.
                If IsNothing(Combo) Then Exit Select
                Combo.Focus()
                ' Focus then moves on to the view's next tab stop after the combo.
                CType(Combo.Parent, MyView).SelectNextControl(Combo, True, True, False, True)
                Return True

            Case Keys.Escape
                If IsNothing(Combo) Then Exit Select
                Combo.Focus()
                Return True

            Case Keys.Down
                ' Controls(0) is the grid that DrawDrop or DrawGridDrop adds first.
                myGrid = CType(Controls(0), MyDropGrid)
                If myGrid.SelectedCells.Count = 0 Then
                    myGrid(0, 0).Selected = True
                    Return True
                End If

            Case Keys.Up
                myGrid = CType(Controls(0), MyDropGrid)
                If myGrid.SelectedCells.Count = 0 Then
                    myGrid(0, myGrid.RowCount - 1).Selected = True
                    Return True
                End If

            Case Keys.Return
                myGrid = CType(Controls(0), MyDropGrid)
                ' With a row selected the list takes Enter itself; with none there is nothing to copy.
                If myGrid.SelectedCells.Count = 0 Then Exit Select
                myPanel = CType(myGrid.Parent, MyDrop)
                myCombo = myPanel.Combo
                myCombo.Initialising = True
                ' The key still passes on to the base afterwards.
                myCombo.Text = PDBNull(myGrid.SelectedCells(0).Value, "")
                myCombo.Focus()
                myCombo.Initialising = False

        End Select

        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
