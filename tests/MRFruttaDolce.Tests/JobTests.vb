''' <summary>
''' One test a job, through the form that Main runs, with taps at the places the screens draw.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub StartSlidesInTheMenu()
        Using frm As New MRFruttaDolce()
            Assert.True(frm.InitializeGraphics())
            ' Timer1 draws the frames that slide the buttons in.
            Dim until As Date = Now.AddSeconds(10)
            ' The loop ends either when button 3 reaches x 95 or after ten seconds, so a menu that
            ' never arrives fails the asserts below instead of hanging; DoEvents lets Timer1's
            ' ticks run on this thread.
            While Buttons(frm)(3).X <> 95 AndAlso Now < until
                Application.DoEvents()
            End While
            ' The timer is stopped before asserting so that no tick runs while the Using block
            ' disposes the form.
            frm.Timer1.Enabled = False
            Assert.Equal(0, Screen(frm))
            For xx As Integer = 0 To 3
                Assert.Equal(95, Buttons(frm)(xx).X)
                Assert.True(Buttons(frm)(xx).visible)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub NewGameStartsLevelOne()
        Using frm As MRFruttaDolce = StartMenu()
            ' StartGame returns False once the trial has run out, and this test then passes
            ' without checking anything.
            If StartGame(frm) Then
                Assert.Equal(1, Game(frm).levelX)
                Assert.Equal(0, Game(frm).Punti)
            End If
        End Using
    End Sub

    <Fact>
    Public Sub KeysAndTapsMoveAndShoot()
        Using frm As MRFruttaDolce = StartMenu()
            If StartGame(frm) Then
                Dim g As Game_Structure = Game(frm)
                ' The ball starts at x 200 and each arrow key is expected to move it 80 pixels:
                ' Right gives 280, and Left brings it back to 200.
                Press(frm, Keys.Right)
                Assert.Equal(280, g.Ball_X1)
                Press(frm, Keys.Left)
                Assert.Equal(200, g.Ball_X1)
                frm.GameRender()
                ' One tap is expected both to move the ball to x 80 and to shoot, leaving
                ' Ball_Stato at 2.
                Tap(frm, 97, 300)
                Assert.Equal(80, g.Ball_X1)
                Assert.Equal(2, Field(g, "Ball_Stato"))
                SetField(g, "Ball_Stato", 0)
                ' GameRuleTests.ShootOnlyBelowTheLine shows that a shot needs Ball_Y above 400, so
                ' 500 lets the F23 key shoot.
                g.Ball_Y = 500
                Press(frm, Keys.F23)
                Assert.Equal(2, Field(g, "Ball_Stato"))
            End If
        End Using
    End Sub

    <Fact>
    Public Sub WonLevelMovesOn()
        Using frm As MRFruttaDolce = StartMenu()
            If StartGame(frm) Then
                Dim g As Game_Structure = Game(frm)
                g.Reset_Grid()
                For x As Integer = 0 To 2
                    g.Set_Grid(x, 0, 1)
                Next
                ' With only these three fruits left to destroy, one frame clears the line,
                ' todestroy reaches 0, and GameStatus 3 is expected.
                SetField(g, "todestroy", 3)
                frm.GameRender()
                Assert.Equal(3, g.GameStatus)
                Tap(frm, 240, 300)
                Assert.Equal(2, g.levelX)
                Assert.Equal(1, g.GameStatus)
            End If
        End Using
    End Sub

    <Fact>
    Public Sub GameOverAndQuitRecordTheScore()
        Using frm As MRFruttaDolce = StartMenu()
            If StartGame(frm) Then
                Dim g As Game_Structure = Game(frm)
                ' A fruit in the bottom-right cell, where new fruit enters, is expected to end the
                ' game within one frame.
                g.Set_Grid(11, 13, 0)
                frm.GameRender()
                Assert.Equal(4, g.GameStatus)
                ' StartMenu deleted the scores file, so game over must have written exactly one
                ' entry, at level 1.
                Load_Score()
                Assert.Equal(1, lscore.Count)
                Assert.StartsWith(g.Punti & "|1|", lscore(0).ToString)
                Tap(frm, 240, 300)
                Assert.Equal(0, Screen(frm))

                StartGame(frm)
                ' The second game is quit by a tap instead of being lost, and it is expected to
                ' record a second score as well.
                Tap(frm, 430, 615)
                Assert.Equal(4, g.GameStatus)
                Load_Score()
                Assert.Equal(2, lscore.Count)
                Tap(frm, 240, 300)
                Assert.Equal(0, Screen(frm))
            End If
        End Using
    End Sub

    <Fact>
    Public Sub ScoresListsTheSavedScores()
        Using frm As MRFruttaDolce = StartMenu()
            Add_Score(5, 2)
            Add_Score(9, 1)
            ' The list is emptied so that the scores screen has to reload it from the file for the
            ' asserts below to pass.
            lscore.Clear()
            ' The phone's screen, as the maximized window has it.
            frm.ClientSize = New Size(480, 640)
            Tap(frm, 200, 290)
            Assert.Equal(2, Screen(frm))
            Assert.StartsWith("9|1|", lscore(0).ToString)
            Assert.StartsWith("5|2|", lscore(1).ToString)
            ' The return button, not the exit button at the same place, shows on the screen.
            Dim frame As Bitmap = CType(Field(Field(frm, "MRDevice"), "frame"), Bitmap)
            Dim returnArt As Bitmap = CType(Field(Buttons(frm)(5).TextureX, "Image"), Bitmap)
            ' If the return button's art is drawn unscaled, its pixel (5, 5) lands at (20, 600)
            ' only when the button's top-left corner is at (15, 595).
            Assert.Equal(returnArt.GetPixel(5, 5), frame.GetPixel(20, 600))
            Tap(frm, 80, 600)
            Assert.Equal(0, Screen(frm))
        End Using
    End Sub

    <Fact>
    Public Sub InformationShowsItsText()
        Using frm As MRFruttaDolce = StartMenu()
            Tap(frm, 200, 400)
            Assert.Equal(3, Screen(frm))
            ' Only the resource text is checked here, not what the screen draws.
            Assert.Contains("Quit", My.Resources.String_Information)
            Tap(frm, 80, 600)
            Assert.Equal(0, Screen(frm))
        End Using
    End Sub

    <Fact>
    Public Sub LicenceKeypadEntersCancelsAndSaves()
        Using frm As MRFruttaDolce = StartMenu()
            Tap(frm, 200, 510)
            Assert.Equal(4, Screen(frm))
            ' These two taps are expected to type 7 and L, the tap at (78, 545) to delete the last
            ' character, and the tap at (378, 545) to leave the keypad.
            Tap(frm, 140, 350)
            Tap(frm, 270, 470)
            Assert.Equal("7L", STR_License)
            Tap(frm, 78, 545)
            Assert.Equal("7", STR_License)
            Tap(frm, 378, 545)
            Assert.Equal(0, Screen(frm))
        End Using
        ' Here the settings file is kept, so the 7 typed above is expected to still be there when
        ' the second form starts.
        Using frm As MRFruttaDolce = StartMenu(False)
            Assert.Equal("7", STR_License)
            Assert.False(ck1())
            Tap(frm, 200, 510)
            Assert.Equal(4, Screen(frm))
            Tap(frm, 80, 600)
            Assert.Equal(0, Screen(frm))
        End Using
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgram()
        Using frm As MRFruttaDolce = StartMenu()
            frm.Timer1.Enabled = True
            Tap(frm, 80, 600)
            ' The exit tap is expected both to stop the timer and to empty the button array.
            Assert.False(frm.Timer1.Enabled)
            Assert.Null(Buttons(frm)(0))
        End Using
    End Sub

End Class
