''' <summary>
''' Fills slot 60 of the shared Views table with the rows that describe one screen: a header row at
''' index 0, then section labels, checkboxes, a file box, a radio group with its radio buttons, and
''' a row of pictures, in that order. Rows are written in sequence through the module-level Type and
''' Index, while the shared x and y act as a layout cursor: y steps down between rows and sections,
''' and each side-by-side control takes its column 6 from the column 8 and column 10 of the row just
''' before it. LoadArray must therefore run top to bottom without reordering blocks, since later
''' rows read values from earlier ones.
''' </summary>
Module ViewHome

    ''' <summary>
    ''' Both are Integer in VB.NET; they are kept at module level so every block of LoadArray writes
    ''' to the same slot and row counter.
    ''' </summary>
    Dim Type, Index As Integer

    ''' <summary>
    ''' Rewrites rows 0 through 28 of slot 60 on each call; rows above 28 and columns a block does
    ''' not set keep whatever they held before.
    ''' </summary>
    Public Sub LoadArray()
        ' Resets the layout cursor so every call lays out from the same origin; the rows below
        ' read x and y as they stand at each point.
        x = 20
        y = 20
        ' Every write below is scoped to this slot of the first dimension, so changing this value
        ' moves the whole screen to another slot.
        Type = 60

        ' Index 0 is the header row, not a control; control rows start at 1 and Index is only
        ' incremented from here on.
        Index = 0
        Views(Type, Index, 0) = "View"
        Views(Type, Index, 1) = "Home"
        Views(Type, Index, 2) = "Home"
        Views(Type, Index, 3) = ""
        ' The header fills columns 3 through 15 with fixed values so no slot is left holding data
        ' from an earlier load.
        Views(Type, Index, 4) = ""
        Views(Type, Index, 5) = 0
        ' A tilde-delimited list of names, with one empty entry at the end; keep the tilde
        ' separators if entries are added.
        Views(Type, Index, 6) = 1
        Views(Type, Index, 7) = 0
        Views(Type, Index, 8) = 0
        Views(Type, Index, 9) = 0
        Views(Type, Index, 10) = 0
        Views(Type, Index, 11) = 0
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 0
        Views(Type, Index, 14) = 0
        Views(Type, Index, 15) = ""
        Views(Type, Index, 16) = "@DeleteLogs"
        Views(Type, Index, 17) = "launch16"    'icon
        Views(Type, Index, 18) = "~refresh~~close~~launch~~"


        ' Section label: columns 4 and 5 hold width and a fixed 22 height, columns 6 and 7 the
        ' cursor position, and column 20 a font value; columns 8 to 13 are not set for labels.
        Index = Index + 1
        Views(Type, Index, 0) = "label"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = ContentAlignment.TopLeft
        Views(Type, Index, 3) = "Launch Settings"
        Views(Type, Index, 4) = DefaultWidth
        Views(Type, Index, 5) = 22
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 20) = Segoe105
        ' Advances by two less than a normal row, so the checkbox row sits slightly closer under
        ' this heading than rows elsewhere.
        y = y + NextRow - 2

        ' First control in a row: it starts at x, and every later checkbox on the same y chains
        ' off it.
        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@DeleteLogs"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Delete Logs"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        ' Column 8 is the gap added before the next sibling on the row (20 for checkboxes, 16 for
        ' radios).
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        ' Column 10 is this control's right edge, column 4 width plus column 6 left; with x = 20
        ' it is LabelWidth + 20.
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        ' Stays on the same y as the previous checkbox, so it is laid out to its right rather than
        ' below it.
        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@DeleteCache"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Delete Cache"
        Views(Type, Index, 4) = 80
        Views(Type, Index, 5) = LabelHeight
        ' Chains from the previous row: 20 + (LabelWidth + 20) = LabelWidth + 40, which puts a 20
        ' gap after the Delete Logs checkbox.
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        ' With width 80 this right edge is LabelWidth + 120, which the next checkbox reads as its
        ' own start point.
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@Priority"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Set Priority High"
        Views(Type, Index, 4) = 96
        Views(Type, Index, 5) = LabelHeight
        ' Becomes 20 + (LabelWidth + 120) = LabelWidth + 140; inserting or removing a checkbox
        ' above shifts every later one on this row.
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        ' Moves the cursor down before the file box so it gets its own row instead of chaining off
        ' the checkboxes.
        y = y + NextRow
        Index = Index + 1
        Views(Type, Index, 0) = "filebox"
        Views(Type, Index, 1) = "@ApplicationPath"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Game Path"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        ' A negative value here, unlike the positive gaps used by checkboxes and radios; nothing
        ' chains off the file box, so it does not shift other controls.
        Views(Type, Index, 8) = -36
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        ' Column 12 is not written for this row, unlike the checkbox rows, so it keeps any value
        ' already in the table.
        Views(Type, Index, 13) = 128

        ' Section spacing plus 10 extra separates the next heading from the controls above it.
        y = y + NextSection + 10

        Index = Index + 1
        Views(Type, Index, 0) = "label"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = ContentAlignment.TopLeft
        Views(Type, Index, 3) = "Game Modifiers"
        Views(Type, Index, 4) = DefaultWidth
        Views(Type, Index, 5) = 22
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 20) = Segoe105
        ' A full NextRow step here, unlike the first heading, which stepped two less.
        y = y + NextRow

        ' Starts a new chain at x; the five checkboxes after it each compute their left edge from
        ' the one before.
        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@WhoDaBots"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Who Da Bots"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@Tracers"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Tracers"
        Views(Type, Index, 4) = 48
        Views(Type, Index, 5) = LabelHeight
        ' 20 + (LabelWidth + 20) = LabelWidth + 40, the same start as the second checkbox in the
        ' first section.
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@Markers"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Aerial Markers"
        Views(Type, Index, 4) = 88
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@BombSight"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Bomb Sight"
        Views(Type, Index, 4) = 74
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@GroundMarkers"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Ground Markers"
        Views(Type, Index, 4) = 98
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        ' The narrowest checkbox (36 wide); its right edge still feeds the next row's start, so
        ' widths here set the spacing of everything after it.
        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@HUD"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "HUD"
        Views(Type, Index, 4) = 36
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        ' Last control on this row; its column 10 is not read by any later row because the cursor
        ' moves to a new section next.
        Index = Index + 1
        Views(Type, Index, 0) = "checkbox"
        Views(Type, Index, 1) = "@Carousel"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Hanger Wench"
        Views(Type, Index, 4) = 92
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 20
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        ' Same extra spacing as before the Game Modifiers heading, so both headings sit the same
        ' distance below their sections.
        y = y + NextSection + 10

        Index = Index + 1
        Views(Type, Index, 0) = "label"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = ContentAlignment.TopLeft
        Views(Type, Index, 3) = "Reticle Modifiers"
        Views(Type, Index, 4) = DefaultWidth
        Views(Type, Index, 5) = 22
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 20) = Segoe105
        ' Steps by NextSection rather than NextRow, so the radio row gets more space under its
        ' heading than the checkbox rows do.
        y = y + NextSection

        ' The group row has zero sizes and no gap; its column 1 name is the key that each radio
        ' below repeats in column 19.
        Index = Index + 1
        Views(Type, Index, 0) = "radiogroup"
        Views(Type, Index, 1) = "@Reticle"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = ""
        Views(Type, Index, 4) = 0
        Views(Type, Index, 5) = 0
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 0
        Views(Type, Index, 9) = 0
        ' Right edge is set to x itself, since the group has zero width.
        Views(Type, Index, 10) = x
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128

        ' First radio starts at x again; it does not chain off the group row, which has a zero
        ' gap.
        Index = Index + 1
        Views(Type, Index, 0) = "radio"
        Views(Type, Index, 1) = "BlueSingle"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Blue Single"
        ' Ten less than LabelWidth, so the right edge is LabelWidth + 10 and the next radio starts
        ' at 16 + LabelWidth + 10 = LabelWidth + 26.
        Views(Type, Index, 4) = LabelWidth - 10
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 16
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128
        ' Links this radio to the group row by its column 1 value; a radio whose column 19 does
        ' not match a group's name would not share a group.
        Views(Type, Index, 19) = "@Reticle"

        ' Each following radio repeats the chaining with a 16 gap and its own width, all on the
        ' same y as the group.
        Index = Index + 1
        Views(Type, Index, 0) = "radio"
        Views(Type, Index, 1) = "BlueDouble"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Blue Double"
        Views(Type, Index, 4) = 96
        Views(Type, Index, 5) = LabelHeight
        ' Chains from the previous radio: 16 + (LabelWidth + 10) = LabelWidth + 26.
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 16
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128
        Views(Type, Index, 19) = "@Reticle"

        Index = Index + 1
        Views(Type, Index, 0) = "radio"
        Views(Type, Index, 1) = "GreenSingle"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Green Single"
        Views(Type, Index, 4) = 91
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 16
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128
        Views(Type, Index, 19) = "@Reticle"

        Index = Index + 1
        Views(Type, Index, 0) = "radio"
        Views(Type, Index, 1) = "GreenDouble"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Green Double"
        Views(Type, Index, 4) = 94
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 16
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128
        Views(Type, Index, 19) = "@Reticle"

        Index = Index + 1
        Views(Type, Index, 0) = "radio"
        Views(Type, Index, 1) = "FreonStyle"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Freon Style"
        Views(Type, Index, 4) = 75
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 16
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128
        Views(Type, Index, 19) = "@Reticle"

        Index = Index + 1
        Views(Type, Index, 0) = "radio"
        Views(Type, Index, 1) = "RedGreen"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "Red Green"
        Views(Type, Index, 4) = 86
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 16
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128
        Views(Type, Index, 19) = "@Reticle"

        Index = Index + 1
        Views(Type, Index, 0) = "radio"
        Views(Type, Index, 1) = "HighContrast"
        Views(Type, Index, 2) = 64
        Views(Type, Index, 3) = "High Contrast"
        Views(Type, Index, 4) = 108
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10)
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 16
        Views(Type, Index, 9) = DefaultHeight
        Views(Type, Index, 10) = Views(Type, Index, 4) + Views(Type, Index, 6)
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = 128
        Views(Type, Index, 19) = "@Reticle"

        ' Moves below the radio row so the pictures form their own row underneath.
        y = y + NextRow

        ' Picture rows use the columns differently: column 6 stays at x for every picture, columns
        ' 8 and 9 hold a 95 by 95 size, and column 10 carries the horizontal position.
        Index = Index + 1
        Views(Type, Index, 0) = "Picture"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = PictureBoxSizeMode.Zoom
        Views(Type, Index, 3) = "Blue Single"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 95
        Views(Type, Index, 9) = 95
        ' Fixed start of 48 for the first picture; the chain for the remaining pictures begins
        ' from this value.
        Views(Type, Index, 10) = 48
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        ' Column 13 holds an image resource here, where control rows keep 128.
        Views(Type, Index, 13) = My.Resources.BlueSingle

        ' Column 4 is 110 for this picture and LabelWidth for the others; only column 10 feeds the
        ' next picture.
        Index = Index + 1
        Views(Type, Index, 0) = "Picture"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = PictureBoxSizeMode.Zoom
        Views(Type, Index, 3) = "Blue Double"
        Views(Type, Index, 4) = 110
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 95
        Views(Type, Index, 9) = 95
        ' 95 + 48 + 10 = 153, one picture width plus a 10 gap past the first.
        Views(Type, Index, 10) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10) + 10
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = My.Resources.BlueDouble

        Index = Index + 1
        Views(Type, Index, 0) = "Picture"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = PictureBoxSizeMode.Zoom
        Views(Type, Index, 3) = "Green Single"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 95
        Views(Type, Index, 9) = 95
        Views(Type, Index, 10) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10) + 10
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = My.Resources.GreenSingle

        Index = Index + 1
        Views(Type, Index, 0) = "Picture"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = PictureBoxSizeMode.Zoom
        Views(Type, Index, 3) = "Green Double"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 95
        Views(Type, Index, 9) = 95
        Views(Type, Index, 10) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10) + 10
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = My.Resources.GreenDouble

        Index = Index + 1
        Views(Type, Index, 0) = "Picture"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = PictureBoxSizeMode.Zoom
        Views(Type, Index, 3) = "Freon Style"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 95
        Views(Type, Index, 9) = 95
        Views(Type, Index, 10) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10) + 10
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = My.Resources.Freon

        Index = Index + 1
        Views(Type, Index, 0) = "Picture"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = PictureBoxSizeMode.Zoom
        Views(Type, Index, 3) = "Red Green"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 95
        Views(Type, Index, 9) = 95
        Views(Type, Index, 10) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10) + 10
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = My.Resources.RedGreen

        ' Seventh picture, matching the seventh radio; pictures follow the same order as the
        ' radios above them.
        Index = Index + 1
        Views(Type, Index, 0) = "Picture"
        Views(Type, Index, 1) = ""
        Views(Type, Index, 2) = PictureBoxSizeMode.Zoom
        Views(Type, Index, 3) = "High Contrast"
        Views(Type, Index, 4) = LabelWidth
        Views(Type, Index, 5) = LabelHeight
        Views(Type, Index, 6) = x
        Views(Type, Index, 7) = y
        Views(Type, Index, 8) = 95
        Views(Type, Index, 9) = 95
        ' Continuing the chain from 48 through 153, 258, 363 and 468, this one lands at 95 + 468 +
        ' 10 = 573.
        Views(Type, Index, 10) = Views(Type, Index - 1, 8) + Views(Type, Index - 1, 10) + 10
        Views(Type, Index, 11) = y
        Views(Type, Index, 12) = 0
        Views(Type, Index, 13) = My.Resources.highcontrast

    End Sub

End Module
