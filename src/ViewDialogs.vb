Module ViewDialogs

    ''' <summary>
    ''' Type and Index are the dialog and row currently being filled. They are module-level, so
    ''' their values persist between calls.
    ''' </summary>
    Dim Type As Integer
    Dim Index As Integer

    ''' <summary>
    ''' Fills the shared Views table for dialog Types 10 to 18, one dialog after another. Each
    ''' dialog restarts Index at 0, so running this again overwrites the same slots and nothing
    ''' piles up.
    ''' </summary>
    Public Sub LoadArray()
        ' x and y are the layout cursor. Each dialog resets them, because the previous dialog
        ' leaves y advanced.
        x = 0
        y = 56


        '///// Dialog /////////////////////////////////////////////////////////////////////////////////////////////////
        Type = 10
        ' Row 0 of every dialog is the "View" header, and its slots mean different things from a
        ' control row's. For example, slot 13 is the header's validation, while on a control row
        ' slot 2 is the validation code.
        Index = 0

        ' Each dialog owns its own Type number. Reusing a Type here would overwrite that dialog's
        ' rows.
        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Dialog" 'Value
        Views(Type, Index, 2) = "Dialog" 'Label
        Views(Type, Index, 3) = "" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "Message" 'Custom1
        Views(Type, Index, 17) = "" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        ' Control rows start at Index 1. The largest dialog here, Set Colors, reaches Index 5, so
        ' the second dimension of Views must allow at least that.
        Index = Index + 1
        Views(Type, Index, 0) = "textbox" 'Control Type
        Views(Type, Index, 1) = "Message" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Message" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = 300 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        ' This reads slots 4 and 6, so both must be assigned before this line. The text box then
        ' starts where its label ends: Left = label width + label left. Both slots need numeric
        ' values for this to be a sum.
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        ' Activation starts from the same cursor as Dialog, so the two layouts do not depend on
        ' each other.
        x = 0
        y = 56

        '///// Activation /////////////////////////////////////////////////////////////////////////////////////////////
        Type = 11
        Index = 0

        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Activation" 'Value
        Views(Type, Index, 2) = "Activation" 'Label
        Views(Type, Index, 3) = "" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "@activate" 'Custom1
        Views(Type, Index, 17) = "" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        Index = Index + 1
        Views(Type, Index, 0) = "textbox" 'Control Type
        Views(Type, Index, 1) = "@activate" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Activation Key" 'Label
        Views(Type, Index, 4) = 110 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        ' Text's Left is computed without this width, so changing it does not move this field or
        ' any later row.
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        ' Worked example: the label is 110 wide at x = 0, so the key box starts at 110.
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        ' NextSection, rather than NextRow, separates the key field from the status label below
        ' it.
        y = y + NextSection

        Index = Index + 1
        Views(Type, Index, 0) = "label" 'Control Type
        Views(Type, Index, 1) = "" 'Value
        ' On a label row, slot 2 holds a ContentAlignment, not a validation code. Slots 4 to 7 are
        ' the label's own width, height, left and top.
        Views(Type, Index, 2) = Drawing.ContentAlignment.TopCenter 'Align
        Views(Type, Index, 3) = "Status" 'Label
        Views(Type, Index, 4) = 316 'Text's Width
        Views(Type, Index, 5) = 40 'Text's Height
        ' The left edge is fixed at 50 and does not follow x. The label keeps this position
        ' however the key field above it is sized.
        Views(Type, Index, 6) = 50 'Text's Left
        Views(Type, Index, 7) = y 'Text's Top

       


        '///// Connect ////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////////
        x = 0
        ' Connect's first field sits directly at y = 22, because the cursor is not advanced after
        ' the header row.
        y = 22

        Type = 12
        Index = 0

        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Connect" 'Value
        Views(Type, Index, 2) = "Connect" 'Label
        Views(Type, Index, 3) = "" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "@Server" 'Custom1
        Views(Type, Index, 17) = "" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        Index = Index + 1
        Views(Type, Index, 0) = "textbox" 'Control Type
        Views(Type, Index, 1) = "@server" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Server" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        ' Each following field moves down one NextRow. With N fields, the last one sits at 22 + (N
        ' - 1) * NextRow, so the four fields here end at 22 + 3 * NextRow.
        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "textbox" 'Control Type
        Views(Type, Index, 1) = "@Database" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Database" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "textbox" 'Control Type
        Views(Type, Index, 1) = "@User" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "User" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "Password" 'Control Type
        Views(Type, Index, 1) = "@Password" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Password" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation


        '///// Login /////////////////////////////////////////////////////////////////////////////////////////////////
        x = 0
        ' Same starting y as Connect. Login, however, advances once after its header, so its
        ' fields start one NextRow lower.
        y = 22

        Type = 13
        Index = 0

        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Login" 'Value
        Views(Type, Index, 2) = "Login" 'Label
        Views(Type, Index, 3) = "" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "username" 'Custom1
        Views(Type, Index, 17) = "" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        ' Advancing before the first field puts User at 22 + NextRow and Password at 22 + 2 *
        ' NextRow.
        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "textbox" 'Control Type
        Views(Type, Index, 1) = "Username" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "User" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "password" 'Control Type
        Views(Type, Index, 1) = "Password" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Password" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation


        '///// Change Password /////////////////////////////////////////////////////////////////////////////////////////////////
        x = 0
        ' Change Password starts higher, at 10. Like Login, it advances before its first field, so
        ' Current sits at 10 + NextRow and Verify at 10 + 3 * NextRow.
        y = 10

        Type = 14
        Index = 0

        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Change Password" 'Value
        Views(Type, Index, 2) = "Change Password" 'Label
        Views(Type, Index, 3) = "" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "Current" 'Custom1
        Views(Type, Index, 17) = "" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "Password" 'Control Type
        Views(Type, Index, 1) = "Current" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Current" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "Password" 'Control Type
        Views(Type, Index, 1) = "New" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "New" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "Password" 'Control Type
        Views(Type, Index, 1) = "Verify" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Verify" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation


        '///// Update /////////////////////////////////////////////////////////////////////////////////////////////////
        x = 0
        ' The x and y values are reset here, but the single label below uses a fixed top of 20 and
        ' a left of 50, so y does not affect it.
        y = 10

        Type = 15
        Index = 0

        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Update" 'Value
        Views(Type, Index, 2) = "Update" 'Label
        Views(Type, Index, 3) = "" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "" 'Custom1
        Views(Type, Index, 17) = "" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        Index = Index + 1
        Views(Type, Index, 0) = "label" 'Control Type
        Views(Type, Index, 1) = "" 'Value
        Views(Type, Index, 2) = Drawing.ContentAlignment.MiddleCenter 'Align
        Views(Type, Index, 3) = "Status" 'Label
        Views(Type, Index, 4) = 316 'Text's Width
        Views(Type, Index, 5) = 40 'Text's Height 
        Views(Type, Index, 6) = 50 'Text's Left
        ' The top is fixed at 20 rather than taken from y, so changing the y reset above has no
        ' effect on this dialog.
        Views(Type, Index, 7) = 20 'Text's Top

        ' Slot 20 is set only on this row, past the 0 to 18 slots used elsewhere. The third
        ' dimension of Views must therefore reach index 20.
        Views(Type, Index, 20) = Segoe105

        
        '///// Shared Folders /////////////////////////////////////////////////////////////////////////////////////////////////
        x = 0
        y = 45

        ' Shared Folders and Set Colors are the only dialogs here whose header Database slot is
        ' filled.
        Type = 16
        Index = 0

        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Shared Folders" 'Value
        Views(Type, Index, 2) = "Shared Folders" 'Label
        Views(Type, Index, 3) = "tblApplication" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "@Templates" 'Custom1
        Views(Type, Index, 17) = "sharedfolder" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        Index = Index + 1
        Views(Type, Index, 0) = "folderbox" 'Control Type
        Views(Type, Index, 1) = "@Templates" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Templates" 'Label
        ' The label is 10 wider than the default. Because Text's Left is derived from it, the
        ' folder box shifts right by the same 10.
        Views(Type, Index, 4) = LabelWidth + 10 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation

        y = y + NextRow

        Index = Index + 1
        Views(Type, Index, 0) = "folderbox" 'Control Type
        Views(Type, Index, 1) = "@Documents" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Documents" 'Label
        Views(Type, Index, 4) = LabelWidth + 10 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = -20 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 128 'Validation


        '///// Set Colors /////////////////////////////////////////////////////////////////////////////////////////////////
        x = 0
        ' Set Colors starts at y = 20. Its sliders are spaced further apart than ordinary rows.
        y = 20

        Type = 17
        Index = 0

        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Set Colors" 'Value
        Views(Type, Index, 2) = "Set Colors" 'Label
        Views(Type, Index, 3) = "tblApplication" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "@Documents" 'Custom1
        Views(Type, Index, 17) = "colors" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        Index = Index + 1
        ' Slider rows leave slot 12 unassigned, unlike the text rows in the other dialogs.
        Views(Type, Index, 0) = "slider" 'Control Type
        Views(Type, Index, 1) = "@R" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Red" 'Label
        Views(Type, Index, 4) = LabelWidth - 15 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        ' Sliders use DefaultWidth, a positive width, where most text rows use -20.
        Views(Type, Index, 8) = DefaultWidth ' Text's Width
        Views(Type, Index, 9) = DefaultHeight ' Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 13) = 128 'Validation

        ' Each slider step is NextRow + 4. The four sliders therefore span 3 * (NextRow + 4) below
        ' y = 20.
        y = y + NextRow + 4

        Index = Index + 1
        Views(Type, Index, 0) = "slider" 'Control Type
        Views(Type, Index, 1) = "@G" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Green" 'Label
        Views(Type, Index, 4) = LabelWidth - 15 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = DefaultWidth ' Text's Width
        Views(Type, Index, 9) = DefaultHeight ' Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 13) = 128 'Validation

        y = y + NextRow + 4

        Index = Index + 1
        Views(Type, Index, 0) = "slider" 'Control Type
        Views(Type, Index, 1) = "@B" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Blue" 'Label
        Views(Type, Index, 4) = LabelWidth - 15 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = DefaultWidth ' Text's Width
        Views(Type, Index, 9) = DefaultHeight ' Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 13) = 128 'Validation

        y = y + NextRow + 4

        Index = Index + 1
        Views(Type, Index, 0) = "slider" 'Control Type
        Views(Type, Index, 1) = "@W" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "White" 'Label
        Views(Type, Index, 4) = LabelWidth - 15 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = DefaultWidth ' Text's Width
        Views(Type, Index, 9) = DefaultHeight ' Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 13) = 128 'Validation
        ' Only the White row fills slots 14 and 15. Any code reading them from the other sliders
        ' gets whatever those slots already held.
        Views(Type, Index, 14) = -19 'Text's Width
        Views(Type, Index, 15) = 21 ' Text's Height

        Index = Index + 1
        ' The cursor moves by NextRow + 8 before the palette. That is 4 more than the gap between
        ' sliders, which sets the palette slightly apart from them.
        y = y + NextRow + 8
        Views(Type, Index, 0) = "Palette" 'Control Type
        Views(Type, Index, 1) = "Palette" 'Value
        ' As on label rows, slot 2 here is an alignment, not a validation code.
        Views(Type, Index, 2) = Drawing.ContentAlignment.MiddleRight 'Align
        Views(Type, Index, 3) = "Palette" 'Label
        Views(Type, Index, 4) = LabelWidth - 15 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        ' The palette is 12 narrower than a slider and starts 6 further right, which leaves 6
        ' spare on each side.
        Views(Type, Index, 8) = DefaultWidth - 12 ' Text's Width
        Views(Type, Index, 9) = 21 ' Text's Height
        ' The offset of 6 is added after the label sum, so it moves only the palette and not its
        ' label.
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) + 6 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top

        
        '///// Date Range /////////////////////////////////////////////////////////////////////////////////////////////////
        x = 30
        ' Date Range is the only dialog here that is indented (x = 30). Both date fields share a
        ' single row at y = 60.
        y = 60

        Type = 18
        Index = 0

        Views(Type, Index, 0) = "View" 'Control Type
        Views(Type, Index, 1) = "Date Range" 'Value
        Views(Type, Index, 2) = "Date Range" 'Label
        Views(Type, Index, 3) = "" 'Database
        Views(Type, Index, 4) = "" 'Table
        Views(Type, Index, 5) = 0 'Left
        Views(Type, Index, 6) = 0 ' Top
        Views(Type, Index, 7) = 0 ' Width
        Views(Type, Index, 8) = 0 ' Height
        Views(Type, Index, 9) = 0 ' ADO Top
        Views(Type, Index, 10) = 0 'ADO Width
        Views(Type, Index, 11) = 0 'Right
        Views(Type, Index, 12) = 0 'Bottom
        Views(Type, Index, 13) = 0 'Validation 0-Anything;64-RequireText;128-RequireSelect;256-Email;512-Date
        Views(Type, Index, 14) = 0 'UID
        Views(Type, Index, 15) = "" 'Tool Tip
        Views(Type, Index, 16) = "begin" 'Custom1
        Views(Type, Index, 17) = "calendar16" 'Custom2
        Views(Type, Index, 18) = "False" 'Custom3

        Index = Index + 1
        ' Begin's Text's Left is LabelWidth + 30. End's position below is derived from it.
        Views(Type, Index, 0) = "datebox" 'Control Type
        Views(Type, Index, 1) = "Begin" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "Begin" 'Label
        Views(Type, Index, 4) = LabelWidth 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        Views(Type, Index, 6) = x 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = 100 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 10 'Validation

        ' End does not advance y, so it sits on the same line as Begin.
        Index = Index + 1
        Views(Type, Index, 0) = "datebox" 'Control Type
        Views(Type, Index, 1) = "End" 'Value
        Views(Type, Index, 2) = 64 'Validation 0-Any;1-Text;2-Select
        Views(Type, Index, 3) = "End" 'Label
        Views(Type, Index, 4) = 36 'Label's Width
        Views(Type, Index, 5) = LabelHeight 'Label's Height
        ' This reads Begin's width and left, so the Begin row must be filled first. End's label
        ' starts exactly where Begin's box ends.
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10) 'Label's Left
        Views(Type, Index, 7) = y 'Label's Top
        Views(Type, Index, 8) = 100 'Text's Width
        Views(Type, Index, 9) = DefaultHeight 'Text's Height
        ' End's label is a fixed 36 wide rather than LabelWidth, so End's box lies 36 right of its
        ' label's left.
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6) 'Text's Left
        Views(Type, Index, 11) = y 'Text's Top
        Views(Type, Index, 12) = 0 'UID
        Views(Type, Index, 13) = 10 'Validation

    End Sub

End Module
