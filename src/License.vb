' Decides trial status and offers a point-in-rectangle test. Check_shareware returns -1 when ck1
' accepts STR_License. Otherwise it records the first-run date in the registry and returns the
' trial days left.
Imports Microsoft.Win32

Module License

    Public STR_License As String
    Function Check_shareware() As Integer
        If ck1() = False Then
            Dim yk1 As RegistryKey = Nothing
            Dim xRegistry As String = "Software\\Microsoft"
            Dim dt1 As Date
            Dim dt2 As Date
            ' Opens the key under LocalMachine with write access so the first-run date can be
            ' stored in it.
            yk1 = Registry.LocalMachine.OpenSubKey(xRegistry, True)
            If yk1.GetValue("MRFruttaDolce") Is Nothing Then
                Dim newdata As Date = Today
                yk1.SetValue("MRFruttaDolce", Today)
            End If
            dt1 = yk1.GetValue("MRFruttaDolce")
            dt2 = Today
            Dim days As Integer = DateDiff(DateInterval.Day, dt1, dt2)
            ' Allows one day: the first-run date gives 1, and any later date gives 0 because
            ' negatives are raised to 0.
            days = 1 - days
            If days < 0 Then days = 0
            Check_shareware = days
        Else
            Check_shareware = -1
        End If

    End Function

    Function ck1() As Boolean

        ' True only when STR_License exactly equals this fixed string.
        If STR_License = "LICENSE_KEY_PLACEHOLDER" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Inclusive test of whether point (x1, y1) lies within the rectangle spanning (xa, ya) to (xb,
    ''' yb).
    ''' </summary>
    Function MR_CheckRect(ByVal x1 As Integer, ByVal y1 As Integer, ByVal xa As Integer, ByVal ya As Integer, ByVal xb As Integer, ByVal yb As Integer) As Boolean
        If x1 >= xa And x1 <= xb Then
            If y1 >= ya And y1 <= yb Then
                MR_CheckRect = True
                Exit Function
            End If
        End If
        MR_CheckRect = False
    End Function

End Module
