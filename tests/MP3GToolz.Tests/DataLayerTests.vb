Imports Xunit
Imports OrmLib
Imports ZenviMex.IxneVo.Data

Public Class DataLayerTests

    <Fact>
    Public Sub GetDJMusicWritesTheCriteriaIntoTheSelect()
        ' An empty connection string: these tests look only at the SQL the manager writes and the
        ' rows in its DataSet.
        Dim manager As New DataManager("")
        manager.QueryCriteria.And(JoinPath.DJMusic.Columns.Filename, "O'Brien.mp3", MatchType.Exact)
        manager.QueryCriteria.And(JoinPath.DJMusic.Columns.FilePath, "\Music", MatchType.StartsWith)
        ' No server here: the call stops at opening the connection, after the query is written.
        Assert.Throws(Of InvalidOperationException)(Function() manager.GetDJMusic())
        ' The apostrophe is doubled inside an N'' literal, StartsWith becomes LIKE with a trailing
        ' %, and the two criteria are joined by AND, laid out with tabs and line feeds.
        Assert.Contains("FROM	[DJMusic] [DJMusic]" & vbLf & vbTab & "WHERE	(([DJMusic].[Filename] = N'O''Brien.mp3'" & vbLf & vbTab & "AND	[DJMusic].[FilePath] LIKE N'\Music%') )", manager.LastQueryText)
    End Sub

    <Fact>
    Public Sub CommitAllDebugWritesInsertThenUpdateThenDelete()
        Dim manager As New DataManager("")
        Dim song As DJMusic = manager.NewDJMusic("\Music", "a.mp3")
        song.Title = "First"
        song.BPM = 120
        ' Returns the statements as text; columns never set are written as "default".
        Dim sql As String = manager.CommitAllDebug()
        Assert.Contains("INSERT	[DJMusic] ([FilePath], [Filename], [Title], [Artist]", sql)
        Assert.Contains("VALUES	( N'\Music', N'a.mp3', N'First', default", sql)
        Assert.Contains(", 120, default", sql)
        ' The debug commit writes nothing, so the changes are accepted here as a real commit does.
        manager.DataSet.AcceptChanges()
        song.Title = "Second"
        ' Only the changed column goes into SET, and the row is picked by IncNo.
        Assert.StartsWith("UPDATE	[DJMusic]" & vbLf & "SET	[Title] = N'Second'" & vbLf & "WHERE	[IncNo] = " & song.IncNo, manager.CommitAllDebug())
        manager.DataSet.AcceptChanges()
        manager.DataSet.Tables("DJMusic").Rows(0).Delete()
        ' The deleted row is also picked by its IncNo.
        Assert.StartsWith("DELETE FROM [DJMusic] WHERE [IncNo] = " & song.IncNo, manager.CommitAllDebug())
    End Sub

    <Fact>
    Public Sub GetDJMusicFromDataSetFindsTheRowByIncNo()
        Dim manager As New DataManager("")
        manager.NewDJMusic("\Music", "a.mp3")
        Dim second As DJMusic = manager.NewDJMusic("\Music", "b.mp3")
        ' New rows get an IncNo as they are made, and the lookup finds the second of two.
        Assert.Equal("b.mp3", manager.GetDJMusicFromDataSet(second.IncNo).Filename)
        ' No row has IncNo 1, so the lookup gives Nothing.
        Assert.Null(manager.GetDJMusicFromDataSet(1))
    End Sub

    <Fact>
    Public Sub GetAudioPlayFromDataSetFindsThePlayByTrackAndTime()
        Dim manager As New DataManager("")
        Dim played As Date = #1/2/2026 10:00:00 PM#
        manager.NewAudioPlay(1).PlayDate = played
        manager.NewAudioPlay(2).PlayDate = played
        ' Both rows share the play time, so the AudioID is what tells them apart; a third AudioID
        ' finds nothing.
        Assert.Equal(2, manager.GetAudioPlayFromDataSet(2, played).AudioID)
        Assert.Null(manager.GetAudioPlayFromDataSet(3, played))
    End Sub

    <Fact>
    Public Sub CollectionFindsFiltersAndSorts()
        Dim manager As New DataManager("")
        Dim titles() As String = {"Beta", "Alpha", "Gamma"}
        Dim bpms() As Short = {100, 120, 140}
        For i As Integer = 0 To 2
            Dim song As DJMusic = manager.NewDJMusic("\Music", titles(i) & ".mp3")
            song.Title = titles(i)
            song.BPM = bpms(i)
        Next
        Dim songs As DJMusicCollection = manager.GetDJMusicCollectionFromDataSet()
        ' "alpha.mp3" finds the row stored as "Alpha.mp3".
        Assert.Equal("Alpha", songs.FindByFilename("alpha.mp3").Title)
        Dim fast As DJMusicCollection = songs.FilterByBPM(120, CompareType.GreaterOrEqual)
        ' The filter keeps collection order: of Beta 100, Alpha 120 and Gamma 140, Alpha and Gamma
        ' pass.
        Assert.Equal({"Alpha", "Gamma"}, {fast(0).Title, fast(1).Title})
        ' Greater leaves out the 120 row, so only Gamma passes.
        Assert.Equal(1, songs.FilterByBPM(120, CompareType.Greater).Count)
        Assert.Equal("Beta", songs.FilterBy("BPM", 100)(0).Title)
        ' Sorts the collection in place, which the next line reads back.
        songs.SortByTitle(SortDirection.Descend)
        Assert.Equal({"Gamma", "Beta", "Alpha"}, {songs(0).Title, songs(1).Title, songs(2).Title})
    End Sub

End Class
