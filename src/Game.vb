Imports Microsoft.Xna.Framework
Imports Microsoft.Xna.Framework.Audio
Imports Microsoft.Xna.Framework.Content
Imports Microsoft.Xna.Framework.Graphics
Imports Microsoft.Xna.Framework.Input
Imports Microsoft.Xna.Framework.Media

''' <summary>
''' This is the main type for your game
''' </summary>
Public Class Game
    Inherits Microsoft.Xna.Framework.Game


    Private graphics As GraphicsDeviceManager
    Private spriteBatch As SpriteBatch
    Private mTexture1 As Texture2D
    Private mTexture2 As Texture2D
    Dim spritePos As Vector2
    Dim spritePos2 As Vector2
    Dim XSpeed As Single
    Dim YSpeed As Single
    Dim spriteSpeed As Vector2
    Dim spriteSpeed2 As Vector2
    Dim mysound As SoundEffect
    Dim backgroundTexture As Texture2D

    Public Sub New()
        graphics = New GraphicsDeviceManager(Me)
        Content.RootDirectory = "Content"
    End Sub

 

    Protected Overrides Sub Initialize()
        ' Both balls start at 100 px/s on the same diagonal, heading for each other.
        XSpeed = 100
        YSpeed = 100
        spriteSpeed = New Vector2(XSpeed, YSpeed)
        spriteSpeed2 = -spriteSpeed
        spritePos2 = New Vector2(400, 400)

        MyBase.Initialize()

    End Sub


    ''' <summary>
    ''' LoadContent will be called once per game and is the place to load
    ''' all of your content.
    ''' </summary>
    Protected Overrides Sub LoadContent()
        '' Create a new SpriteBatch, which can be used to draw textures.
        MyBase.LoadContent()
        spriteBatch = New SpriteBatch(GraphicsDevice)
        ' declaration de la balle 1
        mTexture1 = Content.Load(Of Texture2D)("bille_bleue1")
        ' declaration de la balle 2
        mTexture2 = Content.Load(Of Texture2D)("bille_rouge1")

        ' charge le son
        mysound = Content.Load(Of SoundEffect)("sleep")
        'creation background 

        backgroundTexture = Content.Load(Of Texture2D)("background")
    End Sub

    ''' <summary>
    ''' UnloadContent will be called once per game and is the place to unload
    ''' all content.
    ''' </summary>
    Protected Overrides Sub UnloadContent()
        MyBase.UnloadContent()
    End Sub

    ''' <summary>
    ''' Allows the game to run logic such as updating the world,
    ''' checking for collisions, gathering input, and playing audio.
    ''' </summary>
    ''' <param name="gameTime">Provides a snapshot of timing values.</param>
    Protected Overrides Sub Update(ByVal gameTime As GameTime)
        ' Allows the game to exit
        If GamePad.GetState(PlayerIndex.One).Buttons.Back = ButtonState.Pressed Then
            Me.Exit()
        End If


        ' Both balls are moved and clamped before the overlap test, so the test sees this frame's
        ' positions.
        UpdateSprite2(gameTime)
        UpdateSprite(gameTime)
        ' While the balls keep overlapping, the sound is started again on every frame.
        detect_collision()

        MyBase.Update(gameTime)

    End Sub

    ''' <summary>
    ''' This is called when the game should draw itself.
    ''' </summary>
    ''' <param name="gameTime">Provides a snapshot of timing values.</param>
    Protected Overrides Sub Draw(ByVal gameTime As GameTime)
        GraphicsDevice.Clear(Color.CornflowerBlue)

        ' commande Draw commencent ici

        'attention l'ordre des draws depend de la profondeur au lieu de l'ordre 

        spriteBatch.Begin(SpriteSortMode.BackToFront, BlendState.AlphaBlend)

        ' Draw the background.

        spriteBatch.Draw(backgroundTexture, New Rectangle(0, 0, GraphicsDevice.Viewport.Width, GraphicsDevice.Viewport.Height), Color.White)


        ' Draw the sprites.
        spriteBatch.Draw(mTexture1, spritePos, Color.White)
        spriteBatch.Draw(mTexture2, spritePos2, Color.White)

        spriteBatch.End()

        MyBase.Draw(gameTime)

    End Sub

    ''' <summary>
    ''' Pixel-level overlap test between the two balls, each texture placed at its position rounded
    ''' to whole pixels.
    ''' </summary>
    Private Sub detect_collision()
        '' rect 1 
        Dim rectangle1 As New Rectangle(CInt(spritePos.X), _
                                         CInt(spritePos.Y), _
                                         mTexture1.Width, _
                                         mTexture1.Height)
        'data 1

        Dim dataA(mTexture1.Height * mTexture1.Width - 1) As Color
        ' GetData copies every pixel row by row, so dataA must hold exactly width * height
        ' entries; this copy runs on every frame.
        mTexture1.GetData(dataA)
        '' rect 2 
        Dim rectangle2 As New Rectangle(CInt(spritePos2.X), _
                         CInt(spritePos2.Y), _
                         mTexture2.Width, _
                         mTexture2.Height)
        'data 2

        Dim dataB(mTexture2.Height * mTexture2.Width - 1) As Color
        mTexture2.GetData(dataB)

        ' teste l'collusion entre 2 objects
        If IntersectPixels(rectangle1, dataA, rectangle2, dataB) Then
            mysound.Play()
        End If
    End Sub

    Private Sub UpdateSprite(ByVal gameTime As GameTime)
        ' Move the sprite by speed, scaled by elapsed time.
        Dim LimitFinX As Integer = 0
        Dim LimitFinY As Integer = 0
        ' Speed is in pixels per second: at 100 px/s and a 1/60 s frame the ball moves about 1.67
        ' px.
        spritePos += spriteSpeed * CSng(gameTime.ElapsedGameTime.TotalSeconds)

        ' Largest top-left position that keeps the whole ball on screen: an 800 px wide viewport
        ' and a 64 px texture give 736.
        Dim MaxX As Integer = graphics.GraphicsDevice.Viewport.Width - mTexture1.Width
        Dim MaxY As Integer = graphics.GraphicsDevice.Viewport.Height - mTexture1.Height

        ' Check for bounce.
        If (spritePos.X > MaxX) Then
            spriteSpeed.X *= -1
            ' Snapping back onto the edge keeps the ball from staying outside and flipping its
            ' speed again next frame.
            spritePos.X = MaxX
            mysound.Play()
        ElseIf (spritePos.X < LimitFinX) Then
            spriteSpeed.X *= -1
            spritePos.X = LimitFinX
            mysound.Play()
        End If

        ' X and Y are checked separately, so a corner hit flips both axes and plays the sound
        ' twice.
        If (spritePos.Y > MaxY) Then
            spriteSpeed.Y *= -1
            spritePos.Y = MaxY
            mysound.Play()
        ElseIf (spritePos.Y < LimitFinY) Then
            spriteSpeed.Y *= -1
            spritePos.Y = LimitFinY
            mysound.Play()
        End If
    End Sub


    Private Sub UpdateSprite2(ByVal gameTime As GameTime)
        ' Move the sprite by speed, scaled by elapsed time.
        Dim LimitFinX As Integer = 0
        Dim LimitFinY As Integer = 0
        ' Same movement and bounce rules as UpdateSprite, applied to the second ball.
        spritePos2 += spriteSpeed2 * CSng(gameTime.ElapsedGameTime.TotalSeconds)

        Dim MaxX As Integer = graphics.GraphicsDevice.Viewport.Width - mTexture2.Width
        Dim MaxY As Integer = graphics.GraphicsDevice.Viewport.Height - mTexture2.Height

        ' Check for bounce.
        If (spritePos2.X > MaxX) Then
            spriteSpeed2.X *= -1
            spritePos2.X = MaxX
            mysound.Play()
        ElseIf (spritePos2.X < LimitFinX) Then
            spriteSpeed2.X *= -1
            spritePos2.X = LimitFinX
            mysound.Play()
        End If

        If (spritePos2.Y > MaxY) Then
            spriteSpeed2.Y *= -1
            spritePos2.Y = MaxY
            mysound.Play()
        ElseIf (spritePos2.Y < LimitFinY) Then
            spriteSpeed2.Y *= -1
            spritePos2.Y = LimitFinY
            mysound.Play()
        End If
    End Sub


    Private Function IntersectPixels(ByVal rectangleA As Rectangle, ByVal dataA() As Color, ByVal rectangleB As Rectangle, ByVal dataB() As Color) As Boolean


        ' Overlap area of both rectangles; when they don't overlap, bottom <= top or right <=
        ' left, the loops run zero times and the result is False.
        Dim top As Integer = Math.Max(rectangleA.Top, rectangleB.Top)
        Dim bottom As Integer = Math.Min(rectangleA.Bottom, rectangleB.Bottom)
        Dim left As Integer = Math.Max(rectangleA.Left, rectangleB.Left)
        Dim right As Integer = Math.Min(rectangleA.Right, rectangleB.Right)

        ' Check every point within the intersection bounds
        For y As Integer = top To bottom - 1
            For x As Integer = left To right - 1
                ' Get the color of both pixels at this point
                Dim indexA As Integer = (x - rectangleA.Left) + (y - rectangleA.Top) * rectangleA.Width
                If indexA >= dataA.Count Then indexA = dataA.Count - 1

                Dim indexB As Integer = (x - rectangleB.Left) + (y - rectangleB.Top) * rectangleB.Width
                If indexB >= dataB.Count Then indexB = dataB.Count - 1

                ' A point counts as a hit only when both pixels have nonzero alpha, so the
                ' transparent corners around each ball never collide.
                Dim colorA As Color = dataA(indexA)
                Dim colorB As Color = dataB(indexB)

                ' If both pixels are not completely transparent,
                If colorA.A <> 0 And colorB.A <> 0 Then

                    ' then an intersection has been found
                    Return True

                End If
            Next
        Next

        ' No intersection found
        Return False
    End Function


End Class
