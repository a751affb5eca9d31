''' <summary>
''' Shows a bubble-crushing board kept by BubbleCrusher and draws it into a back-buffer bitmap,
''' which Paint copies to the screen. Resize rebuilds that bitmap and recomputes a square cell size
''' and a centring offset. Mouse clicks are turned from pixels into grid cells and handed to Crush;
''' when it returns False the clicked group becomes the highlight, otherwise the highlight is
''' cleared and the end of the game is checked. NewGame relies on SetUpDrawSize running first,
''' because the board constructor takes the current cell size. The game-type and skin menus are
''' built once on Load.
''' </summary>
Public Class frmBubble
    Private BackBuffer As Bitmap
    Private BackBufferGraphics As Graphics

    Private BubbleClass As BubbleCrusher
    ''' <summary>
    ''' ButtonSize is the square cell side in pixels; PositionFix is the pixel offset of the grid's
    ''' top-left corner that centres it in the client area.
    ''' </summary>
    Private ButtonSize, PositionFix As Size 'in pixels
    ''' <summary>
    ''' Cells of the highlighted group; the first entry also gets the score preview, and fewer than
    ''' two entries draw no highlight.
    ''' </summary>
    Private HighlightList As New List(Of Point)
    ''' <summary>
    ''' Grid size in cells, 10 columns by 12 rows, used both for layout and as the board size.
    ''' </summary>
    Private ButtonPattern As New Size(10, 12)

    ''' <summary>
    ''' One item per game type, indexed by the enum's numeric value, with Continuous as the upper
    ''' bound.
    ''' </summary>
    Private NewGameMenus(BubbleCrusher.GameType.Continuous) As MenuItem
    Private SelectSkinMenus() As MenuItem

    ''' <summary>
    ''' Position of the chosen skin item, passed to each new board.
    ''' </summary>
    Private CurrentSkin As Byte

    Private Sub frmBubble_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' The menus do not exist yet, so NewGame skips its check-mark update here and the
        ' SuperShift item is checked in the loop below.
        NewGame(BubbleCrusher.GameType.SuperShift)
        Me.Text = longname + " - " + version

        For games As BubbleCrusher.GameType = BubbleCrusher.GameType.SuperShift To BubbleCrusher.GameType.Continuous
            NewGameMenus(games) = New MenuItem
            NewGameMenus(games).Text = games.ToString
            If games = BubbleCrusher.GameType.SuperShift Then NewGameMenus(games).Checked = True
            AddHandler NewGameMenus(games).Click, AddressOf NewGame_Click
            mniNewGame.MenuItems.Add(NewGameMenus(games))
        Next

        Dim CurrentSkinIndex As Integer = 0
        ' Sized from the skin list of the board that NewGame has just created.
        ReDim SelectSkinMenus(BubbleClass.AvailableSkins.Count - 1)
        For Each Skin In BubbleClass.AvailableSkins
            SelectSkinMenus(CurrentSkinIndex) = New MenuItem
            SelectSkinMenus(CurrentSkinIndex).Text = Skin
            AddHandler SelectSkinMenus(CurrentSkinIndex).Click, AddressOf SelectSkin_Click
            mniSkin.MenuItems.Add(SelectSkinMenus(CurrentSkinIndex))
            CurrentSkinIndex += 1
        Next
    End Sub

    Private Sub NewGame_Click(sender As MenuItem, e As EventArgs)
        ' Item text is the enum name, so parsing it back, ignoring case, recovers the game type.
        NewGame(CByte([Enum].Parse(GetType(BubbleCrusher.GameType), sender.Text, True)))
    End Sub

    Private Sub SelectSkin_Click(sender As MenuItem, e As EventArgs)
        ' Menu items were added in the same order as AvailableSkins, so the item's position is the
        ' skin index.
        CurrentSkin = Array.IndexOf(Of MenuItem)(SelectSkinMenus, sender)
        BubbleClass.SetUpColors(CurrentSkin)
    End Sub

    Private Sub frmBubble_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Dim CurrentButton As Point
        ' Clicks left of or above the grid are ignored; the check below drops clicks right of or
        ' below it.
        If e.X >= PositionFix.Width And e.Y >= PositionFix.Height Then
            ' Int floors the quotient, e.g. with cell 40 and offset (0, 60) a click at (85, 130)
            ' maps to cell (2, 1).
            CurrentButton.X = Int((e.X - PositionFix.Width) / ButtonSize.Width)
            CurrentButton.Y = Int((e.Y - PositionFix.Height) / ButtonSize.Height)
            If CurrentButton.X < BubbleClass.FieldSize.Width And CurrentButton.Y < BubbleClass.FieldSize.Height Then
                ' Zero marks an empty cell, which cannot be clicked.
                If BubbleClass.Matrix(CurrentButton.X, CurrentButton.Y) <> 0 Then
                    If BubbleClass.Crush(CurrentButton, HighlightList) = False Then
                        HighlightList = BubbleClass.GetHighlight(CurrentButton)
                        Draw()
                    Else
                        HighlightList.Clear()
                        If BubbleClass.CheckGameDone Then
                            MsgBox("Game finished!" & vbNewLine & _
                                   "Score: " & BubbleClass.GetScore)
                            ' Restarts with the type of the game that just ended.
                            NewGame(BubbleClass.LastGame)
                        End If
                    End If
                    Draw()
                End If
            End If
        End If
    End Sub

    Private Sub frmBubble_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        e.Graphics.DrawImage(BackBuffer, 0, 0)
    End Sub

    Private Sub frmBubble_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize
        ' A minimised form has no client area to draw, and the board is rebuilt when it is restored.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        ' The bitmap is rebuilt at client size, and Paint copies it at the origin. The old one is
        ' released first.
        If BackBuffer IsNot Nothing Then
            BackBufferGraphics.Dispose()
            BackBuffer.Dispose()
        End If
        BackBuffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
        BackBufferGraphics = Graphics.FromImage(BackBuffer)
        ' Resize can fire before Load creates a board, so only the buffer is built then.
        If BubbleClass Is Nothing Then Exit Sub

        SetUpDrawSize()
        ' Cell images are rebuilt to match the new cell size.
        BubbleClass.SetUpColors(ButtonSize)
        Draw()
    End Sub

    Private Sub SetUpDrawSize()
        Dim LowestSide() As Integer
        ReDim LowestSide(1)

        LowestSide(0) = Int(Me.ClientSize.Width / ButtonPattern.Width)
        LowestSide(1) = Int(Me.ClientSize.Height / ButtonPattern.Height)

        ' Takes the smaller of pixels-per-column and pixels-per-row so the grid fits both ways
        ' with square cells, e.g. client 400x600 gives 40 against 50, so 40.
        If LowestSide(0) > LowestSide(1) Then
            ButtonSize.Width = LowestSide(1)
            ButtonSize.Height = ButtonSize.Width
        Else
            ButtonSize.Width = LowestSide(0)
            ButtonSize.Height = ButtonSize.Width
        End If

        ' Centres the grid; for client 400x600 and side 40 this gives offsets 0 and 300 - 240 =
        ' 60.
        PositionFix.Width = Me.ClientSize.Width / 2 - ButtonSize.Width * ButtonPattern.Width / 2
        PositionFix.Height = Me.ClientSize.Height / 2 - ButtonSize.Height * ButtonPattern.Height / 2

    End Sub

    Private Sub Draw()
        With BackBufferGraphics
            .Clear(Color.White)
            For x As Integer = 0 To BubbleClass.Matrix.GetLength(0) - 1
                For y As Integer = 0 To BubbleClass.Matrix.GetLength(1) - 1
                    ' Empty cells are left as the white background.
                    If BubbleClass.Matrix(x, y) <> 0 Then
                        .DrawImage(BubbleClass.GetButtonImage(BubbleClass.Matrix(x, y)), PositionFix.Width + (x * ButtonSize.Width), PositionFix.Height + (y * ButtonSize.Height))
                    End If
                Next
            Next

            If HighlightList.Count > 1 Then
                ' Grey disc on the first highlighted cell, behind the score text.
                .FillEllipse(Brushes.LightGray, PositionFix.Width + (HighlightList(0).X * ButtonSize.Width), PositionFix.Height + (HighlightList(0).Y * ButtonSize.Height), ButtonSize.Width, ButtonSize.Height)

                Dim WhitePen As New Pen(Color.White, 4), BlackPen As New Pen(Color.Black, 2)
                For Each Highlight In HighlightList
                    ' A 4-pixel white ring under a 2-pixel black ring keeps the outline visible on
                    ' any cell colour.
                    .DrawEllipse(WhitePen, PositionFix.Width + (Highlight.X * ButtonSize.Width), PositionFix.Height + (Highlight.Y * ButtonSize.Height), ButtonSize.Width, ButtonSize.Height)
                    .DrawEllipse(BlackPen, PositionFix.Width + (Highlight.X * ButtonSize.Width), PositionFix.Height + (Highlight.Y * ButtonSize.Height), ButtonSize.Width, ButtonSize.Height)
                Next
                WhitePen.Dispose()
                BlackPen.Dispose()

                ' Measured at the current font to get the scale factor, e.g. a 40-pixel cell and
                ' text 18 by 12 give min(36/18, 36/12) = 2, so the font size is doubled.
                Dim MessageSize As SizeF = .MeasureString(BubbleClass.GetCrushScore(HighlightList.Count), Me.Font)
                ' Scales the font so the score fits the button with a 4-pixel margin. It is
                ' measured again afterwards to centre the text. The font it replaces is released
                ' unless it is the shared default font.
                Dim OldFont As Font = Me.Font
                Me.Font = New Font(Me.Font.Name, Me.Font.Size * Math.Min((ButtonSize.Width - 4) / MessageSize.Width, (ButtonSize.Height - 4) / MessageSize.Height), Me.Font.Style)
                If OldFont IsNot Control.DefaultFont Then OldFont.Dispose()
                MessageSize = .MeasureString(BubbleClass.GetCrushScore(HighlightList.Count), Me.Font)
                ' Centres the score in the first highlighted cell using the re-measured size.
                .DrawString(BubbleClass.GetCrushScore(HighlightList.Count), Me.Font, Brushes.Black, PositionFix.Width + (HighlightList(0).X * ButtonSize.Width) + ButtonSize.Width / 2 - MessageSize.Width / 2, _
                                                                                                                  PositionFix.Height + (HighlightList(0).Y * ButtonSize.Height) + ButtonSize.Height / 2 - MessageSize.Height / 2)
            End If
        End With
        ' Refresh makes Paint copy the finished buffer to the screen.
        Me.Refresh()
    End Sub

    Private Sub NewGame(ByVal Game As BubbleCrusher.GameType)
        HighlightList.Clear()
        BubbleClass = Nothing
        ' Must come before the constructor below, which takes ButtonSize.
        SetUpDrawSize()
        Dim Done As Boolean = False

        ' Skipped on the call from Load, when the menus are not built yet.
        If NewGameMenus(0) IsNot Nothing Then
            For NewGameCount As Integer = 0 To NewGameMenus.Count - 1
                NewGameMenus(NewGameCount).Checked = False
            Next
            NewGameMenus(Game).Checked = True
        End If

        ' Boards are regenerated until one is not already finished at the start.
        While Not Done
            BubbleClass = New BubbleCrusher(Game, 5, ButtonPattern, ButtonSize, CurrentSkin)
            Done = Not BubbleClass.CheckGameDone
        End While

        ' The board can ask for a repaint through its Redraw event.
        AddHandler BubbleClass.Redraw, AddressOf Draw
        Draw()
        Me.Refresh()
    End Sub

    Private Sub mniUpdateCheck_Click(sender As Object, e As System.EventArgs) Handles mniUpdateCheck.Click
        Dim updateCheck As New SciLors_UpdateCheck.SciLorsUpdateCheck
        ' Shows whatever text the version check returns.
        MsgBox(updateCheck.checkVersion(myProgram.name, longname, version), , "Update Check")
    End Sub

    Private Sub mniWebsite_Click(sender As Object, e As System.EventArgs) Handles mniWebsite.Click
        Dim sInfo As New ProcessStartInfo
        ' Shell execute hands the URL to the system's default browser. Mono's shell execute fails on
        ' a URL, so on Unix xdg-open, which opens the desktop's default browser, gets it itself.
        sInfo.UseShellExecute = True
        'url pointing to the website
        sInfo.FileName = "http://www.belbeno.example"
        ' xdg-open takes the URL as its argument instead of a file name.
        If Environment.OSVersion.Platform = PlatformID.Unix Then sInfo = New ProcessStartInfo("xdg-open", sInfo.FileName)
        System.Diagnostics.Process.Start(sInfo)
    End Sub

    Private Sub mniExit_Click(sender As Object, e As System.EventArgs) Handles mniExit.Click
        Me.Close()
    End Sub

End Class
