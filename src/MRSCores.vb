Module MRSCores

    ''' <summary>
    ''' Entries "score|level|date", best score first.
    ''' </summary>
    Public lscore As New ArrayList

    Function Score_Path() As String
        Return GetAPP_Path() & "\MRScores"
    End Function

    ''' <summary>
    ''' Reads the scores file. No file gives an empty list.
    ''' </summary>
    Sub Load_Score()
        lscore.Clear()
        If IO.File.Exists(Score_Path()) = False Then Exit Sub
        lscore.AddRange(IO.File.ReadAllLines(Score_Path()))
    End Sub

    ''' <summary>
    ''' Puts a new entry with today's date after every entry with the same or a higher score, then
    ''' writes the file.
    ''' </summary>
    Sub Add_Score(ByVal points As Integer, ByVal level As Integer)
        Load_Score()
        Dim pos As Integer = 0
        While pos < lscore.Count AndAlso CInt(lscore(pos).ToString.Split("|"c)(0)) >= points
            pos += 1
        End While
        lscore.Insert(pos, points & "|" & level & "|" & Today.ToShortDateString)
        IO.File.WriteAllLines(Score_Path(), CType(lscore.ToArray(GetType(String)), String()))
    End Sub

End Module
