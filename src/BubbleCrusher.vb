''' <summary>
''' Runs a bubble-crushing puzzle on a grid of bytes, where 0 is an empty cell and 1 to the color
''' count is a bubble color, and builds one image per color for drawing. The constructor validates
''' its input, resolves the application folder, builds the images and then fills every cell at
''' random. A caller passes a cell to GetHighlight to get its connected group of equal cells, then
''' passes that group to Crush. Crush clears the group, compacts the grid with the steps chosen by
''' the game type, raises Redraw between steps, and adds to the score. CheckGameDone reports when no
''' crushable pair is left.
''' </summary>
Public Class BubbleCrusher
    ''' <summary>
    ''' MaxGame passes the constructor's IsDefined check, but Crush has no branch for it, so a crush
    ''' in that mode only clears the cells and scores them.
    ''' </summary>
    Public Enum GameType As Byte
        SuperShift = 0
        Shift = 1
        Continuous = 2
        Standard = 3
        MaxGame = 4
    End Enum
    ''' <summary>
    ''' Indexed (column, row). Row 0 is the top, because FallDown moves bubbles toward row Height-1.
    ''' </summary>
    Private GameMatrix(,) As Byte
    Private HighlightMatrix(,) As Byte
    Private myGame As GameType
    Private myColorCount As Byte
    ''' <summary>
    ''' Parallel to myColorsFiles. Color index i serves cell value i+1, and the eight entries set
    ''' the upper limit for ColorCount.
    ''' </summary>
    Private myColors() As Color = New Color() {Color.Red, Color.Blue, Color.Green, Color.Gold, Color.Violet, Color.Orange, Color.Black, Color.Silver}
    Private myColorsFiles() As String = New String() {"Red", "Blue", "Green", "Yellow", "Violet", "Orange", "Dark", "Gray"}
    ''' <summary>
    ''' Indexed by CurrentSkin; each name is used as both the folder and the file prefix.
    ''' </summary>
    Private myAvailableSkins() As String = New String() {"Bubble", "SmileyBubble", "Atom", "Schlapa.Net Sun"}
    Private CurrentSkin As Byte = 0
    Private myButtonImage As Bitmap()
    Private myFieldSize As Size
    Private myBubbleSize As Size
    Private myReady As Boolean = False
    Private myScore As Integer
    ''' <summary>
    ''' Shared scratch object that SetUpColors creates and disposes once per image.
    ''' </summary>
    Dim tempGraphics As Graphics
    Private RandomNumber As New Random

    Public Event Redraw()

    Public ReadOnly Property AvailableSkins As String()
        Get
            AvailableSkins = myAvailableSkins
        End Get
    End Property 'AvailableSkins
    ''' <summary>
    ''' Returns the game's own array, so any change the caller makes to it changes the live grid.
    ''' </summary>
    Public ReadOnly Property Matrix As Byte(,)
        Get
            Matrix = GameMatrix
        End Get
    End Property 'Matrix
    Public ReadOnly Property FieldSize As Size
        Get
            FieldSize = myFieldSize
        End Get
    End Property
    Public ReadOnly Property BubbleSize As Size
        Get
            BubbleSize = myBubbleSize
        End Get
    End Property
    Public ReadOnly Property LastGame As GameType
        Get
            LastGame = myGame
        End Get
    End Property
    Public ReadOnly Property isReady As Boolean
        Get
            isReady = myReady
        End Get
    End Property

    ''' <summary>
    ''' Gives n*(n-1) points. For example, 2 bubbles give 2 points and 5 bubbles give 20, so larger
    ''' groups pay more than the sum of smaller ones.
    ''' </summary>
    Public Function GetCrushScore(ByVal BubbleCount As Integer) As Integer
        Return BubbleCount * (BubbleCount - 1)
    End Function

    ''' <summary>
    ''' Skin must be a valid index into myAvailableSkins (0 to 3), because SetUpColors indexes that
    ''' array with it. The images are built before the field is filled, and isReady turns true only
    ''' after both steps.
    ''' </summary>
    Public Sub New(ByVal Game As GameType, ByVal ColorCount As Byte, ByVal FieldSize As Size, ByVal BubbleSize As Size, ByVal Skin As Byte)
        If ColorCount = 0 Then
            Throw New Exception("ColorCount must be greater than zero!")
        End If 'ColorCount = 0
        If Not [Enum].IsDefined(GetType(GameType), Game) Then
            Throw New Exception("The game you specified does not exist!")
        End If 'Not  [Enum].IsDefined(GetType(GameType), Game)
        If FieldSize.Width = 0 Then
            Throw New Exception("FieldSize.Width must not be zero")
        End If 'FieldSize.Width = 0
        If FieldSize.Height = 0 Then
            Throw New Exception("FieldSize.Height must not be zero")
        End If 'FieldSize.Height = 0
        If ColorCount > myColors.Count Then
            Throw New Exception("More than " & myColors.Count & " different Colored buttons are not allowed!")
        End If 'ColorCount > myColors.Count
        myGame = Game
        myColorCount = ColorCount
        myFieldSize = FieldSize : myBubbleSize = BubbleSize : CurrentSkin = Skin
        ' CodeBase is a file URI, so the directory still carries a "file:\" prefix (on Mono "file:"
        ' before the absolute path), which is removed here.
        Vars.AppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase)
        If Vars.AppPath.StartsWith("file:\") Then
            Vars.AppPath = Vars.AppPath.Substring("file:\".Length)
        ElseIf Vars.AppPath.StartsWith("file:") Then
            Vars.AppPath = Vars.AppPath.Substring("file:".Length)
        End If
        SetUpColors()
        SetUpGameField()
        myReady = True
    End Sub

    Public Function GetScore() As Integer
        Return myScore
    End Function

    ''' <summary>
    ''' Returns a Boolean. A group of fewer than two cells, or one that lacks the clicked cell,
    ''' gives False and leaves the grid and score unchanged. Redraw is raised on the calling thread,
    ''' and the sleeps block that thread so each stage stays visible.
    ''' </summary>
    Public Function Crush(ByVal CrushStart As Point, ByVal CrushList As List(Of Point))
        If (CrushList.Count <= 1) Then
            Return False
        End If
        If Not CrushList.Contains(CrushStart) Then
            Return False
        End If
        Dim p As Point
        For Each p In CrushList
            GameMatrix(p.X, p.Y) = 0
        Next
        RaiseEvent Redraw()
        System.Threading.Thread.Sleep(100)

        ' SuperShift lets bubbles fall, then packs every row to the right on its own, so bubbles
        ' can change columns. It then refills the empty columns at the left and packs the rows
        ' again.
        If myGame = GameType.SuperShift Then

            FallDown()
            System.Threading.Thread.Sleep(150)
            RaiseEvent Redraw()

            GoRight()
            System.Threading.Thread.Sleep(150)

            If AddNew() Then

                RaiseEvent Redraw()
                System.Threading.Thread.Sleep(150)

                RaiseEvent Redraw()
                GoRight()

            End If

        ElseIf myGame = GameType.Shift Then

            ' Shift does the same falling and row packing as SuperShift but never adds new
            ' bubbles.
            FallDown()
            System.Threading.Thread.Sleep(150)
            RaiseEvent Redraw()

            GoRight()
            System.Threading.Thread.Sleep(150)

        ElseIf myGame = GameType.Continuous Then

            ' Continuous closes only whole empty columns, refills the empty columns at the left,
            ' then closes and refills once more.
            FallDown()
            System.Threading.Thread.Sleep(150)
            RaiseEvent Redraw()

            GoRightOnEmpty()
            System.Threading.Thread.Sleep(150)
            RaiseEvent Redraw()
            If AddNew() Then

                RaiseEvent Redraw()
                System.Threading.Thread.Sleep(150)

                RaiseEvent Redraw()
                GoRightOnEmpty()
                AddNew()
                System.Threading.Thread.Sleep(150)

            End If
        ElseIf myGame = GameType.Standard Then
            ' Standard falls and closes empty columns, with no refill.
            FallDown()
            System.Threading.Thread.Sleep(150)
            RaiseEvent Redraw()
            GoRightOnEmpty()
            System.Threading.Thread.Sleep(150)
        End If
        RaiseEvent Redraw()
        ' The score uses the whole group size, counted after the animation stages.
        myScore += GetCrushScore(CrushList.Count)
        Return True
    End Function

    ''' <summary>
    ''' Works on each column from the bottom up. FirstEmpty marks the lowest free cell, and each
    ''' bubble found above it drops into it, after which the mark moves up one. For example, a
    ''' column reading top-down (C,0,B,0) ends as (0,0,C,B).
    ''' </summary>
    Private Sub FallDown()
        Dim i, j As Integer
        For i = 0 To myFieldSize.Width - 1
            Dim FirstEmpty As Point = Nothing
            For j = myFieldSize.Height - 1 To 0 Step -1
                If ((GameMatrix(i, j) = 0) And (FirstEmpty = Nothing)) Then
                    FirstEmpty = New Point(i, j)
                ElseIf ((GameMatrix(i, j) > 0) And (FirstEmpty <> Nothing)) Then
                    GameMatrix(FirstEmpty.X, FirstEmpty.Y) = GameMatrix(i, j)
                    GameMatrix(i, j) = 0
                    FirstEmpty.Y -= 1
                End If 'GameMatrix(i,j = 0) And FirstEmpty = nothing
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Uses the same compaction as FallDown, but along each row toward the last column. Each row is
    ''' packed independently, so a column's bubbles do not move together.
    ''' </summary>
    Private Sub GoRight()
        Dim i, j As Integer
        For i = 0 To myFieldSize.Height - 1
            Dim FirstEmpty As Point = Nothing
            For j = myFieldSize.Width - 1 To 0 Step -1
                If ((GameMatrix(j, i) = 0) And (FirstEmpty = Nothing)) Then
                    FirstEmpty = New Point(j, i)
                ElseIf ((GameMatrix(j, i) > 0) And (FirstEmpty <> Nothing)) Then
                    GameMatrix(FirstEmpty.X, FirstEmpty.Y) = GameMatrix(j, i)
                    GameMatrix(j, i) = 0
                    FirstEmpty.X -= 1
                End If 'GameMatrix(j,i = 0) And FirstEmpty = nothing
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' This runs after FallDown, so an empty bottom cell means the whole column is empty. Columns
    ''' are checked from left to right, starting after column 0. Each empty column is closed by
    ''' moving every column to its left one step right and clearing column 0, so a column moved
    ''' in is one already checked, and the empty columns gather at the left.
    ''' </summary>
    Private Sub GoRightOnEmpty()
        Dim i, j As Integer
        For i = 1 To myFieldSize.Width - 1
            If (GameMatrix(i, myFieldSize.Height - 1) = 0) Then
                For j = 0 To myFieldSize.Height - 1
                    Dim x As Integer = i
                    ' Copies every column from i-1 down to 0 one place right, overwriting column
                    ' i. For example, i=2 copies column 1 into 2 and column 0 into 1, and then
                    ' column 0 is cleared.
                    Do Until x < 1
                        GameMatrix(x, j) = GameMatrix(x - 1, j)
                        x -= 1
                    Loop
                    GameMatrix(0, j) = 0
                Next j
            End If 'GameMatrix(i, myFieldSize.Height - 1) = 0
        Next i
    End Sub

    ''' <summary>
    ''' Counts the empty columns from the left, stopping at the first column whose bottom cell holds
    ''' a bubble. It therefore depends on a step having packed the empty space to the left. It
    ''' returns True when it filled at least one column.
    ''' </summary>
    Private Function AddNew()
        Dim NewCount As Integer = 0
        Dim i, j, k As Integer
        For i = 0 To myFieldSize.Width - 1
            If GameMatrix(i, myFieldSize.Height - 1) > 0 Then
                Exit For
            End If 'GameMatrix(i,myFieldSize.Height - 1) > 0
            NewCount += 1
        Next i
        If NewCount > 0 Then
            For j = 0 To NewCount - 1
                ' The lower bound is evaluated once. Next(0, Height-1) returns 0 to Height-2, so
                ' each column gets between 2 and Height new bubbles. For example, with Height 10
                ' and a draw of 6, rows 9 down to 6 are filled.
                For k = myFieldSize.Height - 1 To RandomNumber.Next(0, myFieldSize.Height - 1) Step -1
                    ' Next's upper limit is exclusive, so values run from 1 to myColorCount.
                    GameMatrix(j, k) = RandomNumber.Next(1, myColorCount + 1)
                Next k
            Next j
            Return True
        Else
            Return False
        End If 'NewCount > 0
    End Function

    ''' <summary>
    ''' Checking only the cell below and the cell to the right covers every adjacent pair, because
    ''' each pair is reached from its top or left member. Empty cells never count as a match.
    ''' </summary>
    Public Function CheckGameDone() As Boolean
        Dim x, y As Integer, CurField As Byte
        For x = 0 To myFieldSize.Width - 1
            For y = 0 To myFieldSize.Height - 1
                CurField = GameMatrix(x, y)
                If CurField > 0 Then
                    If (y + 1 < myFieldSize.Height) Then
                        If GameMatrix(x, y + 1) = CurField Then
                            Return False
                        End If 'GameMatrix(x, y + 1) = CurField
                    End If 'y+1 < myFieldSize.Height
                    If (x + 1 < myFieldSize.Width) Then
                        If GameMatrix(x + 1, y) = CurField Then
                            Return False
                        End If 'GameMatrix(x+1,y)=CurField
                    End If 'x+1 < myFieldSize.Width
                End If 'CurField > 0
            Next y
        Next x
        Return True
    End Function

    ''' <summary>
    ''' The value must be at least 1; a value of 0 would index -1.
    ''' </summary>
    Public Function GetButtonImage(ByVal FieldValue As Byte) As Bitmap
        Return myButtonImage(FieldValue - 1)
    End Function

    ''' <summary>
    ''' Performs a breadth-first flood fill. The list serves as both the queue, walked by i while it
    ''' grows, and the visited set. The result always contains Position, so a count of 1 means a
    ''' lone cell, which Crush rejects. An empty start cell collects its connected empty cells.
    ''' </summary>
    Public Function GetHighlight(ByVal Position As Point) As List(Of Point)
        Dim currField As Byte = GameMatrix(Position.X, Position.Y), i As Integer
        Dim HighlightList As List(Of Point) = New List(Of Point)
        HighlightList.Add(Position)
        i = 0
        Do While i < HighlightList.Count
            With HighlightList(i)
                If (.Y - 1 >= 0) Then
                    ' Contains is a linear search, so a large group costs time roughly quadratic
                    ' in its size.
                    If ((GameMatrix(.X, .Y - 1) = currField) And (Not HighlightList.Contains(New Point(.X, .Y - 1)))) Then
                        HighlightList.Add(New Point(.X, .Y - 1))
                    End If 'GameMatrix(.X, .Y-1) = currField
                End If '.Y-1 >= 0
                If (.Y + 1 < myFieldSize.Height) Then
                    If ((GameMatrix(.X, .Y + 1) = currField) And (Not HighlightList.Contains(New Point(.X, .Y + 1)))) Then
                        HighlightList.Add(New Point(.X, .Y + 1))
                    End If 'GameMatrix(.X, .Y+1) = currField
                End If '.Y +1 < myFieldSize.Height
                If (.X - 1 >= 0) Then
                    If ((GameMatrix(.X - 1, .Y) = currField) And (Not HighlightList.Contains(New Point(.X - 1, .Y)))) Then
                        HighlightList.Add(New Point(.X - 1, .Y))
                    End If 'GameMatrix(.X-1, .Y) = currField
                End If '.X -1 >= 0
                If (.X + 1 < myFieldSize.Width) Then
                    If ((GameMatrix(.X + 1, .Y) = currField) And (Not HighlightList.Contains(New Point(.X + 1, .Y)))) Then
                        HighlightList.Add(New Point(.X + 1, .Y))
                    End If 'GameMatrix(.X +1, .Y) = currField
                End If '.X +1 < myFieldSize.Width
            End With 'HighlightList(i)
            i += 1
        Loop
        Return HighlightList
    End Function

    ''' <summary>
    ''' Each overload stores its setting, then rebuilds all images and raises Redraw.
    ''' </summary>
    Public Sub SetUpColors(ByVal newBubbleSize As Size)
        myBubbleSize = newBubbleSize
        SetUpColors()
    End Sub

    Public Sub SetUpColors(ByVal SkinID As Byte)
        CurrentSkin = SkinID
        SetUpColors()
    End Sub

    Public Sub SetUpColors()
        Dim i As Integer = 0
        ' The images of the previous size or skin are released before they are replaced.
        If myButtonImage IsNot Nothing Then
            For Each OldImage As Bitmap In myButtonImage
                OldImage.Dispose()
            Next
        End If
        ' One image per color, at index cell value minus 1.
        ReDim myButtonImage(0 To myColorCount - 1)
        For i = 0 To myColorCount - 1
            ' For example, skin 2 and color 0 give "img/Atom/Atom-Red.jpg" under AppPath, with the
            ' system's separator.
            Dim imgFile As String = System.IO.Path.Combine("img", myAvailableSkins(CurrentSkin), myAvailableSkins(CurrentSkin) & "-" & myColorsFiles(i) & ".jpg")
            myButtonImage(i) = New Bitmap(Me.BubbleSize.Width, Me.BubbleSize.Height)
            tempGraphics = System.Drawing.Graphics.FromImage(myButtonImage(i))
            ' A skin file, when present, is scaled to fill the whole bubble. Otherwise the bubble
            ' is drawn as a plain ellipse inset by 2 pixels on a white background.
            If System.IO.File.Exists(System.IO.Path.Combine(Vars.AppPath, imgFile)) Then
                Dim b As New Bitmap(System.IO.Path.Combine(Vars.AppPath, imgFile))
                tempGraphics.DrawImage(b, New Rectangle(0, 0, BubbleSize.Width, BubbleSize.Height), New Rectangle(0, 0, b.Width, b.Height), GraphicsUnit.Pixel)
                ' Disposing the loaded image releases its file.
                b.Dispose()
            Else
                tempGraphics.Clear(Color.White)
                Dim ColorBrush As New SolidBrush(myColors(i))
                tempGraphics.FillEllipse(ColorBrush, 2, 2, BubbleSize.Width - 4, BubbleSize.Height - 4)
                ColorBrush.Dispose()
            End If
            tempGraphics.Dispose()
        Next
        RaiseEvent Redraw()
    End Sub

    Private Sub SetUpGameField()
        ReDim GameMatrix(0 To myFieldSize.Width - 1, 0 To myFieldSize.Height - 1)
        Dim x, y As Integer
        For x = 0 To GameMatrix.GetLength(0) - 1
            For y = 0 To GameMatrix.GetLength(1) - 1
                ' Every cell starts filled, with no empty cells.
                GameMatrix(x, y) = RandomNumber.Next(1, myColorCount + 1)
            Next y
        Next x
    End Sub

End Class
