''' <summary>
''' Runs the real Game for one frame, as Sub main starts it, then drives its private parts.
''' </summary>
Public Class GameTests
    Implements IDisposable

    Private ReadOnly theGame As New Game()

    Public Sub New()
        theGame.RunOneFrame()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        theGame.Dispose()
    End Sub

    Private Function Field(ByVal name As String) As FieldInfo
        Return GetType(Game).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    <Fact>
    Public Sub StartDrawsBackgroundAndBlueBall()
        Dim width As Integer = theGame.GraphicsDevice.Viewport.Width
        Dim height As Integer = theGame.GraphicsDevice.Viewport.Height
        Dim pixels(width * height - 1) As Color
        theGame.GraphicsDevice.GetBackBufferData(pixels)

        Dim background As New Color(34, 100, 34)
        For Each corner In {0, width - 1, (height - 1) * width, width * height - 1}
            Assert.Equal(background, pixels(corner))
        Next
        Dim pos As Vector2 = Field("spritePos").GetValue(theGame)
        Assert.Equal(Color.Blue, pixels(CInt(pos.X) + 32 + (CInt(pos.Y) + 32) * width))
    End Sub
End Class
