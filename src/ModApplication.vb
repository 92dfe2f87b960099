' Holds the program's shared state: database connections, theme colors, fonts, layout numbers,
' format strings, button-state strings and the Views, ViewBars and Ribbons definition tables. It
' also holds the routines that fill and use that state. LoadArrays clears the tables and refills
' them, and InitColors and DrawPalette turn the r, g, b and w offsets into shades of grey.
' VerifyDatabase runs a one-row query for each field named in Views. GetIdentifier, ParseContract,
' ParseServices and SetReceivedDate read rows through AdoNet and write derived text back to
' tblClients or tblcontracts. Option Compare Text makes every string =, Select Case and InStr
' comparison in the module case-insensitive.
Option Compare Text
Imports System.Data.SqlClient
Module ModApplication
    ''' <summary>
    ''' Every SqlCommand in this module runs on AdoNet. Most routines call GetConn first, but
    ''' ParseAllContract queries it without that call, so the connection must already be open there.
    ''' </summary>
    Public AdoNet As New SqlConnection
    Public AdoConn As New ADODB.Connection

    ' public settings
    Public FormWorkspaces As New FormWorkspaces
    Public DragCursor As Cursor
    Public DropCursor As Cursor
    Public grey0 As Color
    Public grey1 As Color
    Public grey2 As Color
    Public grey3 As Color
    Public grey4 As Color
    Public grey5 As Color
    Public grey6 As Color
    Public grey7 As Color
    Public grey8 As Color
    Public grey9 As Color
    Public Blue0 As Color
    Public Blue1 As Color
    Public Blue2 As Color
    Public Blue3 As Color
    Public Blue4 As Color
    Public Blue5 As Color
    ''' <summary>
    ''' x, y, c, t and s are shared scratch values. VerifyDatabase and EnumerateViews both use t as
    ''' their outer loop counter, so its value changes whenever either of them runs.
    ''' </summary>
    Public x As Integer = 0
    Public y As Integer = 0
    Public c As Integer = 0
    Public t As Integer = 0
    Public s As Integer = 0
    Public NextRow As Integer = 22
    Public NextSection As Integer = 26
    Public LabelWidth As Integer = 100
    Public LabelHeight As Integer = 21
    Public DefaultWidth As Integer = 340
    Public DefaultHeight As Integer = 21
    Public DefaultOpacity As Decimal = 1.0
    Public AppUser As String = ""
    Public WinUser As String = Environment.UserName
    Public AppName As String = "FenveVio"
    Public AppVersion As String = "1.02.0050"
    ''' <summary>
    ''' AppSubVersion is read through GetKey, with 0 as the second argument, when the module is
    ''' first touched. LoadViewBarArray chooses the Actions buttons from it.
    ''' </summary>
    Public AppSubVersion As Integer = GetKey("SubVersion", 0)
    Public AppDatabase As String = "6.01.0002"
    Public DateFormat As String = "MM/dd/yyyy"
    Public MoneyFormat As String = "#,##0.00"
    Public DecimalFormat As String = "#,##0.0000"
    Public IntegerFormat As String = "#,##0"
    Public TimeFormat As String = "h:mm tt"
    Public PhoneFormat As String = "###-###-####"
    ''' <summary>
    ''' r, g and b add a tint to each channel of the grey shades, and w lightens or darkens every
    ''' shade. These values only reach grey0 to Blue5 when InitColors runs, so InitColors must run
    ''' again after any of them change.
    ''' </summary>
    Public r As Integer = GetKey("r", 0)
    Public g As Integer = GetKey("g", 0)
    Public b As Integer = GetKey("b", 0)
    Public w As Integer = GetKey("w", 0)
    ''' <summary>
    ''' Views has no element type, so it holds Objects. Its indexes are the view type (0 to 120),
    ''' the row within that view (0 to 120) and a column (0 to 30). As VerifyDatabase reads it,
    ''' column 0 holds a row's kind, column 1 its field, and row 0 column 3 the view's table.
    ''' </summary>
    Public Views(120, 120, 30)
    ''' <summary>
    ''' ViewBars is indexed [category, slot, 0] and holds the button numbers written by
    ''' LoadViewBarArray. Ribbons is indexed [category, item, field]: field 0 is the caption, 2 the
    ''' group and 4 the hint text, and item 0 holds the category title.
    ''' </summary>
    Public ViewBars(10, 20, 2) As String
    Public Ribbons(20, 20, 4) As String
    ''' <summary>
    ''' Fonts assigned with = and no As clause are typed Object and late bound, while Segoe105 and
    ''' Segoe12 are typed Font.
    ''' </summary>
    Public Segoe8 = New Font("Segoe UI", 8, FontStyle.Regular)
    Public Segoe8Bold = New Font("Segoe UI", 8, FontStyle.Bold)
    Public Segoe85 = New Font("Segoe UI", 8.5, FontStyle.Regular)
    Public Segoe85Bold = New Font("Segoe UI", 8.5, FontStyle.Bold)
    Public Segoe9 = New Font("Segoe UI", 9, FontStyle.Regular)
    Public Segoe9Bold = New Font("Segoe UI", 9, FontStyle.Bold)
    Public Segoe95 = New Font("Segoe UI", 9.5, FontStyle.Regular)
    Public Segoe95Bold = New Font("Segoe UI", 9.5, FontStyle.Bold)
    Public Segoe105 As New Font("Segoe UI", 10.5, FontStyle.Regular)
    Public Segoe12 As New Font("Segoe UI", 12, FontStyle.Regular)

    ''' <summary>
    ''' Each state string lists the buttons available in that state, with every name wrapped in
    ''' tildes so a search for "~name~" only matches whole names. LoggedInAdmin is LoggedIn plus the
    ''' admin-only names.
    ''' </summary>
    Public Unactivated As String = "~activate~~about~"
    Public Disconnected As String = "~activate~~connect~~update~~about~"
    Public LoggedOut As String = "~activate~~connect~~about~~login~"
    Public Unsecured As String = "~activate~~connect~~security~~colors~~update~~about~~templates~~sharedfolders~~people~~places~~financial~~General~" &
            "~whiteboard~~clients~~contracts~~Items~~property~~launch~"
    Public LoggedIn As String = "~activate~~connect~~colors~~update~~about~~logout~~changepassword~~whiteboard~~clients~~contracts~~Items~~property~~calendar~"
    Public LoggedInAdmin As String = LoggedIn & "~security~~templates~~sharedfolders~~people~~places~~financial~~General~"
    Public Security As Integer = 1
    Public EnabledButtons As String = ""
    ''' <summary>
    ''' FilterButtons uses the same tilde-wrapped form for the date and filter buttons.
    ''' </summary>
    Public FilterButtons As String = "~Today~~Tomorrow~~ThisWeek~~LastMonth~~LastQuarter~~LastYear~~ThisMonth~~ThisQuarter~~ThisYear~~CustomDates~~ClearDates~~ClearFilters~"

    Sub InitColors() 'initializes colors
        ' Each grey is a base level plus r, g or b plus w, capped at 255. With every offset at 0,
        ' grey1 is (245,245,245) and grey9 is (95,95,95); with w = 20, grey1 caps at white. grey0
        ' ignores r, g and b and is held at 252 or above, so w = -10 still gives (252,252,252).
        grey0 = System.Drawing.Color.FromArgb(255, Math.Max(Math.Min(252 + w, 255), 252), Math.Max(Math.Min(252 + w, 255), 252), Math.Max(Math.Min(252 + w, 255), 252))
        grey1 = System.Drawing.Color.FromArgb(255, Math.Min(245 + r + w, 255), Math.Min(245 + g + w, 255), Math.Min(245 + b + w, 255))
        grey2 = System.Drawing.Color.FromArgb(255, Math.Min(235 + r + w, 255), Math.Min(235 + g + w, 255), Math.Min(235 + b + w, 255))
        grey3 = System.Drawing.Color.FromArgb(255, Math.Min(225 + r + w, 255), Math.Min(225 + g + w, 255), Math.Min(225 + b + w, 255))
        grey4 = System.Drawing.Color.FromArgb(255, Math.Min(215 + r + w, 255), Math.Min(215 + g + w, 255), Math.Min(215 + b + w, 255))
        grey5 = System.Drawing.Color.FromArgb(255, Math.Min(195 + r + w, 255), Math.Min(195 + g + w, 255), Math.Min(195 + b + w, 255))
        grey6 = System.Drawing.Color.FromArgb(255, Math.Min(185 + r + w, 255), Math.Min(185 + g + w, 255), Math.Min(185 + b + w, 255))
        grey7 = System.Drawing.Color.FromArgb(255, Math.Min(155 + r + w, 255), Math.Min(155 + g + w, 255), Math.Min(155 + b + w, 255))
        grey8 = System.Drawing.Color.FromArgb(255, Math.Min(125 + r + w, 255), Math.Min(125 + g + w, 255), Math.Min(125 + b + w, 255))
        grey9 = System.Drawing.Color.FromArgb(255, Math.Min(95 + r + w, 255), Math.Min(95 + g + w, 255), Math.Min(95 + b + w, 255))
        ' The blues depend on w only. Blue0, and the blue channel of Blue1 and Blue2, are capped
        ' at 255; the remaining channels are simply the base plus w.
        Blue0 = System.Drawing.Color.FromArgb(255, Math.Min(225 + w, 255), Math.Min(240 + w, 255), Math.Min(255 + w, 255))
        Blue1 = System.Drawing.Color.FromArgb(255, 210 + w, 225 + w, Math.Min(240 + w, 255))
        Blue2 = System.Drawing.Color.FromArgb(255, 200 + w, 215 + w, Math.Min(239 + w, 255))
        Blue3 = System.Drawing.Color.FromArgb(255, 185 + w, 200 + w, 215 + w)
        Blue4 = System.Drawing.Color.FromArgb(255, 170 + w, 185 + w, 200 + w)
        Blue5 = System.Drawing.Color.FromArgb(255, 155 + w, 170 + w, 185 + w)
    End Sub

    Sub DrawPalette(Index As Integer, View As MyView) 'draws the color palette
        ' Local x holds the left edge of the next swatch and hides the module-level x.
        Dim x As Integer = 0
        ' The ten shades repeat the grey1 to grey9 formulas. The first one also adds r, g and b
        ' before being held between 252 and 255, so it can differ from grey0.
        Dim Colors As New Collection
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Max(Math.Min(252 + r + w, 255), 252), Math.Max(Math.Min(252 + g + w, 255), 252), Math.Max(Math.Min(252 + b + w, 255), 252)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(245 + r + w, 255), Math.Min(245 + g + w, 255), Math.Min(245 + b + w, 255)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(235 + r + w, 255), Math.Min(235 + g + w, 255), Math.Min(235 + b + w, 255)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(225 + r + w, 255), Math.Min(225 + g + w, 255), Math.Min(225 + b + w, 255)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(215 + r + w, 255), Math.Min(215 + g + w, 255), Math.Min(215 + b + w, 255)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(195 + r + w, 255), Math.Min(195 + g + w, 255), Math.Min(195 + b + w, 255)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(185 + r + w, 255), Math.Min(185 + g + w, 255), Math.Min(185 + b + w, 255)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(155 + r + w, 255), Math.Min(155 + g + w, 255), Math.Min(155 + b + w, 255)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(125 + r + w, 255), Math.Min(125 + g + w, 255), Math.Min(125 + b + w, 255)))
        Colors.Add(System.Drawing.Color.FromArgb(255, Math.Min(95 + r + w, 255), Math.Min(95 + g + w, 255), Math.Min(95 + b + w, 255)))
        ' The control collection's name indexer returns Nothing when no child is called Palette,
        ' and that marks the first draw.
        Dim Pane As MyShape = View.Controls("Palette")
        ' On the first call this builds a grey5 border shape and insets the palette 1 pixel on
        ' each side, so the border shows as a frame. The row's Width, Height, X and Y place them.
        If IsNothing(Pane) Then
            DrawLabel(Index, View)
            Dim BorderPane As New MyShape
            View.Controls.Add(BorderPane)
            BorderPane.Name = "Border"
            BorderPane.BackColor = grey5
            BorderPane.Size = New Size(Views(View.Type, Index, Cols.Width), Views(View.Type, Index, Cols.Height))
            BorderPane.Location = New Point(Views(View.Type, Index, Cols.X), Views(View.Type, Index, Cols.Y))
            Pane = New MyShape
            View.Controls.Add(Pane)
            Pane.Name = "Palette"
            Pane.Size = New Size(Views(View.Type, Index, Cols.Width) - 2, Views(View.Type, Index, Cols.Height) - 2)
            Pane.Location = New Point(Views(View.Type, Index, Cols.X) + 1, Views(View.Type, Index, Cols.Y) + 1)
            ' Each swatch gets an equal share of the pane's width, converted to Integer. A
            ' 202-pixel-wide row gives a 200-pixel pane and ten swatches 20 wide, at x = 0, 20,
            ' and so on up to 180.
            For Each c As Color In Colors
                Dim Panes As New MyShape
                Pane.Controls.Add(Panes)
                Panes.Size = New Size(Pane.Width / Colors.Count, Pane.Height)
                Panes.Location = New Point(x, 0)
                Panes.BackColor = c
                ' BringToFront moves each new swatch to index 0 of Pane.Controls. After the loop,
                ' the last and darkest shade is at index 0 and the first is at index 9.
                Panes.BringToFront()
                Panes.Visible = True
                x = x + (Pane.Width / Colors.Count)
            Next
        Else
            ' Later calls recolor the existing swatches in place. Collection is 1-based, so index
            ' i takes item 10 - i, which matches the order BringToFront produced: index 0 gets the
            ' darkest shade and index 9 the lightest.
            Dim i As Integer = 0
            Do Until i >= 10
                Pane.Controls.Item(i).BackColor = Colors.Item(10 - i)
                i = i + 1
            Loop
        End If
        ' Pane was added after Border, so it starts behind it. Raising it here makes the palette
        ' draw above the frame it sits inside.
        Pane.BringToFront()
    End Sub

    Public Sub LoadArrays() 'clears and populates all arrays
        ' Clearing first resets every entry to Nothing, so no value from an earlier load survives
        ' where a loader writes fewer entries. The ribbon and view-bar loaders then run, and the
        ' ViewDialogs and ViewHome loaders run last.
        Array.Clear(Views, 0, Views.Length)
        Array.Clear(ViewBars, 0, ViewBars.Length)
        Array.Clear(Ribbons, 0, Ribbons.Length)
        LoadRibbonArray()
        LoadViewBarArray()
        ViewDialogs.LoadArray()
        ViewHome.LoadArray()
    End Sub

    Public Function GetIdentifier() As String 'returns client identifer

        ' The function returns an empty string when GetConn fails or the query returns no row.
        If GetConn() Then
            Dim TrailingDigits = ""
            Dim NextNumber = ""
            ' The client with the highest Number supplies the last identifier. The tblApplication
            ' row with Id 100000 is joined onto it to supply the year style, the delimiter and the
            ' count format. With no clients at all there is no row, so the function returns an
            ' empty string.
            Dim cSQLString = "Select top 1 Number, setting1, setting2, setting3 From tblClients " &
                "LEFT OUTER JOIN tblApplication On tblApplication.Id = 100000 " &
                "order By tblClients.Number desc"
            Dim mySqlCommand As New SqlCommand(cSQLString, AdoNet)
            Dim mySqlDataReader As SqlDataReader
            Dim Identifier As String = ""
            mySqlDataReader = mySqlCommand.ExecuteReader()
            ' Read is called once, so only the top row is used.
            mySqlDataReader.Read()
            If mySqlDataReader.HasRows Then
                Dim CurrentIdentifier As String = PDBNull(mySqlDataReader(0), "")
                Dim YearFormat As String = PDBNull(mySqlDataReader(1), "")
                Dim Delimiter As String = PDBNull(mySqlDataReader(2), "")
                Dim CountFormat As String = PDBNull(mySqlDataReader(3), "")
                Dim hold As Integer
                ' The loop walks back from the end, collecting digits until it reaches the first
                ' non-digit, so "24-0117" yields "0117".
                For hold = Len(CurrentIdentifier) To 1 Step -1
                    If IsNumeric(Mid(CurrentIdentifier, hold, 1)) = False Then
                        Exit For
                    Else
                        TrailingDigits = Mid(CurrentIdentifier, hold, 1) & TrailingDigits
                    End If
                Next
                ' The trailing count is incremented and re-formatted with CountFormat, so "0117"
                ' with format "0000" becomes "0118". An identifier with no trailing digits
                ' restarts the count at 1.
                If TrailingDigits <> "" Then
                    If IsNumeric(TrailingDigits) Then
                        NextNumber = CInt(TrailingDigits) + 1
                        NextNumber = Format(CInt(NextNumber), CountFormat)
                    End If
                Else
                    NextNumber = Format(1, CountFormat)
                End If
                ' Any setting text other than the listed cases is used literally as the prefix.
                ' For example, "2 Digit Year" with delimiter "-" produces the current two-digit
                ' year, then "-", then "0118".
                Select Case YearFormat
                    Case "None"
                        YearFormat = ""
                    Case "2 Digit Year"
                        YearFormat = Format(Now, "yy") & Delimiter
                    Case "2 Digit Year + Month"
                        YearFormat = Format(Now, "yy") & Delimiter & Format(Now, "MM") & Delimiter
                    Case "4 Digit Year"
                        YearFormat = Format(Now, "yyyy") & Delimiter
                    Case "4 Digit Year + Month"
                        YearFormat = Format(Now, "yyyy") & Delimiter & Format(Now, "MM") & Delimiter
                    Case Else
                        YearFormat = YearFormat & Delimiter
                End Select
                Identifier = YearFormat & NextNumber
                Return Identifier
            End If
        End If
        Return ""
    End Function

    Public Function GetDateImage() As Bitmap 'returns image of today's date
        ' Day(Now) returns 1 to 31 with no padding, so day 5 requests the resource "calendar5".
        ' ResourceManager.GetObject returns Nothing when no resource has that name.
        Dim str As String = DateAndTime.Day(Now)
        Return My.Resources.ResourceManager.GetObject("calendar" & str)
    End Function

    Sub LoadViewBarArray() 'loads the ViewBar array
        'Home
        'Actions
        Dim Category As Integer = 1
        ' In each category, slot 0 is button 1 (Save) and the other numbers follow in order. Any
        ' slot that is never written keeps the Nothing set by LoadArrays.
        Dim Index As Integer = 0
        ViewBars(Category, Index, 0) = 1 'Save
        Index = Index + 1
        ' Only the Actions bar depends on AppSubVersion: 0 leaves out button 52, 1 and 2 include
        ' it, and any other value leaves just Save. Index is advanced twice before the first entry
        ' in each case, so slot 1 stays empty and clipboard lands in slot 2.
        Select Case AppSubVersion
            Case 0
                Index = Index + 1
                ViewBars(Category, Index, 0) = 34 'clipboard
                Index = Index + 1
                ViewBars(Category, Index, 0) = 38 'launch
                Index = Index + 1
                ViewBars(Category, Index, 0) = 56 'update
                Index = Index + 1
                ViewBars(Category, Index, 0) = 58 'About
            Case 1
                Index = Index + 1
                ViewBars(Category, Index, 0) = 34 'clipboard
                Index = Index + 1
                ViewBars(Category, Index, 0) = 52 'properties
                Index = Index + 1
                ViewBars(Category, Index, 0) = 38 'launch
                Index = Index + 1
                ViewBars(Category, Index, 0) = 56 'update
                Index = Index + 1
                ViewBars(Category, Index, 0) = 58 'About
            Case 2
                Index = Index + 1
                ViewBars(Category, Index, 0) = 34 'clipboard
                Index = Index + 1
                ViewBars(Category, Index, 0) = 52 'properties
                Index = Index + 1
                ViewBars(Category, Index, 0) = 38 'launch
                Index = Index + 1
                ViewBars(Category, Index, 0) = 56 'update
                Index = Index + 1
                ViewBars(Category, Index, 0) = 58 'About
        End Select
        'Database
        Category = 2
        ' The remaining categories are the same for every sub-version.
        Index = 0
        ViewBars(Category, Index, 0) = 1 'Save
        Index = Index + 1
        ViewBars(Category, Index, 0) = 62
        Index = Index + 1
        ViewBars(Category, Index, 0) = 66
        Index = Index + 1
        ViewBars(Category, Index, 0) = 72
        Index = Index + 1
        ViewBars(Category, Index, 0) = 22
        'Draw
        Category = 3
        Index = 0
        ViewBars(Category, Index, 0) = 1 'Save
        Index = Index + 1
        ViewBars(Category, Index, 0) = 74
        Index = Index + 1
        ViewBars(Category, Index, 0) = 76
        Index = Index + 1
        ViewBars(Category, Index, 0) = 78
        Index = Index + 1
        ViewBars(Category, Index, 0) = 80
        'General
        Category = 4
        Index = 0
        ViewBars(Category, Index, 0) = 1 'Save
        Index = Index + 1
        ViewBars(Category, Index, 0) = 40
        Index = Index + 1
        ViewBars(Category, Index, 0) = 42
        'Information
        Category = 5
        Index = 0
        ViewBars(Category, Index, 0) = 1 'Save
        Index = Index + 1
        ViewBars(Category, Index, 0) = 36
        Index = Index + 1
        ViewBars(Category, Index, 0) = 48 'fields
        Index = Index + 1
        ViewBars(Category, Index, 0) = 44
        Index = Index + 1
        ViewBars(Category, Index, 0) = 46 'print
        Index = Index + 1
        ViewBars(Category, Index, 0) = 82 'link
        'Environment
        Category = 6
        Index = 0
        ViewBars(Category, Index, 0) = 1 'Save
        Index = Index + 1
        ViewBars(Category, Index, 0) = 50
        Index = Index + 1
        ViewBars(Category, Index, 0) = 30 'image
        Index = Index + 1
        ViewBars(Category, Index, 0) = 31 'sound
    End Sub

    Sub LoadRibbonArray() 'loads the Ribbon array
        ' Only category 0 is filled. Item 0 holds the title "Home", and each button from item 1 on
        ' fills fields 0 to 4 with its caption, a lowercase key, its group, its size and its hint.
        Dim category As Integer = 0
        Dim Num As Integer = 0
        Ribbons(category, Num, 0) = "Home"
        Num = Num + 1
        Ribbons(category, Num, 0) = "Save"
        Ribbons(category, Num, 1) = "savefile"
        Ribbons(category, Num, 2) = "Actions"
        Ribbons(category, Num, 3) = "Large"
        Ribbons(category, Num, 4) = "Save the current view / Alt S"
        Num = Num + 1
        Ribbons(category, Num, 0) = "Refresh"
        Ribbons(category, Num, 1) = "refreshfile"
        Ribbons(category, Num, 2) = "Actions"
        Ribbons(category, Num, 3) = "Large"
        Ribbons(category, Num, 4) = "Refresh the current view / Alt R"
        Num = Num + 1
        Ribbons(category, Num, 0) = "Close"
        Ribbons(category, Num, 1) = "closefile"
        Ribbons(category, Num, 2) = "Actions"
        Ribbons(category, Num, 3) = "Large"
        Ribbons(category, Num, 4) = "Close the current view / Alt C"
        Num = Num + 1
        Ribbons(category, Num, 0) = "Launch"
        Ribbons(category, Num, 1) = "launch"
        Ribbons(category, Num, 2) = "Actions"
        Ribbons(category, Num, 3) = "Large"
        Ribbons(category, Num, 4) = ""
        Num = Num + 1
        Ribbons(category, Num, 0) = "Update"
        Ribbons(category, Num, 1) = "update"
        Ribbons(category, Num, 2) = "Application"
        Ribbons(category, Num, 3) = "Large"
        Ribbons(category, Num, 4) = ""
        Num = Num + 1
        Ribbons(category, Num, 0) = "About"
        Ribbons(category, Num, 1) = "about"
        Ribbons(category, Num, 2) = "Application"
        Ribbons(category, Num, 3) = "Large"
        Ribbons(category, Num, 4) = ""
    End Sub


    Public Function VerifyDatabase() As String 'verifies the views
        Dim Line As String = ""
        Dim TotalLine As String = ""
        Dim AdoCmd1 As SqlCommand
        ' Uses the module-level t as the view counter, leaving it at 121 afterwards. Returns each
        ' failing query with its error, one to a line, or an empty string.
        t = 0
        VerifyDatabase = ""
        Dim iItem As Integer
        Do 'verify all view settings
            iItem = 0
            Do
                ' Rows whose kind is structural, empty or unset are skipped, because Nothing
                ' compares equal to "". Every other row names a field to check.
                If Views(t, iItem, 0) = "View" Or
                    Views(t, iItem, 0) = "Calendar" Or
                    Views(t, iItem, 0) = "button" Or
                    Views(t, iItem, 0) = "label" Or
                    Views(t, iItem, 0) = "Column" Or
                    Views(t, iItem, 0) = "ChildView" Or
                    Views(t, iItem, 0) = "Grid" Or
                    Views(t, iItem, 0) = "radio" Or
                    Views(t, iItem, 0) = "analysis" Or
                    Views(t, iItem, 0) = "Palette" Or
                    Views(t, iItem, 0) = "mapbrowser" Or
                    Views(t, iItem, 0) = "FileBrowser" Or
                    Views(t, iItem, 0) = "" Then
                Else
                    ' A plain field name is checked against the view's table in row 0 column 3.
                    ' For example, field Name with table tblClients gives "Select TOP 1 Name FROM
                    ' tblClients". If the view has no table, Line keeps its previous value.
                    If InStr(Views(t, iItem, 1), "@") = 0 And InStr(Views(t, iItem, 1), ".") = 0 Then
                        If Views(t, 0, 3) <> "" Then
                            Line = "Select TOP 1 " & Views(t, iItem, 1) & " FROM " & Views(t, 0, 3)
                        End If
                    Else
                        Dim vTable() As String
                        ' For a dotted reference, the table is the first part. The field is the
                        ' second part when there are two parts, or the third part when there are
                        ' four. So "tblItems.Item" gives "Select TOP 1 Item FROM tblItems", and
                        ' any other part count leaves Line unchanged.
                        vTable = Split(Views(t, iItem, 1), ".")
                        Select Case vTable.Length
                            Case 2
                                Line = "Select TOP 1 " & vTable(1) & " FROM " & vTable(0)
                            Case 4
                                Line = "Select TOP 1 " & vTable(2) & " FROM " & vTable(0)
                            Case Else
                        End Select
                    End If
                    ' TotalLine records every query that has been tried, and the InStr test skips
                    ' a query already contained in it, so each distinct query runs once. Line is
                    ' cleared only on success; a failing query stays in Line and is added to the
                    ' result with the exception message.
                    If InStr(TotalLine, Line) = 0 Then
                        Try
                            TotalLine = TotalLine & Line
                            AdoCmd1 = New SqlCommand(Line, AdoNet)
                            AdoCmd1.ExecuteReader().Close()
                            Line = ""
                        Catch ex As Exception
                            VerifyDatabase = VerifyDatabase & Line & ": " & ex.Message & vbCrLf
                        End Try
                    End If
                End If
                iItem = iItem + 1
            Loop Until iItem > 120
            t = t + 1
        Loop Until t > 120
        Return VerifyDatabase
    End Function

    Public Function EnumerateViews() As String 'enumerates the views and draws them
        Dim LineCount As Integer
        Dim TotalLine As String = ""
        Dim Library As String = ""
        ' Local s hides the module-level s, but t below is the module field and ends at 121.
        Dim s As Integer = 0
        Dim z As Integer = 0 'category
        Dim i As Integer = 0 'item
        Do Until z > 120
            If Views(z, 0, 1) <> "" Then
            End If
            z = z + 1
        Loop
        ' Each pass covers all 31 columns and resets its counters for every column. This first
        ' pass handles rows whose kind contains "box": for each set cell it counts the cell and
        ' appends the cell's text plus ":" to TotalLine. It adds the kind to Library only when the
        ' kind is not already a substring of Library.
        s = 0
        Do
            LineCount = 0
            TotalLine = ""
            Library = ""
            t = 0
            Do
                i = 0
                Do
                    If Not IsNothing(Views(t, i, s)) Then
                        If InStr(Views(t, i, 0), "box") Then
                            LineCount = LineCount + 1
                            If InStr(Library, Views(t, i, 0)) = 0 Then
                                Library = Library & Views(t, i, 0)
                            End If
                            TotalLine = TotalLine & Views(t, i, s).ToString & ":"
                        End If
                    End If
                    i = i + 1
                Loop Until i > 120
                t = t + 1
            Loop Until t > 120
            s = s + 1
        Loop Until s > 30
        ' The second pass does the same walk for kinds that contain "button".
        s = 0
        Do
            LineCount = 0
            TotalLine = ""
            Library = ""
            t = 0
            Do
                i = 0
                Do
                    If Not IsNothing(Views(t, i, s)) Then
                        If InStr(Views(t, i, 0), "button") Then
                            LineCount = LineCount + 1
                            If InStr(Library, Views(t, i, 0)) = 0 Then
                                Library = Library & Views(t, i, 0)
                            End If
                            TotalLine = TotalLine & Views(t, i, s).ToString & ":"
                        End If
                    End If
                    i = i + 1
                Loop Until i > 120
                t = t + 1
            Loop Until t > 120
            s = s + 1
        Loop Until s > 30
        ' The third pass matches the kinds "View", "childview" and "Grid" exactly. Option Compare
        ' Text makes this case-insensitive, so "ChildView" rows match too.
        s = 0
        Do
            LineCount = 0
            TotalLine = ""
            Library = ""
            t = 0
            Do
                i = 0
                Do
                    If Not IsNothing(Views(t, i, s)) Then
                        Select Case Views(t, i, 0)
                            Case "View", "childview", "Grid"
                                LineCount = LineCount + 1
                                If InStr(Library, Views(t, i, 0)) = 0 Then
                                    Library = Library & Views(t, i, 0)
                                End If
                                TotalLine = TotalLine & Views(t, i, s).ToString & ":"
                        End Select
                    End If
                    i = i + 1
                Loop Until i > 120
                t = t + 1
            Loop Until t > 120
            s = s + 1
        Loop Until s > 30
        ' The function returns an empty string in every case.
        Return ""
    End Function

    Public Sub DataUpdated(View As MyView)
        ' Client types rebuild the stored service text for the view's KeyId. Contract types 75 and
        ' 77 reparse by KeyId and then reload the view. Types 74, 76 and 78 reparse by the view's
        ' own Id and then refresh it. Other types do nothing.
        Select Case View.Type
            Case 24, 26 'clients
                ParseServices(View.KeyId)
            Case 75, 77 'contract
                ParseContract(View.KeyId)
                LoadView(View)
            Case 74, 76, 78
                ParseContract(View.Id)
                RefreshView(True, View)
            Case Else
        End Select
    End Sub

    Sub ParseContract(Id As Long)
        Dim sqlCmd As SqlCommand
        Dim AdoCmd1 As SqlCommand
        Dim cSQLString As String
        Dim RS As SqlDataReader
        Dim Lines = 1
        If GetConn() Then
            ' The type-22 general rows, in id order, become a lookup string that pairs each
            ' category name with a two-digit number. For example, "Labor" then "Parts" give
            ' "~Labor~01~Parts~02~". The numbers must be two digits because the lookup below reads
            ' exactly two characters.
            cSQLString = "Select value1 from tblgeneral where deleted = 0 And type = 22 ORDER BY id ASC "
            sqlCmd = New SqlCommand(cSQLString, AdoNet)
            RS = sqlCmd.ExecuteReader
            Dim s = "~"
            If RS.HasRows Then
                Do While RS.Read
                    s = s & PDBNull(RS("value1"), "") & "~" & Lines.ToString("00") & "~"
                    Lines = Lines + 1
                Loop
            End If
            cSQLString = "Select * from tblitems where deleted = 0 And keyid =" & Id & " ORDER BY categoryid "
            sqlCmd = New SqlCommand(cSQLString, AdoNet)
            RS = sqlCmd.ExecuteReader
            Dim ItemTotal As Decimal = 0
            Dim CreditTotal As Decimal = 0
            Dim Category = ""
            Dim CategoryId = 0
            ' Rows 1 to 16 of Code are category numbers. Columns 1 to 4 collect the item,
            ' quantity, unit price and extended price text, each followed by a carriage return.
            ' Column 7 keeps a running extended total; it starts as Nothing and becomes a number
            ' on the first addition.
            Dim Code(16, 8)
            Dim ItemCreditArray = ""
            Dim ItemsCreditsArray = ""
            If RS.HasRows Then
                Do While RS.Read
                    ' A row of type 1, or with a null type, is a billed item; every other type is
                    ' a credit, listed and totalled separately. Each row's Extended value is
                    ' rounded to two places before it is added to the item or credit total.
                    If PDBNull(RS("type"), 1) = 1 Then
                        ItemTotal = ItemTotal + Math.Round(PDBNull(RS("Extended"), 0), 2)
                        Category = PDBNull(RS("category"), "")
                        ' With the string above, "~Parts~" starts at position 10, so pu becomes 10
                        ' + 5 + 2 = 17 and Mid reads "02", giving category 2. Any category name
                        ' not in the list falls into category 1.
                        Dim pu As Integer = InStr(s, "~" & Category & "~")
                        If pu > 0 Then
                            pu = pu + Len(Category) + 2
                            CategoryId = Mid(s, pu, 2)
                        Else
                            CategoryId = 1
                        End If
                        Code(CategoryId, 1) = Code(CategoryId, 1) & PDBNull(RS("Item"), "") & Chr(13)
                        Code(CategoryId, 2) = Code(CategoryId, 2) & PDBNull(RS("Quantity"), 1) & Chr(13)
                        Code(CategoryId, 3) = Code(CategoryId, 3) & Format(PDBNull(RS("Unit"), 0), MoneyFormat) & Chr(13)
                        Code(CategoryId, 4) = Code(CategoryId, 4) & Format(PDBNull(RS("Extended"), 0), MoneyFormat) & Chr(13)
                        Code(CategoryId, 7) = Code(CategoryId, 7) + PDBNull(RS("Extended"), 0)
                    Else
                        CreditTotal = CreditTotal + Math.Round(PDBNull(RS("Extended"), 0), 2)
                        ItemCreditArray = ItemCreditArray & PDBNull(RS("Item"), "") & Chr(13)
                        ItemsCreditsArray = ItemsCreditsArray &
                            Format(PDBNull(RS("Extended"), 0), MoneyFormat) & Chr(13)
                    End If
                Loop
            End If
            Dim str = ""
            ' Each list loses its final carriage return. Math.Max keeps the length given to Left
            ' at 0 when nothing was added.
            ItemCreditArray = Left(ItemCreditArray, Math.Max(Len(ItemCreditArray) - 1, 0))
            ItemsCreditsArray = Left(ItemsCreditsArray, Math.Max(Len(ItemsCreditsArray) - 1, 0))
            Lines = 1
            ' A SET fragment is built for all 16 categories, including empty ones, so every column
            ' from Category1Items to Category16Total is overwritten on each run. Single quotes are
            ' doubled so that values containing ' stay inside the SQL literals.
            Do
                Code(Lines, 1) = Left(Code(Lines, 1), Math.Max(Len(Code(Lines, 1)) - 1, 0))
                Code(Lines, 2) = Left(Code(Lines, 2), Math.Max(Len(Code(Lines, 2)) - 1, 0))
                Code(Lines, 3) = Left(Code(Lines, 3), Math.Max(Len(Code(Lines, 3)) - 1, 0))
                Code(Lines, 4) = Left(Code(Lines, 4), Math.Max(Len(Code(Lines, 4)) - 1, 0))
                str = str & "Category" & Lines & "Items='" & Replace(Code(Lines, 1), "'", "''") & "',"
                str = str & "Category" & Lines & "Quantities='" & Replace(Code(Lines, 2), "'", "''") & "',"
                str = str & "Category" & Lines & "Unit='" & Replace(Code(Lines, 3), "'", "''") & "',"
                str = str & "Category" & Lines & "Extended='" & Replace(Code(Lines, 4), "'", "''") & "',"
                str = str & "Category" & Lines & "Total='" & Replace(Code(Lines, 7), "'", "''") & "',"
                Lines = Lines + 1
            Loop Until Lines > 16

            str = str & "Credits='" & Replace(ItemCreditArray, "'", "''") & "',"
            str = str & "CreditUnit='" & Replace(ItemsCreditsArray, "'", "''") & "',"
            ' The two totals are passed as parameters rather than written into the SQL text.
            str = str & "ItemTotal=@ItemTotal,CreditTotal=@CreditTotal "

            cSQLString = "UPDATE tblcontracts SET " & str & " WHERE id=" & Id

            AdoCmd1 = New SqlCommand(cSQLString, AdoNet)
            AdoCmd1.Parameters.AddWithValue("@ItemTotal", ItemTotal)
            AdoCmd1.Parameters.AddWithValue("@CreditTotal", CreditTotal)
            AdoCmd1.ExecuteNonQuery()
        End If
    End Sub

    Sub ParseServices(Id As Long)
        Dim cSQLString As String = ""
        Dim Services As String = ""
        Dim AdoCmd1 As SqlCommand
        If GetConn() Then
            ' Only events that begin after the moment one day before now are selected, in order of
            ' date and then time.
            cSQLString = "SELECT * FROM tblCalendar WHERE deleted = 0 AND keyid =" & Id & " AND begindate > dateadd(day,-1, getdate()) ORDER BY BeginDate ASC, BeginTime ASC "
            Dim sqlCmd As New SqlCommand(cSQLString, AdoNet)
            Dim RS As SqlDataReader = sqlCmd.ExecuteReader
            Dim BD As DateTime
            Dim BT As DateTime
            Dim ET As DateTime
            Dim Type As String
            Dim Loc As String

            ' Each event adds one line: the date in DateFormat, the start and end times in
            ' TimeFormat, then the type and location. Trim means a missing type or location adds
            ' no extra space, e.g. "9:00 AM - 10:30 AM Visit Office" after the date.
            Do While RS.Read
                BD = PDBNull(RS("BeginDate"), Nothing)
                BT = PDBNull(RS("BeginTime"), Nothing)
                ET = PDBNull(RS("EndTime"), Nothing)

                Type = PDBNull(RS("EventType"), "")
                Loc = PDBNull(RS("Location"), "")
                Services = Services & Format(BD, DateFormat) & " " & Format(BT, TimeFormat) & " - " &
                    Format(ET, TimeFormat) & " " & Trim(Type & " " & Loc) & " " & vbCrLf
            Loop
            ' ClientServices is replaced rather than appended to. It holds only the current list,
            ' or an empty string when no events qualify.
            cSQLString = "UPDATE tblClients SET ClientServices = @Services WHERE id=" & Id
            AdoCmd1 = New SqlCommand(cSQLString, AdoNet)
            AdoCmd1.Parameters.AddWithValue("@Services", Services)
            AdoCmd1.ExecuteNonQuery()
        End If
    End Sub

    Public Sub ParseAllContract(Id As Long)
        Dim sqlCmd As SqlCommand
        Dim cSQLString As String
        Dim RS As SqlDataReader
        ' Reparses every non-deleted contract in id order. It does not call GetConn, so AdoNet
        ' must already be open.
        cSQLString = "Select id  from tblcontracts where deleted = 0 ORDER BY id ASC "
        sqlCmd = New SqlCommand(cSQLString, AdoNet)
        RS = sqlCmd.ExecuteReader
        If RS.HasRows Then
            Do While RS.Read
                ParseContract(PDBNull(RS("id"), ""))
            Loop
        End If
    End Sub

    Public Sub SetReceivedDate()
        Dim sqlCmd As SqlCommand
        Dim cSQLString As String
        Dim RS As SqlDataReader
        Dim ClientReceived As Object
        If GetConn() Then
            cSQLString = "Select id, Clientreceived, receiveddate  from tblclients ORDER BY id ASC "
            sqlCmd = New SqlCommand(cSQLString, AdoNet)
            RS = sqlCmd.ExecuteReader
            If RS.HasRows Then
                Do While RS.Read
                    ' Clientreceived is written only for clients whose receivedDate holds a date.
                    ' Rows with null or non-date values are left unchanged.
                    ClientReceived = PDBNull(RS("receivedDate"), "")
                    If IsDate(ClientReceived) Then
                        ' ToString formats the date with the current culture, so the stored text
                        ' follows the machine's date settings.
                        Dim str = RS("receivedDate").ToString
                        cSQLString = "Update tblclients set Clientreceived = @Received where id = " & RS("id")
                        Dim AdoCmd1 As SqlCommand
                        AdoCmd1 = New SqlCommand(cSQLString, AdoNet)
                        AdoCmd1.Parameters.AddWithValue("@Received", str)
                        AdoCmd1.ExecuteNonQuery()
                    End If

                Loop
            End If
        End If
    End Sub
End Module
