''' <summary>
''' The game's rules on known boards. A board is written as its rows from the top: a digit for a
''' colour, "." for an empty cell, and in an expected board "?" for any colour.
''' </summary>
Public Class BubbleCrusherTests
    ' Crushing the five touching 1s leaves empty columns 1 and 2; the 1 at the top right touches
    ' the group only at a corner.
    Private Shared ReadOnly Start() As String = {"21131", "31112"}

    ''' <summary>
    ''' Builds a game with 5 colours, a field the size of the rows, 10 by 10 bubbles and skin 0,
    ''' then overwrites every cell. Val turns "." into 0, so an empty cell is stored as 0.
    ''' </summary>
    Private Shared Function Board(ByVal Game As BubbleCrusher.GameType, ByVal Rows() As String) As BubbleCrusher
        Dim Crusher As New BubbleCrusher(Game, 5, New Size(Rows(0).Length, Rows.Length), New Size(10, 10), 0)
        For y As Integer = 0 To Rows.Length - 1
            For x As Integer = 0 To Rows(y).Length - 1
                ' Matrix is indexed column first, then row from the top.
                Crusher.Matrix(x, y) = Val(Rows(y)(x))
            Next
        Next
        Return Crusher
    End Function

    Private Shared Sub AssertBoard(ByVal Expected() As String, ByVal Crusher As BubbleCrusher)
        Dim Rows(Expected.Length - 1) As String
        For y As Integer = 0 To Expected.Length - 1
            For x As Integer = 0 To Expected(y).Length - 1
                Dim Cell As Byte = Crusher.Matrix(x, y)
                ' A "?" in the expected board hides a filled cell's colour, but an empty cell
                ' still prints ".". So "?" never matches an empty cell.
                Rows(y) &= If(Cell = 0, ".", If(Expected(y)(x) = "?"c, "?", CStr(Cell)))
            Next
        Next
        ' Whole rows are compared, so a failure shows both boards.
        Assert.Equal(Expected, Rows)
    End Sub

    <Fact>
    Public Sub GetHighlightReturnsTheTouchingGroupOfOneColour()
        Dim Crusher = Board(BubbleCrusher.GameType.SuperShift, Start)
        ' From (1,0) the group is the five 1s. The 1 at (4,0) meets (3,1) only diagonally and is
        ' left out.
        Dim Group = Crusher.GetHighlight(New Point(1, 0))
        Dim Expected = {New Point(1, 0), New Point(2, 0), New Point(1, 1), New Point(2, 1), New Point(3, 1)}
        ' The order of the returned points is not fixed, so both sides are sorted before
        ' comparing.
        Assert.Equal(Expected.OrderBy(Function(p) p.ToString), Group.OrderBy(Function(p) p.ToString))
        ' A bubble with no same-coloured neighbour comes back alone.
        Assert.Equal({New Point(0, 0)}, Crusher.GetHighlight(New Point(0, 0)))
    End Sub

    <Fact>
    Public Sub CrushRefusesALoneBubbleAndAStartOutsideTheList()
        Dim Crusher = Board(BubbleCrusher.GameType.SuperShift, Start)
        Assert.False(Crusher.Crush(New Point(0, 0), Crusher.GetHighlight(New Point(0, 0))))
        ' Here the list is a valid group, but the start point (0,0) is not in it.
        Assert.False(Crusher.Crush(New Point(0, 0), Crusher.GetHighlight(New Point(1, 0))))
        AssertBoard(Start, Crusher)
        Assert.Equal(0, Crusher.GetScore)
    End Sub

    ' With two rows, every column that AddNew refills is filled to the top.
    <Theory>
    <InlineData(BubbleCrusher.GameType.SuperShift, ".??21", "??332")>
    <InlineData(BubbleCrusher.GameType.Shift, "...21", "..332")>
    <InlineData(BubbleCrusher.GameType.Continuous, "??2.1", "??332")>
    <InlineData(BubbleCrusher.GameType.Standard, "..2.1", "..332")>
    Public Sub CrushSettlesTheBoardByGameTypeAndScores(ByVal Game As BubbleCrusher.GameType, ByVal Top As String, ByVal Bottom As String)
        Dim Crusher = Board(Game, Start)
        ' (2,1) lies inside the group taken from (1,0), so the crush is accepted. The group has
        ' five bubbles and scores 20.
        Assert.True(Crusher.Crush(New Point(2, 1), Crusher.GetHighlight(New Point(1, 0))))
        ' The 3 above (3,1) drops into its place. Standard and Continuous move the columns right
        ' past the empty ones. Shift and SuperShift move each row's bubbles right. Only Continuous
        ' and SuperShift expect new bubbles where the "?" marks stand.
        AssertBoard({Top, Bottom}, Crusher)
        Assert.Equal(5 * 4, Crusher.GetScore)
    End Sub

    <Fact>
    Public Sub CheckGameDoneOnlyWhenNoTwoTouchingBubblesShareAColour()
        Assert.False(Board(BubbleCrusher.GameType.SuperShift, Start).CheckGameDone)
        ' An empty column separates the two 1s and the two 2s, so no move is left.
        Assert.True(Board(BubbleCrusher.GameType.SuperShift, {"1.1", "2.2"}).CheckGameDone)
        ' The 1s at (2,0) and (2,1) touch vertically, so a move remains.
        Assert.False(Board(BubbleCrusher.GameType.SuperShift, {"1.1", "2.1"}).CheckGameDone)
    End Sub

    <Fact>
    Public Sub ConstructorRefusesImpossibleGames()
        ' The games tried, in order, have no colours, no columns, no rows, an undefined game type
        ' and 9 colours.
        Dim Field As New Size(10, 12), Bubble As New Size(22, 22)
        Assert.Throws(Of Exception)(Function() New BubbleCrusher(BubbleCrusher.GameType.Shift, 0, Field, Bubble, 0))
        Assert.Throws(Of Exception)(Function() New BubbleCrusher(BubbleCrusher.GameType.Shift, 5, New Size(0, 12), Bubble, 0))
        Assert.Throws(Of Exception)(Function() New BubbleCrusher(BubbleCrusher.GameType.Shift, 5, New Size(10, 0), Bubble, 0))
        Assert.Throws(Of Exception)(Function() New BubbleCrusher(CType(9, BubbleCrusher.GameType), 5, Field, Bubble, 0))
        Assert.Throws(Of Exception)(Function() New BubbleCrusher(BubbleCrusher.GameType.Shift, 9, Field, Bubble, 0))
    End Sub

    <Fact>
    Public Sub SkinImagesComeFromTheirFilesElseAPlainCircle()
        ' Skin 2 is Atom, whose files are beside the program for the first five colours only.
        Dim Crusher As New BubbleCrusher(BubbleCrusher.GameType.SuperShift, 6, New Size(3, 3), New Size(20, 20), 2)
        Dim FromFile As Color = Crusher.GetButtonImage(1).GetPixel(0, 0)
        ' The image for colour 1 comes from its file, and its corner is mostly red.
        Assert.True(FromFile.R > 200 And FromFile.G < 60 And FromFile.B < 60, FromFile.ToString)
        ' Colour 6 has no file, so its image is drawn, and its corner pixel is white.
        Assert.Equal(Color.White.ToArgb, Crusher.GetButtonImage(6).GetPixel(0, 0).ToArgb)
    End Sub
End Class
