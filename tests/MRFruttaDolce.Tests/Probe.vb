Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the real form as a user would, with its mouse and key events, and reads the state
''' that the screens show.
''' </summary>
Module Probe

    Function Field(ByVal obj As Object, ByVal name As String) As Object
        Return obj.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(obj)
    End Function

    Sub SetField(ByVal obj As Object, ByVal name As String, ByVal value As Object)
        obj.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(obj, value)
    End Sub

    Function Screen(ByVal frm As MRFruttaDolce) As Integer
        Return CInt(Field(frm, "MainScreen"))
    End Function

    Function Game(ByVal frm As MRFruttaDolce) As Game_Structure
        Return CType(Field(frm, "MRG"), Game_Structure)
    End Function

    Function Buttons(ByVal frm As MRFruttaDolce) As MRFruttaDolce_Main.MRButton()
        Return CType(Field(frm, "MRB"), MRFruttaDolce_Main.MRButton())
    End Function

    Sub Tap(ByVal frm As MRFruttaDolce, ByVal x As Integer, ByVal y As Integer)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    Sub Press(ByVal frm As MRFruttaDolce, ByVal key As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frm, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>
    ''' Starts the program as Main does, by default with no scores or settings file, and lets the
    ''' menu slide in.
    ''' </summary>
    Function StartMenu(Optional ByVal fresh As Boolean = True) As MRFruttaDolce
        If fresh Then
            IO.File.Delete(Score_Path())
            IO.File.Delete(GetAPP_Path() & "\MRmlSettings")
        End If
        Dim frm As New MRFruttaDolce()
        Assert.True(frm.InitializeGraphics())
        ' The test draws each frame itself, and no tick may reach a form that it has disposed.
        frm.Timer1.Enabled = False
        For i As Integer = 1 To 20
            frm.GameRender()
        Next
        Return frm
    End Function

    ''' <summary>
    ''' Taps New game. Returns False, on the licence keypad, once the trial has run out; else
    ''' plays through the level's start screen.
    ''' </summary>
    Function StartGame(ByVal frm As MRFruttaDolce) As Boolean
        Tap(frm, 200, 180)
        If Check_shareware() = 0 Then
            Assert.Equal(4, Screen(frm))
            Return False
        End If
        Assert.Equal(5, Screen(frm))
        While Game(frm).GameStatus = 1
            frm.GameRender()
        End While
        Return True
    End Function

End Module
