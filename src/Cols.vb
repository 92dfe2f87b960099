''' <summary>
''' Slots of a control row in Views.
''' </summary>
Public Enum Cols
    Tag = 0
    Reference = 1
    Alignment = 2
    Text = 3
    LabelWidth = 4
    LabelHeight = 5
    LabelX = 6
    LabelY = 7
    Width = 8
    Height = 9
    X = 10
    Y = 11
    Value = 13
    Anchor = 16
    Tab = 19
    Font = 20
    Visible = 24
End Enum
