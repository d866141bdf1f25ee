''' <summary>
''' The rules that the jobs rest on: matches, levels, fruit entry and the ball in Game_Structure.
''' </summary>
Public Class GameRuleTests

    Private Function Todestroy(ByVal g As Game_Structure) As Integer
        ' The field is private, so it is read by reflection.
        Return CInt(Field(g, "todestroy"))
    End Function

    <Fact>
    Public Sub HorizontalAndVerticalLinesClear()
        Dim g As New Game_Structure
        g.Reset_Grid()
        SetField(g, "todestroy", 10)
        For x As Integer = 3 To 5
            g.Set_Grid(x, 2, 4)
        Next
        ' The run of three 4s fails a check for length 4 and passes one for length 3; each cleared
        ' cell becomes 10 and lowers todestroy by one, so 10 becomes 7.
        Assert.False(g.Check_Horizontal(4))
        Assert.True(g.Check_Horizontal(3))
        Assert.Equal(10, g.Get_Grid(3, 2))
        Assert.Equal(10, g.Get_Grid(5, 2))
        Assert.Equal(7, Todestroy(g))

        ' A vertical cell counts only with a fruit to its left, or in column 0.
        g.Reset_Grid()
        For y As Integer = 0 To 2
            g.Set_Grid(1, y, 2)
        Next
        Assert.False(g.Check_Vertical(3))
        ' The values 5, 6, 5 form no run of their own, so only column 1 clears: (0, 2) stays 5,
        ' and todestroy drops from 7 to 4.
        g.Set_Grid(0, 0, 5)
        g.Set_Grid(0, 1, 6)
        g.Set_Grid(0, 2, 5)
        Assert.True(g.Check_Vertical(3))
        Assert.Equal(10, g.Get_Grid(1, 0))
        Assert.Equal(10, g.Get_Grid(1, 2))
        Assert.Equal(5, g.Get_Grid(0, 2))
        Assert.Equal(4, Todestroy(g))
    End Sub

    <Fact>
    Public Sub LongestLineFirstAndWinAtZero()
        Dim g As New Game_Structure
        g.Reset_Grid()
        SetField(g, "todestroy", 4)
        For y As Integer = 0 To 2
            g.Set_Grid(0, y, 3)
        Next
        For x As Integer = 4 To 7
            g.Set_Grid(x, 5, 1)
        Next
        g.GameStatus = 2
        ' When a column of three and a row of four are both present, one play step clears only the
        ' row of four and leaves (0, 0) at 3. The row's four cells bring todestroy from 4 to 0,
        ' which gives GameStatus 3 and 1 point.
        g.Game_Play(Nothing)
        Assert.Equal(10, g.Get_Grid(4, 5))
        Assert.Equal(10, g.Get_Grid(7, 5))
        Assert.Equal(3, g.Get_Grid(0, 0))
        Assert.Equal(3, g.GameStatus)
        Assert.Equal(0, Todestroy(g))
        Assert.Equal(1, g.Punti)
    End Sub

    <Fact>
    Public Sub StartLevelFillsRowsAndSetsTheGoal()
        Dim g As New Game_Structure
        g.levelX = 1
        ' At level 1, rows 0 and 1 are filled with kinds 0 to 2 and row 2 is left empty (-1). The
        ' goal is 35, with SpeedPezzi 14.
        g.Start_Level(True)
        For x As Integer = 0 To g.GridMax_X
            Assert.InRange(g.Get_Grid(x, 0), 0, 2)
            Assert.InRange(g.Get_Grid(x, 1), 0, 2)
            Assert.Equal(-1, g.Get_Grid(x, 2))
        Next
        Assert.Equal(35, Todestroy(g))
        Assert.Equal(14, Field(g, "SpeedPezzi"))
        Assert.Equal(1, g.GameStatus)

        ' From level 7 on eight rows, kinds up to 9, and new fruit every 3 frames at the most.
        g.levelX = 13
        g.Start_Level(True)
        For x As Integer = 0 To g.GridMax_X
            Assert.InRange(g.Get_Grid(x, 7), 0, 9)
            Assert.Equal(-1, g.Get_Grid(x, 8))
        Next
        ' Between level 1 and level 13, the goal rises from 35 to 215 and SpeedPezzi falls from 14
        ' to 3.
        Assert.Equal(215, Todestroy(g))
        Assert.Equal(3, Field(g, "SpeedPezzi"))
    End Sub

    <Fact>
    Public Sub NewFruitEntersBottomRightAndRises()
        Dim g As New Game_Structure
        g.Start_Game()
        g.Reset_Grid()
        g.GameStatus = 2
        ' On an empty grid one frame is expected to place a fruit at (11, 12) and leave (11, 13)
        ' empty, while play continues with GameStatus 2.
        g.Game_Play(Nothing)
        Assert.Equal(-1, g.Get_Grid(11, 13))
        Assert.InRange(g.Get_Grid(11, 12), 0, 2)
        Assert.Equal(2, g.GameStatus)
    End Sub

    <Fact>
    Public Sub GridOutsideItsBoundsReadsZeroAndIgnoresWrites()
        Dim g As New Game_Structure
        g.Reset_Grid()
        ' Writes at y 14 and x 12 are dropped, and so is a read at x -1, which gives 0. The array
        ' itself still has an index (0, 14), which stays 0, while an empty cell inside the grid
        ' reads -1.
        g.Set_Grid(0, 14, 5)
        g.Set_Grid(12, 0, 5)
        Assert.Equal(0, CType(Field(g, "Grid"), Integer(,))(0, 14))
        Assert.Equal(0, g.Get_Grid(-1, 0))
        Assert.Equal(0, g.Get_Grid(0, 14))
        Assert.Equal(-1, g.Get_Grid(11, 13))
    End Sub

    <Fact>
    Public Sub ShootOnlyBelowTheLine()
        Dim g As New Game_Structure
        g.Ball_Y = 400
        ' A Ball_Y of exactly 400 does not shoot and 401 does, so the test is strictly greater
        ' than 400.
        g.shoot()
        Assert.Equal(0, Field(g, "Ball_Stato"))
        g.Ball_Y = 401
        g.shoot()
        Assert.Equal(2, Field(g, "Ball_Stato"))
    End Sub

End Class

''' <summary>
''' The licence keypad, the settings and scores files, hit testing and the trial.
''' </summary>
Public Class LicenceAndFileTests

    <Fact>
    Public Sub KeypadGridMatchesTheDrawnKeys()
        Using frm As MRFruttaDolce = StartMenu()
            STR_License = ""
            ' Deleting from an empty code leaves it empty. The next three taps type 0, A and N.
            frm.License_manage(78, 545)
            Assert.Equal("", STR_License)
            frm.License_manage(60, 280)
            frm.License_manage(320, 340)
            frm.License_manage(430, 505)
            Assert.Equal("0AN", STR_License)
            For i As Integer = 1 To 20
                ' Twenty taps on the 7 key add only eleven 7s, because the code stops at 14
                ' characters (3 + 11). The points (115, 330) and (140, 350) both hit the 7 key.
                frm.License_manage(115, 330)
            Next
            Assert.Equal("0AN77777777777", STR_License)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsKeepOnlyTheLicenceLine()
        Dim path As String = GetAPP_Path() & "\MRmlSettings"
        Using frm As New MRFruttaDolce()
            IO.File.Delete(path)
            STR_License = "X"
            ' With no settings file, the licence is reset to empty.
            frm.LoadSettings()
            Assert.Equal("", STR_License)
            IO.File.WriteAllLines(path, {"License|12", "Sound|on", "License|AB"})
            ' When License appears twice, the last line wins ("AB"), and the Sound line is not
            ' written back when saving.
            frm.LoadSettings()
            Assert.Equal("AB", STR_License)
            frm.SaveSettings()
            Assert.Equal({"License|AB"}, IO.File.ReadAllLines(path))
        End Using
    End Sub

    <Fact>
    Public Sub ScoresFileKeepsBestFirst()
        IO.File.Delete(Score_Path())
        Load_Score()
        Assert.Empty(lscore)
        Add_Score(5, 1)
        Add_Score(9, 2)
        ' Add_Score steps past every entry with an equal score, so this second 5 goes after the
        ' first, giving the order 9|2, 5|1, 5|3.
        Add_Score(5, 3)
        lscore.Clear()
        Load_Score()
        Assert.Equal(3, lscore.Count)
        Assert.StartsWith("9|2|", lscore(0).ToString)
        Assert.StartsWith("5|1|", lscore(1).ToString)
        Assert.Equal("5|3|" & Today.ToShortDateString, lscore(2).ToString)
    End Sub

    <Fact>
    Public Sub CheckRectTakesBothEdges()
        ' The point (x, y) is tested against the rectangle 10, 20 to 30, 40, and both edges count
        ' as inside; one pixel past either edge does not.
        Assert.True(MR_CheckRect(10, 20, 10, 20, 30, 40))
        Assert.True(MR_CheckRect(30, 40, 10, 20, 30, 40))
        Assert.False(MR_CheckRect(9, 20, 10, 20, 30, 40))
        Assert.False(MR_CheckRect(30, 41, 10, 20, 30, 40))
    End Sub

    <Fact>
    Public Sub TrialCountsFromTheFirstRunAndNoTypedCodePasses()
        STR_License = "0123456789ABCD"
        Assert.False(ck1())
        Dim days As Integer = Check_shareware()
        ' The key as License.vb names it: on a first run Mono holds the new value only under that name.
        Dim first As Date = CDate(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\Microsoft").GetValue("MRFruttaDolce"))
        ' The trial left is 1 minus the days since the first run stored in the registry, floored
        ' at 0. A first run today gives 1, and any later day gives 0.
        Assert.Equal(Math.Max(0, 1 - CInt(DateDiff(DateInterval.Day, first, Today))), days)
        STR_License = ""
        Assert.False(ck1())
        ' A rejected code, whether typed or empty, leaves the trial count unchanged.
        Assert.Equal(days, Check_shareware())
    End Sub

End Class
