''' <summary>
''' Runs the real Game for one frame, as Sub main starts it, then drives its private parts.
''' </summary>
Public Class GameTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own Game,
    ''' disposed in Dispose.
    ''' </summary>
    Private ReadOnly theGame As New Game()

    Public Sub New()
        ' One frame initializes the game, loads its content and draws, so the textures, positions
        ' and back buffer read below already hold values.
        theGame.RunOneFrame()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        theGame.Dispose()
    End Sub

    Private Function Field(ByVal name As String) As FieldInfo
        Return GetType(Game).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    Private Function CallPrivate(ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return GetType(Game).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(theGame, args)
    End Function

    <Fact>
    Public Sub StartDrawsBackgroundAndBlueBall()
        Dim width As Integer = theGame.GraphicsDevice.Viewport.Width
        Dim height As Integer = theGame.GraphicsDevice.Viewport.Height
        ' GetBackBufferData needs an array sized to the whole viewport, width times height.
        Dim pixels(width * height - 1) As Color
        theGame.GraphicsDevice.GetBackBufferData(pixels)

        Dim background As New Color(34, 100, 34)
        ' These are the row-major indexes of the top-left, top-right, bottom-left and bottom-right
        ' pixels.
        For Each corner In {0, width - 1, (height - 1) * width, width * height - 1}
            Assert.Equal(background, pixels(corner))
        Next
        Dim pos As Vector2 = Field("spritePos").GetValue(theGame)
        ' Offset 32,32 from the sprite position is the centre of the 64 by 64 texture; with pos
        ' (10, 20) and width 800 the index is 42 + 52 * 800 = 41642.
        Assert.Equal(Color.Blue, pixels(CInt(pos.X) + 32 + (CInt(pos.Y) + 32) * width))
    End Sub

    ''' <summary>
    ''' Each row puts the ball past one edge, moving outward, and expects it snapped to that edge
    ''' with that speed component negated.
    ''' </summary>
    <Theory>
    <InlineData(740, 200, 100, 50, 736, 200, -100, 50)>
    <InlineData(-5, 200, -100, 50, 0, 200, 100, 50)>
    <InlineData(300, 420, 100, 50, 300, 416, 100, -50)>
    <InlineData(300, -3, 100, -50, 300, 0, 100, 50)>
    Public Sub BallPastAnEdgeIsSnappedBackAndBounces(ByVal x As Single, ByVal y As Single, ByVal speedX As Single, ByVal speedY As Single,
                                                     ByVal expectedX As Single, ByVal expectedY As Single, ByVal expectedSpeedX As Single, ByVal expectedSpeedY As Single)
        ' The empty suffix selects the blue ball's fields and method, "2" the red ball's, so both
        ' must pass every row.
        For Each ball In {"", "2"}
            Field("spritePos" & ball).SetValue(theGame, New Vector2(x, y))
            Field("spriteSpeed" & ball).SetValue(theGame, New Vector2(speedX, speedY))

            ' A new GameTime carries zero elapsed time.
            CallPrivate("UpdateSprite" & ball, New GameTime())

            Assert.Equal(New Vector2(expectedX, expectedY), Field("spritePos" & ball).GetValue(theGame))
            Assert.Equal(New Vector2(expectedSpeedX, expectedSpeedY), Field("spriteSpeed" & ball).GetValue(theGame))
        Next
    End Sub

    <Theory>
    <InlineData(32, 0, True)>
    <InlineData(46, 46, False)>
    <InlineData(100, 0, False)>
    Public Sub IntersectPixelsSeesOnlyOpaqueOverlap(ByVal redX As Integer, ByVal redY As Integer, ByVal expected As Boolean)
        Dim blueData(64 * 64 - 1) As Color
        Field("mTexture1").GetValue(theGame).GetData(blueData)
        Dim redData(64 * 64 - 1) As Color
        Field("mTexture2").GetValue(theGame).GetData(redData)

        ' The blue box sits at the origin; red at (32, 0) overlaps both centres, at (46, 46) only
        ' the corners overlap, and at (100, 0) there is no overlap at all.
        Assert.Equal(expected, CallPrivate("IntersectPixels", New Rectangle(0, 0, 64, 64), blueData, New Rectangle(redX, redY, 64, 64), redData))
    End Sub

    <Fact>
    Public Sub BothBallsMoveFromTheStart()
        Dim blueStart As Vector2 = Field("spritePos").GetValue(theGame)
        Dim redStart As Vector2 = Field("spritePos2").GetValue(theGame)

        ' A second frame must move each ball away from where the first frame left it.
        theGame.RunOneFrame()

        Assert.NotEqual(blueStart, Field("spritePos").GetValue(theGame))
        Assert.NotEqual(redStart, Field("spritePos2").GetValue(theGame))
    End Sub
End Class
