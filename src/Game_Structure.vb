' Runs a falling-fruit puzzle on a grid of 12 columns by 14 rows, drawn with Direct3D sprites.
' Load_Game_sprite must run once before drawing, Start_Game or NewLevel fills the board, and
' PaintGame is then called every frame with a begun Sprite. PaintGame dispatches on GameStatus to
' draw the board and advance the intro, play, win, game-over or pause screen. During play,
' Game_Play clears matching runs, moves the ball, spawns fruit at the bottom-right cell and drifts
' fruit toward the top-left. Grid values double as sprite frame numbers: -1 is empty, 0 to 9 are
' fruit kinds and 10 to 13 are vanishing frames.
Imports Microsoft.WindowsMobile.DirectX
Imports Microsoft.WindowsMobile.DirectX.Direct3D

Class Game_Structure
    'Global game var
    Public Ball_X As Integer
    Public Ball_X1 As Integer
    Public Ball_Y As Integer
    ''' <summary>
    ''' Ball motion state read by Game_Play: 0 is falling, 1 is rising in the idle bounce, and 2 is
    ''' a shot travelling upward.
    ''' </summary>
    Private Ball_Stato As Integer = 0
    ''' <summary>
    ''' Frames left until the next fruit spawns; Game_Play reloads it from SpeedPezzi when it
    ''' reaches 0.
    ''' </summary>
    Private ContanuovoPezzo As Integer = 0
    ''' <summary>
    ''' Frames between spawns, so a lower value brings fruit in faster; Start_Level sets it to 15
    ''' minus the level, never below 3.
    ''' </summary>
    Private SpeedPezzi As Integer = 20
    ''' <summary>
    ''' Scoring matches since SpeedPezzi last dropped; it resets after the third one.
    ''' </summary>
    Private contaX As Integer = 0
    ''' <summary>
    ''' Declared with 16 rows, but every loop and bounds check stops at GridMax_Y (13). Row 0 is the
    ''' top of the screen and column 0 the left edge.
    ''' </summary>
    Private Grid(11, 15) As Integer
    Public GridMax_X As Integer = 11
    Private GridMax_Y As Integer = 13

    ''' <summary>
    ''' Fruits still to clear this level; each run removed by Check_Horizontal or Check_Vertical
    ''' subtracts its length, and Draw_Game shows it.
    ''' </summary>
    Private todestroy As Integer
    Public levelX As Integer
    ''' <summary>
    ''' 1 level intro, 2 playing, 3 level won, 4 game over, 5 resume, 6 paused; PaintGame dispatches
    ''' on it.
    ''' </summary>
    Public GameStatus As Integer
    ''' <summary>
    ''' Frame countdown: Start_Level sets it to 30 for the intro, and Game_GameOver keeps lowering
    ''' it.
    ''' </summary>
    Public GameStatus_counter As Integer
    Public Punti As Integer
    Dim time1 As Date
    Dim time2 As Date

    'device Fonts
    Dim Game_Font_Lit As Font
    Dim Game_Font_Med As Font
    Dim Game_Font_BIG As Font

    'sprites var
    Dim SPR_Object As Texture

    'sprite width - height
    Dim SprW As Integer = 40
    Dim SprH As Integer = 40
    Dim bonus As Integer = 0
    'Class var
    Dim X As Integer
    Dim Y As Integer

    ''' <summary>
    ''' Writes outside columns 0 to GridMax_X or rows 0 to GridMax_Y are ignored, so callers can
    ''' pass neighbours of edge cells without checking.
    ''' </summary>
    Public Sub Set_Grid(ByVal x1 As Integer, ByVal y1 As Integer, ByVal v1 As Integer)
        If x1 >= 0 And x1 <= GridMax_X Then
            If y1 >= 0 And y1 <= GridMax_Y Then
                Grid(x1, y1) = v1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads outside the grid return 0, which looks the same as a cell holding fruit kind 0.
    ''' </summary>
    Public Function Get_Grid(ByVal x1 As Integer, ByVal y1 As Integer) As Integer
        If x1 >= 0 And x1 <= GridMax_X Then
            If y1 >= 0 And y1 <= GridMax_Y Then
                Get_Grid = Grid(x1, y1)
                Exit Function
            End If
        End If
        Get_Grid = 0
    End Function

    ''' <summary>
    ''' Clamps the stored X to 0 through GridMax_X, so a value of -3 is stored as 0 and 20 is stored
    ''' as 11.
    ''' </summary>
    Public Property Xpiz() As Integer
        Get
            Xpiz = X
        End Get
        Set(ByVal Value As Integer)
            X = Value
            If X < 0 Then
                X = 0
            End If
            If X > GridMax_X Then
                X = GridMax_X
            End If
        End Set
    End Property

    Public Property Ypiz() As Integer
        Get
            Ypiz = Y
        End Get
        Set(ByVal Value As Integer)
            Y = Value
            If Y < 0 Then
                Y = 0
            End If
            If Y > GridMax_Y Then
                Y = GridMax_Y
            End If
        End Set
    End Property

    ''' <summary>
    ''' The 200 by 160 bitmap holds 5 frames per row and 4 rows of 40 px frames, which is the layout
    ''' GetLandSpr expects. Draw_Game needs both this texture and these fonts.
    ''' </summary>
    Public Sub Load_Game_sprite(ByVal MRDevice As Device)
        SPR_Object = Load_Texture_Stream(MRDevice, My.Resources.Sprite_Obj, 200, 160, Imaging.ImageFormat.Bmp)

        Game_Font_Lit = New Font(MRDevice, New System.Drawing.Font("Tahoma", 8, FontStyle.Bold))
        Game_Font_Med = New Font(MRDevice, New System.Drawing.Font("Tahoma", 10, FontStyle.Bold))
        Game_Font_BIG = New Font(MRDevice, New System.Drawing.Font("Tahoma", 16, FontStyle.Bold))
    End Sub

    ''' <summary>
    ''' Marks every used cell empty (-1); rows 14 and 15 are left untouched.
    ''' </summary>
    Public Sub Reset_Grid()
        Dim x As Integer
        Dim y As Integer
        For x = 0 To GridMax_X Step 1
            For y = 0 To GridMax_Y Step 1
                Set_Grid(x, y, -1)
            Next
        Next
    End Sub

    Public Sub Unload_sprites()
        If SPR_Object IsNot Nothing Then
            SPR_Object.Dispose()
        End If
        SPR_Object = Nothing

    End Sub

    Public Function Get_GameStatus() As Integer
        Return GameStatus
    End Function

    ''' <summary>
    ''' Toggles between paused (6) and playing (2). From any status other than 6, including the
    ''' intro or win screen, it pauses.
    ''' </summary>
    Public Sub Set_Pause()
        If GameStatus = 6 Then
            GameStatus = 2
        Else
            GameStatus = 6
        End If

    End Sub

    Public Sub Start_Game()
        levelX = 1
        Punti = 0
        Start_Level(True)
    End Sub

    Public Sub NewLevel()
        levelX += 1
        Start_Level(True)
    End Sub


    ''' <summary>
    ''' Start_Level resets the ball and board for the current levelX and shows the intro for 30
    ''' frames. Randomize reseeds Rnd from the timer, so each level's layout differs.
    ''' </summary>
    Public Sub Start_Level(ByVal newx As Boolean)
        'Reset Attributes
        Xpiz = 0
        Ypiz = 0
        'Reset Game Status
        GameStatus = 1
        GameStatus_counter = 30

        Reset_Grid()

        'creating Random_grid
        Randomize()
        Dim maxrow As Integer
        maxrow = levelX
        ' Pre-filled rows are 0 to levelX, capped at row 7. Level 1 fills rows 0 and 1; level 7
        ' and above fill rows 0 to 7.
        If maxrow > 7 Then maxrow = 7
        Dim x1 As Integer
        Dim y1 As Integer
        Dim maxvar As Integer
        For x1 = 0 To GridMax_X Step 1
            For y1 = 0 To maxrow Step 1
                maxvar = levelX + 1 'il numero di frutti in gioco è dato dal livello
                If maxvar > 9 Then maxvar = 9
                ' The Single from Rnd() * maxvar is rounded when stored, so kinds run from 0 to
                ' maxvar. At level 1, maxvar is 2, giving kinds 0, 1 and 2.
                Grid(x1, y1) = Rnd() * maxvar
            Next
        Next
        time1 = DateTime.Now
        time2 = DateTime.Now
        Ball_X1 = 240
        Ball_X = Ball_X1
        Ball_Y = 400
        Ball_Stato = 0
        ContanuovoPezzo = 0
        ' Level 1 needs 20 + 15 = 35 fruits cleared; level 4 needs 80.
        todestroy = 20 + (levelX * 5) * 3
        SpeedPezzi = 15 - levelX
        If SpeedPezzi < 3 Then SpeedPezzi = 3

    End Sub

    ''' <summary>
    ''' Maps a frame number to its 40 px source rectangle in a 5-wide sheet. Frame 16 gives row
    ''' Int(3.2) = 3 and column 1, which is the rectangle (40, 120, 40, 40).
    ''' </summary>
    Public Function GetLandSpr(ByVal num1 As Integer) As Rectangle
        Dim row As Integer = Int(num1 / 5)
        Dim coll As Integer = num1 Mod 5
        GetLandSpr = New Rectangle(coll * SprW, row * SprW, SprW, SprH)

    End Function

    Public Sub PaintGame(ByVal spr1 As Sprite)
        Select Case GameStatus
            Case 1 '  "Start Screen"
                Draw_Game(spr1)
                Game_Start(spr1)
            Case 2 '  "Gioco.. "
                Draw_Game(spr1)
                Game_Play(spr1)
            Case 3 '  "Win level"
                Draw_Game(spr1)
                Game_Win(spr1)
            Case 4 '  "Game Over "
                Draw_Game(spr1)
                Game_GameOver(spr1)
            Case 5 '  "Pause"
                ' Status 5 only switches to play, so nothing is drawn on that frame.
                GameStatus = 2
            Case 6 '  "Pause"
                Draw_Game(spr1)
                Draw_Game_Pause(spr1)
        End Select
    End Sub

    Public Sub Game_Start(ByVal spr1 As Sprite)
        'Game start screen
        GameStatus_counter -= 1
        If GameStatus_counter <= 0 Then
            GameStatus = 2
            Exit Sub
        End If

        Dim show As Boolean = False
        ' The text shows steadily from 24 down to 11, then blinks on even counts below 10. It is
        ' hidden at 25 to 29, at 10 and on odd counts.
        If GameStatus_counter > 10 And GameStatus_counter < 25 Then show = True
        If GameStatus_counter < 10 And GameStatus_counter Mod 2 = 0 Then show = True
        If show Then
            Game_Font_BIG.DrawText(spr1, "Level " & levelX, New Rectangle(0, 320, 480, 60), DrawTextFormat.Center, Color.White)
        End If
    End Sub

    Public Sub Draw_Game(ByVal spr1 As Sprite)
        Dim x1 As Integer
        Dim y1 As Integer
        ' Draws from the bottom row up, skipping empty cells, then draws the ball and the score
        ' line below the 14-row board.
        For y1 = GridMax_Y To 0 Step -1
            For x1 = 0 To GridMax_X Step 1
                If Get_Grid(x1, y1) <> -1 Then
                    spr1.Draw(SPR_Object, GetLandSpr(Get_Grid(x1, y1)), Vector3.Empty, New Vector3(x1 * 40, y1 * 40, 0), Color.White.ToArgb)
                End If
            Next
        Next
        ' Frame 16 appears only at the low end of the bounce (Y 560); frame 15 is used at every
        ' other height.
        If Ball_Y > 550 Then
            spr1.Draw(SPR_Object, GetLandSpr(16), Vector3.Empty, New Vector3(Ball_X, Ball_Y, 0), Color.White.ToArgb)
        Else
            spr1.Draw(SPR_Object, GetLandSpr(15), Vector3.Empty, New Vector3(Ball_X, Ball_Y, 0), Color.White.ToArgb)
        End If
        Game_Font_Lit.DrawText(spr1, "Points:" & Punti, New Rectangle(0, 605, 140, 20), DrawTextFormat.Center, Color.Black)
        Game_Font_Lit.DrawText(spr1, "Fruit:" & todestroy, New Rectangle(140, 605, 190, 20), DrawTextFormat.Center, Color.Black)
    End Sub

    Public Sub Draw_Game_Pause(ByVal spr1 As Sprite)
        Game_Font_BIG.DrawText(spr1, "PAUSE", New Rectangle(0, 320, 480, 60), DrawTextFormat.Center, Color.White)
    End Sub

    Public Sub Med_Draw_STR(ByVal spr1 As Sprite, ByVal str1 As String, ByVal x1 As Integer, ByVal y1 As Integer)
        ' Draws the text 2 px down-right in dark blue before the white copy, so the first copy
        ' shows as a shadow; reversing the order would hide the white text.
        Game_Font_Med.DrawText(spr1, str1, New Rectangle(x1 + 2, y1 + 2, 200, 40), DrawTextFormat.Left, Color.DarkBlue)
        Game_Font_Med.DrawText(spr1, str1, New Rectangle(x1, y1, 200, 40), DrawTextFormat.Left, Color.White)
    End Sub

    ''' <summary>
    ''' Game_Play runs one frame of play in a fixed order: clear at most one run, move the ball,
    ''' spawn, drift fruit, advance vanishing frames, then test the ball against the grid. Because
    ''' collisions come last, a fruit hit this frame starts vanishing on the next frame.
    ''' </summary>
    Public Sub Game_Play(ByVal spr1 As Sprite)
        'Gioco vero e proprio
        Try

            ' Each scoring call adds 1 point whatever the run length.
            If Check_Win() Then 'controlla se ci sono 3 frutti dello stesso tipo in fila
                Punti += 1 'aggiungi un punto al punteggio
                ' Every third scoring match lowers SpeedPezzi by one until it reaches 3.
                If SpeedPezzi > 3 Then
                    contaX += 1
                    If contaX > 2 Then
                        SpeedPezzi -= 1 'se hai distrutto altri 3 frutti diminuisci la velocità
                        contaX = 0
                    End If

                End If

                ' Win is checked only right after a match, so todestroy reaching 0 any other way
                ' does not end the level.
                If todestroy <= 0 Then
                    todestroy = 0
                    GameStatus = 3 'controlla se hai distrutto tutto
                    Exit Sub
                End If
            End If

            'aggiorna tempo per le animazioni
            time2 = DateTime.Now
            'AGGIORNA la posizione della piattaforma
            If Ball_X < Ball_X1 Then Ball_X += 20
            If Ball_X > Ball_X1 Then Ball_X -= 20
            ' Keeps the 40 px sprite inside the 480 px width the text rectangles use.
            If Ball_X > 440 Then
                Ball_X = 440
                Ball_X1 = 440
            End If
            Select Case Ball_Stato 'SparaPalla 
                ' The idle bounce traced from Y 400: it falls 440, 480, 520, then 540 and 560 in
                ' 20 px steps once at or past 490. Above 550 it rises by 20 to 440, drops below
                ' 450, and falls again.
                Case 0 'sta scendendo
                    If Ball_Y >= 490 Then
                        Ball_Y = Ball_Y + 20
                    End If
                    If Ball_Y < 490 Then
                        Ball_Y = Ball_Y + 40
                    End If
                    If Ball_Y > 550 Then Ball_Stato = 1
                Case 1 'sta salendo
                    Ball_Y = Ball_Y - 20
                    If Ball_Y < 450 Then Ball_Stato = 0
                ' A shot rises 40 px per frame until Y is below 0, then falls back into the idle
                ' bounce.
                Case 2 'spara
                    Ball_Y = Ball_Y - 40
                    If Ball_Y < 0 Then Ball_Stato = 0
            End Select
            ContanuovoPezzo -= 1
            If ContanuovoPezzo <= 0 Then
                ContanuovoPezzo = SpeedPezzi
                ' Fruit always enters at the bottom-right cell. If that cell is still full when a
                ' spawn is due, the game ends, though the rest of this frame still runs.
                If Grid(GridMax_X, GridMax_Y) = -1 Then
                    'SE il pezzo è libero inserisco frutto random
                    Dim maxvar As Integer
                    maxvar = levelX + 1 'il numero di frutti in gioco è dato dal livello
                    If maxvar > 9 Then maxvar = 9
                    Grid(GridMax_X, GridMax_Y) = Rnd() * maxvar
                Else
                    ' Game Over
                    Add_Score(Punti, levelX)
                    GameStatus = 4
                End If
            End If

            Dim x1 As Integer
            Dim y1 As Integer
            ' Scanning top to bottom and left to right, each non-empty cell moves one step up into
            ' a free cell, or else one step left. A cell that moved lands in an already-scanned
            ' position, so it moves at most once per frame, and fruit drifts toward the top-left.
            For y1 = 0 To GridMax_Y Step 1
                For x1 = 0 To GridMax_X Step 1
                    If Grid(x1, y1) <> -1 Then
                        If y1 <> 0 Then ' avanza la colonna if free
                            If Grid(x1, y1 - 1) = -1 Then 'sposta verso l'altro
                                Grid(x1, y1 - 1) = Grid(x1, y1)
                                Grid(x1, y1) = -1
                            End If
                        End If
                        If x1 <> 0 Then ' avanza la colonna if free
                            If Grid(x1 - 1, y1) = -1 Then 'sposta verso l'altro
                                Grid(x1 - 1, y1) = Grid(x1, y1)
                                Grid(x1, y1) = -1
                            End If

                        End If

                    End If
                Next
            Next

            ' Vanishing cells count 10, 11, 12, 13 and clear to -1 when they reach 14, taking four
            ' frames after being marked.
            For y1 = 0 To GridMax_Y Step 1
                For x1 = 0 To GridMax_X Step 1
                    If Grid(x1, y1) > 9 Then 'animazione scomparsa
                        Grid(x1, y1) += 1
                        If Grid(x1, y1) = 14 Then
                            Grid(x1, y1) = -1
                        End If
                    End If
                Next
            Next
            'Collisione palla con il suolo
            Dim x2 As Integer
            Dim y2 As Integer
            ' The ball's top-left corner plus 2 px picks the cell. With X 240 and Y 400, that is
            ' Int(242 / 40) = 6 and Int(402 / 40) = 10.
            x2 = Int((Ball_X + 2) / 40)
            y2 = Int((Ball_Y + 2) / 40)
            ' Only live fruits (0 to 9) stop the ball, so it passes through cells that are already
            ' vanishing, and through rows below GridMax_Y, which hold no fruit.
            If y2 <= GridMax_Y And (Grid(x2, y2) >= 0 And Grid(x2, y2) <= 9) Then
                ' A hit starts the vanish animation and drops the ball, but it leaves todestroy
                ' and Punti unchanged. The test runs in every ball state, so the idle bounce at Y
                ' 440 to 540 also clears fruit in rows 11 to 13 of its column.
                Grid(x2, y2) = 10
                Ball_Stato = 0 ' ferma la palla
            End If

        Catch ex As Exception
        End Try

    End Sub

    Public Sub Game_Win(ByVal spr1 As Sprite)
        Game_Font_BIG.DrawText(spr1, "Level " & levelX & " finished ", New Rectangle(0, 320, 480, 60), DrawTextFormat.Center, Color.White)
        If bonus > 0 Then
            Game_Font_BIG.DrawText(spr1, "Bouns points :" & bonus, New Rectangle(0, 370, 480, 60), DrawTextFormat.Center, Color.White)
        End If
    End Sub

    Public Sub Game_GameOver(ByVal spr1 As Sprite)

        'Game Over
        Game_Font_BIG.DrawText(spr1, "Game Over", New Rectangle(0, 320, 480, 60), DrawTextFormat.Center, Color.White)

        ' The counter keeps falling after the intro's 0 and stops at -100.
        GameStatus_counter -= 1

        If GameStatus_counter < -100 Then
            GameStatus_counter = -100
        End If
    End Sub

    Public Function Check_Win() As Boolean
        'controlla se ci sono 3 frutti dello stesso tipo in fila
        Try
            time2 = DateTime.Now
            Dim x As Integer
            ' Tries run lengths 6 down to 3, horizontal before vertical for each length, so longer
            ' runs take priority. Each call clears at most one run.
            For x = 6 To 3 Step -1
                If Check_Horizontal(x) Then Return True
                If Check_Vertical(x) Then Return True
            Next
            Check_Win = False
        Catch ex As Exception
        End Try
    End Function

    Public Function Check_Horizontal(ByVal num1 As Integer) As Boolean
        'controlla se ci sono 3 frutti dello stesso tipo in fila orizzontalmente
        'Return true if find some combos
        Dim quantum As Integer
        Dim i As Integer
        Dim y1 As Integer
        Dim x1 As Integer
        Try
            ' Stops at the last start column where the whole run fits; for a run of 3 that is
            ' column 9, covering columns 9 to 11.
            For x1 = 0 To (GridMax_X - (num1 - 1)) Step 1
                For y1 = 0 To GridMax_Y Step 1
                    ' Only live fruit (0 to 9) can start a run. The other cells must equal it, so
                    ' vanishing and empty cells never count.
                    If Grid(x1, y1) >= 0 And Grid(x1, y1) < 10 Then
                        quantum = 0
                        For i = 0 To num1 - 1 Step 1
                            If Grid(x1, y1) = Grid(x1 + i, y1) Then quantum += 1
                        Next
                        If quantum = num1 Then
                            For i = 0 To num1 - 1 Step 1
                                Grid(x1 + i, y1) = 10
                            Next
                            todestroy -= num1
                            Check_Horizontal = True
                            Exit Function
                        End If
                    End If
                Next
            Next
            Check_Horizontal = False
        Catch ex As Exception
        End Try
    End Function

    Public Function Check_Vertical(ByVal num1 As Integer) As Boolean
        'controlla se ci sono 3 frutti dello stesso tipo in fila verticalmente
        'Return true if find some combos
        Dim quantum As Integer
        Dim i As Integer
        Dim y1 As Integer
        Dim x1 As Integer
        Try
            ' Runs start at row y1 and extend upward to y1 - num1 + 1, so y1 stops at num1 - 1 to
            ' keep the top cell at row 0 or below.
            For y1 = GridMax_Y To num1 - 1 Step -1
                For x1 = 0 To GridMax_X Step 1
                    If Grid(x1, y1) >= 0 And Grid(x1, y1) < 10 Then
                        quantum = 0
                        For i = 0 To num1 - 1 Step 1
                            If Grid(x1, y1) = Grid(x1, y1 - i) Then
                                ' A matching cell counts only if it is in column 0 or the cell to
                                ' its left is occupied. A column still drifting left, with an
                                ' empty left neighbour, therefore cannot score vertically.
                                If x1 = 0 Then
                                    quantum += 1
                                ElseIf Grid((x1 - 1), (y1 - i)) <> -1 Then
                                    quantum += 1
                                End If
                            End If
                        Next
                        If quantum = num1 Then
                            For i = 0 To num1 - 1 Step 1
                                Grid(x1, y1 - i) = 10
                            Next
                            todestroy -= num1
                            Check_Vertical = True
                            Exit Function
                        End If
                    End If
                Next
            Next
            Check_Vertical = False
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Scans from the bottom row up; wherever a cell holds 0 and the cell above does not, moveDown
    ''' is called on that cell.
    ''' </summary>
    Public Sub check_BAD_Spaces()
        Dim y As Integer
        Dim x As Integer
        For y = GridMax_Y To 1 Step -1
            For x = 0 To GridMax_X Step 1
                If Get_Grid(x, y) = 0 And Get_Grid(x, y - 1) <> 0 Then
                    moveDown(x, y)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Copies each cell from row y1 - 1 down to row 1 one row lower, then puts 0 in row 0. The net
    ''' effect removes the value at y1 and shifts the part of the column above it down by one.
    ''' </summary>
    Public Sub moveDown(ByVal x1 As Integer, ByVal y1 As Integer)
        Set_Grid(x1, y1, 0)
        Dim y As Integer
        For y = y1 To 1 Step -1
            Set_Grid(x1, y, Get_Grid(x1, y - 1))
        Next
        Set_Grid(x1, 0, 0)
    End Sub

    Public Sub shoot()
        ' Firing works only while the ball is lower than Y 400, which in the idle bounce covers
        ' every height from 440 to 560.
        If Ball_Y > 400 Then Ball_Stato = 2
    End Sub

End Class
