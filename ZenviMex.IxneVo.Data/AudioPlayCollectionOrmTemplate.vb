' Keeps a typed list of AudioPlay records and adds lookup, filter and sort helpers on top of the
' OrmLib collection base. Items get in only through Add, and the indexer can read but not write.
' Find methods scan in list order and return the first item that Match accepts. Filter methods
' copy every accepted item into a new AudioPlayCollection. Sort methods reorder this collection in
' place and return it, so sorting before a Find changes which item is found.
Imports OrmLib

<TypedCollectionAttribute(GetType(AudioPlay))> Public MustInherit Class AudioPlayCollectionOrmTemplate
    Inherits CollectionTemplate

    Public Sub New()
        ' Passes the element type to the base, matching the TypedCollectionAttribute on the class.
        MyBase.New(GetType(AudioPlay))
    End Sub

    Default Public Shadows Property MyProperty(ByVal Index As Integer) As AudioPlay
        Get
            Return CType(List.Item(Index), AudioPlay)
        End Get
        Set(ByVal Value As AudioPlay)
            ' Replacing an item by index is refused so that every insertion goes through Add;
            ' reading by index still works.
            Throw New NotSupportedException("Please use the Add() method.")
        End Set
    End Property


    Public Function FilterBy(ByVal propertyName As String, ByVal searchValue As Object) As AudioPlayCollection
        Return FilterBy(propertyName, searchValue, CompareType.Equal)
    End Function

    Public Function FilterBy(ByVal propertyName As String, ByVal searchValue As Object, ByVal comparer As CompareType) As AudioPlayCollection
        Dim currentAudioPlay As AudioPlay
        Dim results As New AudioPlayCollection

        For Each currentAudioPlay In Me.List
            ' Reads the property by name through AudioPlay's default indexer and hands that value,
            ' with searchValue, to the base Match under the chosen CompareType.
            If Match(comparer, currentAudioPlay(propertyName), searchValue) Then
                results.Add(currentAudioPlay)
            End If
        Next
        ' The result's Parent is not set here, unlike in FilterByAudioID and FilterByPlayDate.
        Return results
    End Function

    Public Function SortBy(ByVal propertyName As String) As AudioPlayCollection
        Return SortBy(propertyName, SortDirection.Ascending)
    End Function

    Public Function SortBy(ByVal propertyName As String, ByVal sortDirection As SortDirection) As AudioPlayCollection
        ' Sorts this collection itself, not a copy; descending order comes from reversing the
        ' ascending result, e.g. 3,1,2 becomes 1,2,3 and then 3,2,1.
        Me.InnerList.Sort(New ObjectPropertyComparer(propertyName))
        If sortDirection = SortDirection.Descending Then
            Me.InnerList.Reverse()
        End If
        ' Returning Me lets calls chain, but the caller's own collection has already been
        ' reordered.
        Return Me
    End Function

    Public Function FindBy(ByVal propertyName As String, ByVal searchValue As Object) As AudioPlay
        Return FindBy(propertyName, searchValue, CompareType.Equal)
    End Function

    Public Function FindBy(ByVal propertyName As String, ByVal searchValue As Object, ByVal comparer As CompareType) As AudioPlay
        Dim currentAudioPlay As AudioPlay

        ' Scans in the current list order, so after a sort the first match depends on that order;
        ' an empty list or no match gives Nothing.
        For Each currentAudioPlay In Me.List
            If Match(comparer, currentAudioPlay(propertyName), searchValue) Then
                Return currentAudioPlay
            End If
        Next
        Return Nothing
    End Function

    Public Function Add(ByVal newAudioPlay As AudioPlay) As Int32
        ' Returns the index the new item took in the list.
        Return Me.List.Add(newAudioPlay)
    End Function


    Public Function FindByAudioID(ByVal searchValue As Int32) As AudioPlay
        Return FindByAudioID(searchValue, CompareType.Equal)
    End Function

    Public Function FindByAudioID(ByVal searchValue As Int32, ByVal comparer As CompareType) As AudioPlay
        Dim currentAudioPlay As AudioPlay

        For Each currentAudioPlay In Me.List
            If Match(comparer, currentAudioPlay.AudioID, searchValue) Then
                Return currentAudioPlay
            End If
        Next
        Return Nothing
    End Function

    Public Function FindByAudioID(ByVal searchValue As String) As AudioPlay
        ' Int32.Parse throws on text that is not an integer and on Nothing, so callers must pass
        ' digits such as "42".
        Return FindByAudioID(Int32.Parse(searchValue), CompareType.Equal)
    End Function

    Public Function FindByAudioID(ByVal searchValue As String, ByVal comparer As CompareType) As AudioPlay
        Return FindByAudioID(Int32.Parse(searchValue), comparer)
    End Function


    Public Function FindByPlayDate(ByVal searchValue As DateTime) As AudioPlay
        Return FindByPlayDate(searchValue, CompareType.Equal)
    End Function

    Public Function FindByPlayDate(ByVal searchValue As DateTime, ByVal comparer As CompareType) As AudioPlay
        Dim currentAudioPlay As AudioPlay

        For Each currentAudioPlay In Me.List
            If Match(comparer, currentAudioPlay.PlayDate, searchValue) Then
                Return currentAudioPlay
            End If
        Next
        Return Nothing
    End Function

    Public Function FindByPlayDate(ByVal searchValue As String) As AudioPlay
        ' DateTime.Parse reads the text with the current culture, so the same string can give
        ' different dates on differently configured machines; text it cannot parse throws.
        Return FindByPlayDate(DateTime.Parse(searchValue), CompareType.Equal)
    End Function

    Public Function FindByPlayDate(ByVal searchValue As String, ByVal comparer As CompareType) As AudioPlay
        Return FindByPlayDate(DateTime.Parse(searchValue), comparer)
    End Function


    Public Function FilterByAudioID(ByVal searchValue As Int32) As AudioPlayCollection
        Return FilterByAudioID(searchValue, CompareType.Equal)
    End Function

    Public Function FilterByAudioID(ByVal searchValue As Int32, ByVal comparer As CompareType) As AudioPlayCollection
        Dim currentAudioPlay As AudioPlay
        Dim results As New AudioPlayCollection

        For Each currentAudioPlay In Me.List
            If Match(comparer, currentAudioPlay.AudioID, searchValue) Then
                results.Add(currentAudioPlay)
            End If
        Next
        ' The filtered copy takes this collection's Parent, so it stays tied to the same owner.
        results.Parent = Me.Parent
        Return results
    End Function

    Public Function FilterByAudioID(ByVal searchValue As String) As AudioPlayCollection
        Return FilterByAudioID(Int32.Parse(searchValue), CompareType.Equal)
    End Function

    ''' <summary>
    ''' Being Private, this overload can't be reached from outside code; callers that have text and
    ''' a comparer must parse the value and call the typed overload.
    ''' </summary>
    Private Function FilterByAudioID(ByVal searchValue As String, ByVal comparer As CompareType) As AudioPlayCollection
        Return FilterByAudioID(Int32.Parse(searchValue), comparer)
    End Function

    Public Function FilterByPlayDate(ByVal searchValue As DateTime) As AudioPlayCollection
        Return FilterByPlayDate(searchValue, CompareType.Equal)
    End Function

    Public Function FilterByPlayDate(ByVal searchValue As DateTime, ByVal comparer As CompareType) As AudioPlayCollection
        Dim currentAudioPlay As AudioPlay
        Dim results As New AudioPlayCollection

        For Each currentAudioPlay In Me.List
            If Match(comparer, currentAudioPlay.PlayDate, searchValue) Then
                results.Add(currentAudioPlay)
            End If
        Next
        ' The PlayDate filter copies Parent to its result just as the AudioID filter does.
        results.Parent = Me.Parent
        Return results
    End Function

    Public Function FilterByPlayDate(ByVal searchValue As String) As AudioPlayCollection
        Return FilterByPlayDate(DateTime.Parse(searchValue), CompareType.Equal)
    End Function

    Private Function FilterByPlayDate(ByVal searchValue As String, ByVal comparer As CompareType) As AudioPlayCollection
        Return FilterByPlayDate(DateTime.Parse(searchValue), comparer)
    End Function


    Public Function SortByAudioID(ByVal sortDirection As SortDirection) As AudioPlayCollection
        ' Same in-place sort and reversal as SortBy, with the property name fixed.
        Me.InnerList.Sort(New ObjectPropertyComparer("AudioID"))
        If sortDirection = SortDirection.Descending Then
            Me.InnerList.Reverse()
        End If
        Return Me
    End Function

    Public Function SortByPlayDate(ByVal sortDirection As SortDirection) As AudioPlayCollection
        ' Sorts on PlayDate through the same by-name comparer, so it also reorders this collection
        ' rather than a copy.
        Me.InnerList.Sort(New ObjectPropertyComparer("PlayDate"))
        If sortDirection = SortDirection.Descending Then
            Me.InnerList.Reverse()
        End If
        Return Me
    End Function


End Class ' Class AudioPlayCollectionOrmTemplate
