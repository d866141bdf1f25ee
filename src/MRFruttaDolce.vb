#Region "Option - Import"
'------------ Option ------------------
Option Explicit On
Option Strict On
Imports System.Windows.Forms
Imports Microsoft.WindowsMobile.DirectX
Imports Microsoft.WindowsMobile.DirectX.Direct3D
Imports System.Drawing
'------------ Option ------------------
#End Region
Partial Friend Class MRFruttaDolce

    ''' <summary>
    ''' Sets the form to fill the screen, with no border, control box or menu, so the Direct3D
    ''' surface created later covers the whole display.
    ''' </summary>
    Public Sub New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Text = "MRFruttaDolce"
        Me.MinimizeBox = False
        Me.WindowState = FormWindowState.Maximized
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.ControlBox = False
        Me.Menu = Nothing
    End Sub

#Region "Wizard Directx declare"
    ''' <summary>
    ''' Created in InitializeGraphics; every texture load and draw call below goes through it, and
    ''' Close_Directx disposes it and sets it back to Nothing.
    ''' </summary>
    Dim MRDevice As Device = Nothing
    Dim VBuffer As VertexBuffer = Nothing

    ''' <summary>
    ''' Filled in InitializeGraphics before the device is created, because the device reads these
    ''' values when it is built.
    ''' </summary>
    Dim PParameters As New PresentParameters
    ''' <summary>
    ''' MRsprite draws the background, buttons and all text on every screen; MRSPrite_Obj is begun
    ''' only on screen 5, after MRsprite has ended, so the game layer goes on top.
    ''' </summary>
    Dim MRsprite As Sprite                  '+Background screen
    Dim MRSPrite_Obj As Sprite              '+Gioco

    Dim MRBackMenu As Texture               '+Background Menu
    Dim MRBackGame As Texture               '+Background Game
    Dim IMG_Surface As Bitmap

    ''' <summary>
    ''' Six buttons indexed 0 to 5, matching the textures loaded for them: new game, scores, info,
    ''' licenses, exit and return. Button_Setup must create the elements before Load_All_Textures
    ''' assigns their TextureX.
    ''' </summary>
    Dim MRB(5) As MRFruttaDolce_Main.MRButton '+ Gestione Menu
    Dim ButEmpty As Texture                 '+
    Dim ButCanc As Texture                  '+
    Dim ButOK As Texture                    '+
    '------------------------------------
    Dim MRG As New Game_Structure           '+ Gestione del gioco
    '------------------------------------
    Dim MRSpriteFlag As SpriteFlags         '+
    ''' <summary>
    ''' Built in InitializeGraphics from Tahoma bold at 10 and 16 points; the bigger one is used
    ''' only on the license screen.
    ''' </summary>
    Dim d3dFont_Med As Direct3D.Font        '+ font
    Dim d3dFont_BIG As Direct3D.Font
    ''' <summary>
    ''' Selects what GameRender draws and how clicks are read: 0 and 1 are the menu, 2 scores, 3
    ''' information, 4 license entry, 5 the game.
    ''' </summary>
    Dim MainScreen As Integer
#End Region

#Region "Initialization zone of Direct3D"
    ''' <summary>
    ''' Returns False when any step throws. By then Close_Directx(True) has already shown the memory
    ''' message and called Application.Exit. The order matters, because the sprites, fonts and
    ''' textures all need the device to exist first.
    ''' </summary>
    Public Function InitializeGraphics() As Boolean
        ' This function initializes the Direct3D device and all objects

        Try
            ' Set the desired presentation parameters 
            PParameters.Windowed = True

            ' Special format is needed for the back buffer
            PParameters.SwapEffect = SwapEffect.Discard
            ' A depth buffer is created with the back buffer in the given format, so the device
            ' needs no separate depth surface.
            PParameters.EnableAutoDepthStencil = True       ' Auto create depth buffer
            PParameters.AutoDepthStencilFormat = DepthFormat.D24X8 ' Use optimal depth format

            ' Create the rendering device
            MRDevice = New Device(0, DeviceType.Default, Me, 0, PParameters)

            ' With these factors a pixel becomes source*alpha + destination*(1-alpha), so textures
            ' with partial alpha blend over what is already drawn.
            MRDevice.RenderState.SourceBlend = Blend.SourceAlpha
            MRDevice.RenderState.DestinationBlend = Blend.InvSourceAlpha
            MRDevice.RenderState.AlphaBlendEnable = True
            ' Add "Reset Device" handler which will be called
            ' right after the device is reset and allows us to reset all device states
            AddHandler MRDevice.DeviceReset, AddressOf Me.OnResetDevice

            ' Both sprites are tied to this device, so they can only be built after the device
            ' above.
            MRsprite = New Sprite(MRDevice)
            MRSPrite_Obj = New Sprite(MRDevice)

            d3dFont_Med = New Direct3D.Font(MRDevice, New System.Drawing.Font("Tahoma", 10, FontStyle.Bold))
            d3dFont_BIG = New Direct3D.Font(MRDevice, New System.Drawing.Font("Tahoma", 16, FontStyle.Bold))

            ' Init device object (once)
            OnCreateDevice(MRDevice, Nothing)
            ' Init device states (each time the device is reset)
            OnResetDevice(MRDevice, Nothing)
            'Call funzione che caricano le texture e i settings
            Me.InitializeSoftware()

        Catch ce As Exception
            'TROPPA MEMORIA
            ' An error occured, clean up whatever we did
            Close_Directx(True)
            ' Errors raised while textures load are caught inside Load_All_Textures, so they close
            ' the program there and do not reach this Catch.
            Return (False)
        End Try
        Return (True)

    End Function
#End Region

#Region "Initialization Software function"

    ''' <summary>
    ''' LoadSettings runs first so the license string is known before anything is drawn.
    ''' Button_Setup must come before Load_All_Textures, because the texture loader writes into MRB
    ''' elements that would otherwise still be Nothing.
    ''' </summary>
    Public Sub InitializeSoftware()
        LoadSettings()
        Button_Setup()
        Load_All_Textures()
    End Sub

    ''' <summary>
    ''' The sizes given for the button textures match the widths and heights later passed to
    ''' SetButton (300x90 for the four main buttons, 150x50 for exit and return). The 56x55 and
    ''' 116x55 textures are the license keypad keys and the OK key.
    ''' </summary>
    Sub Load_All_Textures()
        Try
            MRBackMenu = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Menu_Back, 480, 640, System.Drawing.Imaging.ImageFormat.Jpeg)
            MRBackGame = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Game_Back, 480, 640, System.Drawing.Imaging.ImageFormat.Jpeg)
            ButEmpty = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_empty, 56, 55, System.Drawing.Imaging.ImageFormat.Jpeg)
            ButCanc = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_canc, 56, 55, System.Drawing.Imaging.ImageFormat.Jpeg)
            ButOK = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_OK, 116, 55, System.Drawing.Imaging.ImageFormat.Jpeg)
            MRB(0).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_new, 300, 90, System.Drawing.Imaging.ImageFormat.Jpeg)
            MRB(1).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Scores, 300, 90, System.Drawing.Imaging.ImageFormat.Jpeg)
            MRB(2).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_info, 300, 90, System.Drawing.Imaging.ImageFormat.Jpeg)
            MRB(3).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_licenses, 300, 90, System.Drawing.Imaging.ImageFormat.Jpeg)
            MRB(4).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.Button_Exit, 150, 50, System.Drawing.Imaging.ImageFormat.Jpeg)
            MRB(5).TextureX = MRLib.Load_Texture_Stream(MRDevice, My.Resources.menu_Return, 150, 50, System.Drawing.Imaging.ImageFormat.Jpeg)
            MRG.Load_Game_sprite(MRDevice)
        Catch ce As Exception
            ' Any failed load shows the memory message and ends the application, so no screen ever
            ' runs with a texture missing.
            Close_Directx(True)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' After the buttons exist, a 1 ms timer is switched on so that GameRender is called again and
    ''' again, together with the OnPaint loop.
    ''' </summary>
    Sub Button_Setup()
        For bb As Integer = 0 To 5
            MRB(bb) = New MRFruttaDolce_Main.MRButton
        Next
        ResetButtons()
        Timer1.Enabled = True
        Timer1.Interval = 1
    End Sub

    ''' <summary>
    ''' Returns to the menu and puts the four main buttons back off their rest position: even ones
    ''' at X=-205, odd ones at 395. GameRender then slides both to X=95 in steps of 15, which takes
    ''' 20 frames (300/15). When Check_shareware() returns -1, button 3 is hidden and buttons 1 and
    ''' 2 move to Y=305 and 470, so three buttons share the height that four use otherwise. Buttons
    ''' 4 and 5 share the spot (8,580).
    ''' </summary>
    Sub ResetButtons()
        MainScreen = 0
        'Check Shareware
        If Check_shareware() <> -1 Then
            MRB(0).SetButton(-205, 140, 300, 90, True)
            MRB(1).SetButton(395, 250, 300, 90, True)
            MRB(2).SetButton(-205, 360, 300, 90, True)
            MRB(3).SetButton(395, 470, 300, 90, True)
            MRB(4).SetButton(8, 580, 150, 50, True)
            MRB(5).SetButton(8, 580, 150, 50, True)
        Else
            MRB(0).SetButton(-205, 140, 300, 90, True)
            MRB(1).SetButton(395, 305, 300, 90, True)
            MRB(2).SetButton(-205, 470, 300, 90, True)
            MRB(3).SetButton(395, 470, 300, 90, False)
            MRB(4).SetButton(8, 580, 150, 50, True)
            MRB(5).SetButton(8, 580, 150, 50, True)
        End If
    End Sub
#End Region

#Region "Main Render Application"
    ''' <summary>
    ''' Used both for failures (mes=True shows the memory message) and for the normal Exit button
    ''' (mes=False). Each texture is disposed and then set to Nothing, then the game sprites and the
    ''' device go, the timer stops and the application exits.
    ''' </summary>
    Sub Close_Directx(ByVal mes As Boolean)
        If mes Then
            MsgBox("MRFruttaDolce needs more memory", MsgBoxStyle.Critical, "MRFruttaDolce")
        End If

        If MRBackMenu IsNot Nothing Then
            MRBackMenu.Dispose()
        End If
        MRBackMenu = Nothing
        If MRBackGame IsNot Nothing Then
            MRBackGame.Dispose()
        End If
        MRBackGame = Nothing
        If ButEmpty IsNot Nothing Then
            ButEmpty.Dispose()
        End If
        ButEmpty = Nothing
        If ButCanc IsNot Nothing Then
            ButCanc.Dispose()
        End If
        ButCanc = Nothing
        If ButOK IsNot Nothing Then
            ButOK.Dispose()
        End If
        ButOK = Nothing
        ' If a failure came before Button_Setup, the MRB elements are still Nothing and reading
        ' TextureX throws. The empty Catch lets the game sprites and the device still be released.
        Try
            For xp As Integer = 0 To 5
                If MRB(xp).TextureX IsNot Nothing Then
                    MRB(xp).TextureX.Dispose()
                End If
                MRB(xp) = Nothing
            Next
        Catch ce As Exception
        End Try
        MRG.Unload_sprites()
        If MRDevice IsNot Nothing Then
            MRDevice.Dispose()
        End If
        MRDevice = Nothing
        Timer1.Enabled = False
        Application.Exit()

    End Sub
    ''' <summary>
    ''' Called once from InitializeGraphics with sender set to the device; it holds no work.
    ''' </summary>
    Private Sub OnCreateDevice(ByVal sender As Object, ByVal e As EventArgs)
    End Sub 'OnCreateDevice

    ''' <summary>
    ''' Runs once at start-up and again on every DeviceReset event, since a reset device loses its
    ''' render states. Culling is turned off so quads are drawn whatever their winding.
    ''' </summary>
    Private Sub OnResetDevice(ByVal sender As Object, ByVal e As EventArgs)

        Dim resetDevice As Device = CType(sender, Device)
        ' Culling can be switched on for 3d rendering
        resetDevice.RenderState.CullMode = Cull.None
    End Sub 'OnResetDevice

    ''' <summary>
    ''' Draws a frame and then invalidates at once, which queues another paint, so painting keeps
    ''' driving rendering on its own.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        GameRender()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Left empty so Windows Forms never erases the form between frames, which would flicker over
    ''' the Direct3D output.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    ''' <summary>
    ''' Draws one whole frame: clear, background, button animation, the content of the current
    ''' screen, the menu buttons, and on screen 5 the game layer, all between BeginScene and
    ''' EndScene and then Present. Any exception stops the timer and closes the program with the
    ''' memory message.
    ''' </summary>
    Sub GameRender()
        Try

            MRDevice.BeginScene()
            MRDevice.Clear(ClearFlags.Target, Color.Black, 1.0F, 0)
            MRsprite.Begin(SpriteFlags.AlphaBlend)
            If MainScreen = 5 Then
                MRsprite.Draw(MRBackGame, Vector3.Empty, New Vector3(0, 0, 0), Color.White.ToArgb)
            Else
                MRsprite.Draw(MRBackMenu, Vector3.Empty, New Vector3(0, 0, 0), Color.White.ToArgb)
            End If
            'Gestione animazioni bottoni
            If MainScreen = 0 Or MainScreen = 1 Then
                For xx As Integer = 0 To 3
                    If MRB(xx).X < 95 Then MRB(xx).X += 15
                    If MRB(xx).X > 95 Then MRB(xx).X -= 15
                Next
                'Test Shareware
                If License.ck1 = False Then
                    If Check_shareware() > 0 Then
                        d3dFont_Med.DrawText(MRsprite, "Shareware (" & Check_shareware() & " days left!)", New Rectangle(0, 100, 480, 60), DrawTextFormat.Center, Color.White)
                    ElseIf Check_shareware() = 0 Then
                        d3dFont_Med.DrawText(MRsprite, "Shareware version expired!!!", New Rectangle(0, 100, 480, 60), DrawTextFormat.Center, Color.White)
                    End If
                End If
            ElseIf MainScreen <> 5 Then
                ' Away from the menu, even buttons leave to the left and odd ones to the right, 45
                ' px per frame. From 95, nine steps end at -310 or 500, outside the 480-pixel
                ' width used for the text rectangles.
                For xx As Integer = 0 To 3
                    If xx Mod 2 = 0 Then
                        If MRB(xx).X > -305 Then MRB(xx).X -= 45
                    Else
                        If MRB(xx).X < 495 Then MRB(xx).X += 45
                    End If
                Next
            End If
            Select Case MainScreen
                Case 2
                    d3dFont_Med.DrawText(MRsprite, "SCORES", New Rectangle(0, 150, 480, 60), DrawTextFormat.Center, Color.White)
                    Dim MRTXT As String
                    Dim STR() As String
                    ' At most ten rows are shown (MM capped at 9). An empty list gives MM=-1, so
                    ' the loop does not run. Each entry is split on "|" into score, level and a
                    ' third field that is drawn as it is, so every entry needs at least three
                    ' fields.
                    Dim MM As Integer = MRSCores.lscore.Count - 1
                    If MM > 9 Then MM = 9
                    For xx As Integer = 0 To MM
                        STR = MRSCores.lscore.Item(xx).ToString.Split(CChar("|"))
                        MRTXT = STR(0)
                        ' Each string is drawn twice, dark blue 2 px lower and to the right and
                        ' then white, to give a drop shadow. Row xx sits at Y=249+30*xx, so row 9
                        ' is at 519.
                        d3dFont_Med.DrawText(MRsprite, "Score:" & MRTXT, 21, 251 + xx * 30, Color.DarkBlue)
                        d3dFont_Med.DrawText(MRsprite, "Score:" & MRTXT, 19, 249 + xx * 30, Color.White)

                        MRTXT = STR(1)
                        d3dFont_Med.DrawText(MRsprite, "Lev:" & MRTXT, 191, 251 + xx * 30, Color.DarkBlue)
                        d3dFont_Med.DrawText(MRsprite, "Lev:" & MRTXT, 189, 249 + xx * 30, Color.White)

                        MRTXT = STR(2)
                        d3dFont_Med.DrawText(MRsprite, MRTXT, 321, 251 + xx * 30, Color.DarkBlue)
                        d3dFont_Med.DrawText(MRsprite, MRTXT, 319, 249 + xx * 30, Color.White)
                    Next
                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), Color.White.ToArgb)
                Case 3
                    d3dFont_Med.DrawText(MRsprite, "Information", New Rectangle(0, 150, 480, 60), DrawTextFormat.Center, Color.White)

                    d3dFont_Med.DrawText(MRsprite, My.Resources.String_Information, New Rectangle(2, 202, 480, 400), DrawTextFormat.Center, Color.DarkBlue)
                    d3dFont_Med.DrawText(MRsprite, My.Resources.String_Information, New Rectangle(0, 200, 480, 400), DrawTextFormat.Center, Color.White)
                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), Color.White.ToArgb)
                Case 4
                    d3dFont_BIG.DrawText(MRsprite, "License", New Rectangle(0, 150, 480, 60), DrawTextFormat.Center, Color.White)

                    d3dFont_BIG.DrawText(MRsprite, License.STR_License, New Rectangle(0, 190, 480, 60), DrawTextFormat.Center, Color.White)
                    ' The keypad is 4 rows by 6 columns, so 24 keys. Key numbers 0-9 show as
                    ' digits and 10-23 as Chr(65+n-10), that is A to N. Cells are 55x55 at
                    ' (50+65*jj, 270+60*ii), and License_manage must use the same grid for clicks
                    ' to match.
                    Dim xxLicence As Integer = 0
                    For ii As Integer = 0 To 3
                        For jj As Integer = 0 To 5
                            Dim MRVX As String
                            If xxLicence < 10 Then
                                MRVX = CStr(xxLicence)
                            Else
                                MRVX = CStr(Chr(65 + (xxLicence - 10)))
                            End If
                            MRsprite.Draw(ButEmpty, Vector3.Empty, New Vector3(50 + jj * 65, 270 + ii * 60, 0), Color.White.ToArgb)
                            d3dFont_BIG.DrawText(MRsprite, MRVX, New Rectangle(50 + jj * 65, 270 + ii * 60, 55, 55), DrawTextFormat.Center, Color.White)
                            xxLicence += 1
                        Next
                    Next
                    ' The cancel key at (50,520) deletes the last typed character; the OK key at
                    ' (320,520) saves the code and returns to the menu.
                    MRsprite.Draw(ButCanc, Vector3.Empty, New Vector3(50, 520, 0), Color.White.ToArgb)
                    MRsprite.Draw(ButOK, Vector3.Empty, New Vector3(320, 520, 0), Color.White.ToArgb)
                    d3dFont_BIG.DrawText(MRsprite, "OK", New Rectangle(320, 520, 116, 55), DrawTextFormat.Center, Color.White)
                    MRsprite.Draw(MRB(5).TextureX, Vector3.Empty, New Vector3(MRB(5).X, MRB(5).y, 0), Color.White.ToArgb)
            End Select
            ' Button 5 is left out here because screens 2 to 4 draw it themselves, and button 4
            ' (Exit) shows only on the menu, as it shares button 5's place.
            If MainScreen < 5 Then
                For xx As Integer = 0 To 4
                    If MRB(xx).visible And (xx < 4 Or MainScreen < 2) Then
                        MRsprite.Draw(MRB(xx).TextureX, Vector3.Empty, New Vector3(MRB(xx).X, MRB(xx).y, 0), Color.White.ToArgb)
                    End If
                Next
            End If
            ' The menu sprite batch must end before the game sprite begins, because only one batch
            ' is drawn at a time here.
            MRsprite.End()
            If MainScreen = 5 Then
                MRSPrite_Obj.Begin(SpriteFlags.AlphaBlend)
                MRG.PaintGame(MRSPrite_Obj)
                MRSPrite_Obj.End()
            End If

            MRDevice.EndScene()
            MRDevice.Present()

        Catch ce As Exception
            Timer1.Enabled = False
            Close_Directx(True)
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        GameRender()
    End Sub
#End Region

    ''' <summary>
    ''' Handled on every screen, not only in the game. Right and Left move the target column Ball_X1
    ''' by 40 px, clamped to 0..440. If the target is behind the ball, it first snaps to Ball_X:
    ''' with Ball_X=120 and Ball_X1=80, Right gives 120+40=160. F23 fires a shot.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal keyg As KeyEventArgs)
        Check_out_Situation()
        If keyg.KeyData = Keys.Right Then
            If MRG.Ball_X1 < MRG.Ball_X Then MRG.Ball_X1 = MRG.Ball_X
            MRG.Ball_X1 += 40
            If MRG.Ball_X1 > 440 Then MRG.Ball_X1 = 440
        End If
        If keyg.KeyData = Keys.Left Then
            If MRG.Ball_X1 > MRG.Ball_X Then MRG.Ball_X1 = MRG.Ball_X
            MRG.Ball_X1 -= 40
            If MRG.Ball_X1 < 0 Then MRG.Ball_X1 = 0
        End If
        If keyg.KeyData = (Keys.F23) Then MRG.shoot()
    End Sub 'OnKeyDown
    ''' <summary>
    ''' Draws a frame first, then on the menu hit-tests buttons 0 to 4 at their current, possibly
    ''' still sliding, positions. The first hit wins and ends the handler. New Game goes to the
    ''' license screen instead of the game when Check_shareware() returns 0.
    ''' </summary>
    Private Sub MRFruttaDolce_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim MRx As Integer = e.X
        Dim MRy As Integer = e.Y
        GameRender()
        If MainScreen = 0 Or MainScreen = 1 Then
            For xx As Integer = 0 To 4
                If MR_CheckRect(MRx, MRy, MRB(xx).X, MRB(xx).y, MRB(xx).X + MRB(xx).width, MRB(xx).y + MRB(xx).Height) Then
                    Select Case xx
                        Case 0
                            'Controllo licenza
                            If Check_shareware() = 0 Then
                                MainScreen = 4
                                GameRender()
                            Else
                                MainScreen = 5
                                MRG.Start_Game()
                            End If
                        Case 1
                            MRSCores.Load_Score()
                            MainScreen = 2
                            GameRender()
                        Case 2
                            MainScreen = 3
                            GameRender()
                        Case 3
                            MainScreen = 4
                            GameRender()
                        Case 4
                            Call Close_Directx(False)
                    End Select
                    Exit Sub
                End If
            Next
        End If
        ' Screens 2, 3 and 4 each leave through button 5. On screen 4, a click that misses it is
        ' passed on to the keypad handling.
        Select Case MainScreen
            Case 2 'Score
                If MR_CheckRect(MRx, MRy, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) Then
                    Call ResetButtons()
                    GameRender()
                    Exit Sub
                End If
            Case 3 'Info
                If MR_CheckRect(MRx, MRy, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) Then
                    'Save settings
                    Call ResetButtons()
                    SaveSettings()
                    GameRender()
                    Exit Sub
                End If
            Case 4
                If MR_CheckRect(MRx, MRy, MRB(5).X, MRB(5).y, MRB(5).X + MRB(5).width, MRB(5).y + MRB(5).Height) Then
                    'Save settings
                    Call ResetButtons()
                    SaveSettings()
                    GameRender()
                    Exit Sub
                End If
                Call License_manage(MRx, MRy)
            Case 5 'Game Zone
                ' In the game, a tap above Y=550 snaps the target to a 40-pixel column and shoots:
                ' MRx=173 gives Int(4.325)*40=160. The fixed rectangles below start a new level or
                ' quit, and quitting sets status 4 and records the score and level.
                If MRy < 550 Then
                    MRG.Ball_X1 = CInt(Int(MRx / 40) * 40)
                    MRG.shoot()
                End If
                If MRG.Get_GameStatus = 6 Then MRG.Set_Pause()
                Call Check_out_Situation()
                If MR_CheckRect(MRx, MRy, 289, 540, 387, 630) Then
                    MRG.NewLevel()
                End If
                If MR_CheckRect(MRx, MRy, 397, 605, 470, 630) Then 'Quit
                    MRG.GameStatus = 4
                    Call MRSCores.Add_Score(MRG.Punti, MRG.levelX)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Called from both key and mouse input. Game status 4 returns to the menu only while
    ''' GameStatus_counter is below 10, and status 3 moves on to the next level.
    ''' </summary>
    Sub Check_out_Situation()
        If MRG.Get_GameStatus() = 4 AndAlso MRG.GameStatus_counter < 10 Then
            MainScreen = 0
        ElseIf MRG.Get_GameStatus() = 3 Then
            MRG.NewLevel()
        End If
    End Sub

    ''' <summary>
    ''' Repeats the keypad grid from GameRender and appends the character of any key hit to
    ''' STR_License. Cancel removes the last character only when the string is not empty. OK saves
    ''' and returns to the menu; any other click keeps at most the first 14 characters, so a 15th
    ''' key is dropped right away.
    ''' </summary>
    Sub License_manage(ByVal XO As Integer, ByVal YO As Integer)
        Dim MRXX As Integer = 0
        For yy As Integer = 0 To 3
            For xx As Integer = 0 To 5
                Dim MRVX As String
                If MRXX < 10 Then
                    MRVX = CStr(MRXX)
                Else
                    MRVX = CStr(Chr(65 + (MRXX - 10)))
                End If
                If MR_CheckRect(XO, YO, 50 + xx * 65, 270 + yy * 60, 50 + xx * 65 + 55, 270 + yy * 60 + 55) Then
                    STR_License &= MRVX
                End If
                MRXX += 1
            Next
        Next
        If MR_CheckRect(XO, YO, 50, 520, 105, 575) AndAlso STR_License <> "" Then
            STR_License = STR_License.Remove(STR_License.Length - 1, 1)
        End If
        If MR_CheckRect(XO, YO, 320, 520, 436, 575) Then
            SaveSettings()
            ResetButtons()
            GameRender()
        Else
            If STR_License <> "" Then
                If STR_License.Length > 14 Then
                    STR_License = STR_License.Remove(14, STR_License.Length - 14)
                End If
            End If
            GameRender()
        End If
    End Sub

    ''' <summary>
    ''' Missing file leaves STR_License empty. Every line is split on "|", and a line whose first
    ''' field is "License" sets the code to its second field, so a later such line replaces an
    ''' earlier one.
    ''' </summary>
    Sub LoadSettings()
        Dim NamePath As String = MRLib.GetAPP_Path() & "\MRmlSettings"
        STR_License = ""
        If IO.File.Exists(NamePath) = False Then Exit Sub
        Dim sr As IO.StreamReader = New IO.StreamReader(NamePath)

        While (sr.EndOfStream = False)
            Dim MRStr As String = sr.ReadLine()
            Dim aa() As String = MRStr.Split(CChar("|"))
            If aa(0) = "License" Then STR_License = aa(1)
        End While
        sr.Close()
    End Sub
    ''' <summary>
    ''' The file is deleted and written again with the single line "License|&lt;code&gt;", so any
    ''' other lines it held are lost; LoadSettings reads this same format back.
    ''' </summary>
    Sub SaveSettings()
        Dim NamePath As String = MRLib.GetAPP_Path() & "\MRmlSettings"
        If IO.File.Exists(NamePath) = True Then IO.File.Delete(NamePath)
        Dim sr As IO.StreamWriter = New IO.StreamWriter(NamePath)
        sr.WriteLine("License|" & STR_License)
        sr.Close()
    End Sub


End Class
