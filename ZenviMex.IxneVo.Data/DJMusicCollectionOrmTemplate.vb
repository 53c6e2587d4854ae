' Gives a typed in-memory collection of DJMusic records a query layer: typed indexing and Add,
' plus first-match lookups (FindBy...), subset extraction (FilterBy...) and in-place reordering
' (SortBy...) over its fields. Each lookup and filter walks List from the start to the end. For
' each item it asks the base class's Match, with a CompareType that defaults to EqualTo, whether
' the item's value satisfies the search value. String overloads parse the text into the field's
' numeric, SqlTypes or date form and then call the typed overload, so a parse error is raised
' before any item is examined. Filters build and return a new DJMusicCollection, and the
' field-specific ones copy Parent onto it. Sorts reorder this collection itself and return it cast
' to DJMusicCollection.
Imports OrmLib

''' <summary>
''' The attribute and the constructor's GetType(DJMusic) both hand the element type to the base.
''' Being MustInherit, this class is only ever used through a subclass.
''' </summary>
<TypedCollection(GetType(DJMusic))> _
Public MustInherit Class DJMusicCollectionOrmTemplate
	Inherits CollectionTemplate

	Public Sub New()
		' No items are added here, so a new instance starts empty and is filled only through Add.
		MyBase.New(GetType(DJMusic))
	End Sub

	''' <summary>
	''' Default property, so coll(2) reads the third item. The getter converts with CType, so an
	''' element that is not a DJMusic raises InvalidCastException at the read, not when it was
	''' stored.
	''' </summary>
	Default Public Property MyProperty(ByVal Index As Integer) As DJMusic
		Get
			Return CType(List(Index), DJMusic)
		End Get
		Set(ByVal Value As DJMusic)
			' The setter throws NotSupportedException for every index, valid or not. An assignment
			' such as coll(0) = x therefore never changes the list, and new items enter only
			' through Add.
			Throw New System.NotSupportedException("Please use the Add() method.")
		End Set
	End Property

	''' <summary>
	''' Name-based equality filter. It is shorthand for the three-argument FilterBy with
	''' CompareType.EqualTo.
	''' </summary>
	Public Function FilterBy(ByVal propertyName As String, ByVal searchValue As Object) As DJMusicCollection
		Return Me.FilterBy(propertyName, searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterBy(ByVal propertyName As String, ByVal searchValue As Object, ByVal comparer As CompareType) As DJMusicCollection

		' A fresh collection is built for each call, so the contents and order of this collection
		' stay as they were.
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' The field is read by name through DJMusic's string indexer, so one method can filter
			' on whatever name that indexer accepts. Match receives the comparer first, then the
			' item's value, then the search value.
			If Match(comparer, item(propertyName), searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		' The result holds matches in source order. With no match, or with an empty source, it is
		' an empty collection rather than Nothing. For example, Genre values House, Techno, House
		' filtered on House give a two-item result holding the first and third items.
		Return filterCollection
	End Function

	Public Function SortBy(ByVal propertyName As String) As DJMusicCollection
		' Fills in ascending as the default direction.
		Return SortBy(propertyName, SortDirection.Ascend)
	End Function

	Public Function SortBy(ByVal propertyName As String, ByVal sortDirection As SortDirection) As DJMusicCollection
		' The sort works on InnerList in place. Any index a caller kept from before the call may
		' now point at a different item.
		InnerList.Sort(New ObjectPropertyComparer(propertyName))
		' Descending order comes from sorting ascending and then reversing the whole list: 90,
		' 128, 120 becomes 90, 120, 128 and then 128, 120, 90. The parameter name shadows the
		' SortDirection type, so the right-hand side reads the enum member Descend through it.
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		' The cast compiles from the base type. At run time it only
		' succeeds when this instance is a DJMusicCollection. Any other subclass gets an
		' InvalidCastException after the list has already been reordered.
		Return CType(Me, DJMusicCollection)
	End Function

	''' <summary>
	''' Name-based lookup that returns the first item whose named field equals searchValue.
	''' </summary>
	Public Function FindBy(ByVal propertyName As String, ByVal searchValue As Object) As DJMusic
		Return Me.FindBy(propertyName, searchValue, CompareType.EqualTo)
	End Function

	Public Function FindBy(ByVal propertyName As String, ByVal searchValue As Object, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' The scan stops at the first hit, so among duplicates the earliest item in the
			' current order wins. After a SortBy call, the same search can return a different
			' item.
			If Match(comparer, item(propertyName), searchValue) Then
				Return item
			End If
		Next
		' Nothing means no item matched, which includes the case of an empty collection. Callers
		' must test for it before using the result.
		Return Nothing
	End Function

	Public Function Add(ByVal newDJMusic As DJMusic) As Integer
		' Returns the index List.Add reports for the new item; on a collection already holding
		' three items that is 3. Nothing here checks for duplicates, so the same item can be added
		' more than once.
		Return List.Add(newDJMusic)
	End Function
	''' <summary>
	''' Typed IncNo lookup with equality as the comparer.
	''' </summary>
	Public Function FindByIncNo(ByVal searchValue As System.Int32) As DJMusic
		Return Me.FindByIncNo(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByIncNo(ByVal searchValue As String) As DJMusic
		' Int32.Parse allows surrounding whitespace and a sign, so " 42 " searches for 42.
		' Non-numeric text throws FormatException, and values beyond Int32's range throw
		' OverflowException, before the list is scanned.
		Return Me.FindByIncNo(System.Int32.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByIncNo(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		' Same parsing as the overload above, but the caller's comparer is passed through instead
		' of EqualTo.
		Return Me.FindByIncNo(System.Int32.Parse(searchValue), comparer)
	End Function

	Public Function FindByIncNo(ByVal searchValue As System.Int32, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' IncNo is read as a compiled property rather than through the string indexer, so the
			' field name here is checked when the code is built.
			If Match(comparer, item.IncNo, searchValue) Then
				Return item
			End If
		Next
		' Reached only when no item satisfies the comparer, including on an empty collection.
		Return Nothing
	End Function

	''' <summary>
	''' String fields take the search text as given, with no parsing or trimming. Any treatment of
	''' case or of Nothing is left to Match.
	''' </summary>
	Public Function FindByFilePath(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByFilePath(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByFilePath(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' First match in list order wins, exactly as in the name-based FindBy.
			If Match(comparer, item.FilePath, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByFilename(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByFilename(searchValue, CompareType.EqualTo)
	End Function

	''' <summary>
	''' Filename is a separate field from FilePath, and each is searched on its own.
	''' </summary>
	Public Function FindByFilename(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.Filename, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByTitle(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByTitle(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByTitle(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' The same first-match scan as the other lookups, applied to Title.
			If Match(comparer, item.Title, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByArtist(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByArtist(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByArtist(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' A track with several artists is found only if Match accepts the stored Artist value
			' against the given text; nothing here splits or normalises either side.
			If Match(comparer, item.Artist, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByAlbum(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByAlbum(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByAlbum(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.Album, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByComment(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByComment(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByComment(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' Comment text is compared whole, through Match, like the other string fields.
			If Match(comparer, item.Comment, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByGenre(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByGenre(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByGenre(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.Genre, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByMood(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByMood(searchValue, CompareType.EqualTo)
	End Function

	''' <summary>
	''' Mood lookup, with the same stop-at-first-match rule as the other typed lookups.
	''' </summary>
	Public Function FindByMood(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.Mood, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByTrackNo(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByTrackNo(searchValue, CompareType.EqualTo)
	End Function

	''' <summary>
	''' TrackNo has only String overloads and no Parse step, unlike the numeric fields, so its
	''' search value reaches Match unchanged.
	''' </summary>
	Public Function FindByTrackNo(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.TrackNo, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByDriveLabel(ByVal searchValue As System.String) As DJMusic
		Return Me.FindByDriveLabel(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByDriveLabel(ByVal searchValue As System.String, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' DriveLabel is matched like any other string field; this collection does not check
			' whether the drive is present.
			If Match(comparer, item.DriveLabel, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' The numeric fields from here on take System.Data.SqlTypes values, which can also represent a
	''' database null, rather than plain .NET numbers.
	''' </summary>
	Public Function FindByBPM(ByVal searchValue As System.Data.SqlTypes.SqlInt16) As DJMusic
		Return Me.FindByBPM(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByBPM(ByVal searchValue As String) As DJMusic
		' SqlInt16.Parse converts the text. A value outside Int16's range, such as "40000", throws
		' before the scan starts.
		Return Me.FindByBPM(System.Data.SqlTypes.SqlInt16.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByBPM(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByBPM(System.Data.SqlTypes.SqlInt16.Parse(searchValue), comparer)
	End Function

	Public Function FindByBPM(ByVal searchValue As System.Data.SqlTypes.SqlInt16, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' Match receives the item's BPM and the search value, both as SqlInt16. How a null on
			' either side compares is decided by Match.
			If Match(comparer, item.BPM, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByRating(ByVal searchValue As System.Data.SqlTypes.SqlInt16) As DJMusic
		Return Me.FindByRating(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByRating(ByVal searchValue As String) As DJMusic
		' Same SqlInt16 parsing as for BPM, so out-of-range or non-numeric text throws before any
		' item is read.
		Return Me.FindByRating(System.Data.SqlTypes.SqlInt16.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByRating(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByRating(System.Data.SqlTypes.SqlInt16.Parse(searchValue), comparer)
	End Function

	Public Function FindByRating(ByVal searchValue As System.Data.SqlTypes.SqlInt16, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' First item whose Rating satisfies the comparer; Nothing if none does.
			If Match(comparer, item.Rating, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByMSNRating(ByVal searchValue As System.Data.SqlTypes.SqlInt16) As DJMusic
		Return Me.FindByMSNRating(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByMSNRating(ByVal searchValue As String) As DJMusic
		Return Me.FindByMSNRating(System.Data.SqlTypes.SqlInt16.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByMSNRating(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByMSNRating(System.Data.SqlTypes.SqlInt16.Parse(searchValue), comparer)
	End Function

	Public Function FindByMSNRating(ByVal searchValue As System.Data.SqlTypes.SqlInt16, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' MSNRating is a separate SqlInt16 field from Rating and is searched on its own.
			If Match(comparer, item.MSNRating, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByCueIn(ByVal searchValue As System.Data.SqlTypes.SqlDouble) As DJMusic
		Return Me.FindByCueIn(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByCueIn(ByVal searchValue As String) As DJMusic
		' SqlDouble.Parse turns the text into a double-based Sql value; text that is not a number
		' throws before the scan.
		Return Me.FindByCueIn(System.Data.SqlTypes.SqlDouble.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByCueIn(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByCueIn(System.Data.SqlTypes.SqlDouble.Parse(searchValue), comparer)
	End Function

	Public Function FindByCueIn(ByVal searchValue As System.Data.SqlTypes.SqlDouble, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' CueIn is compared as a SqlDouble, and the first item accepted by Match is returned.
			If Match(comparer, item.CueIn, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByCueOut(ByVal searchValue As System.Data.SqlTypes.SqlDouble) As DJMusic
		Return Me.FindByCueOut(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByCueOut(ByVal searchValue As String) As DJMusic
		Return Me.FindByCueOut(System.Data.SqlTypes.SqlDouble.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByCueOut(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByCueOut(System.Data.SqlTypes.SqlDouble.Parse(searchValue), comparer)
	End Function

	Public Function FindByCueOut(ByVal searchValue As System.Data.SqlTypes.SqlDouble, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' Same scan as CueIn, applied to the CueOut field.
			If Match(comparer, item.CueOut, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByTrackLength(ByVal searchValue As System.Data.SqlTypes.SqlInt16) As DJMusic
		Return Me.FindByTrackLength(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByTrackLength(ByVal searchValue As String) As DJMusic
		' TrackLength is parsed as SqlInt16, so text above 32767 throws OverflowException.
		Return Me.FindByTrackLength(System.Data.SqlTypes.SqlInt16.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByTrackLength(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByTrackLength(System.Data.SqlTypes.SqlInt16.Parse(searchValue), comparer)
	End Function

	Public Function FindByTrackLength(ByVal searchValue As System.Data.SqlTypes.SqlInt16, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' First item whose TrackLength satisfies the comparer.
			If Match(comparer, item.TrackLength, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByPostIn(ByVal searchValue As System.Data.SqlTypes.SqlDouble) As DJMusic
		Return Me.FindByPostIn(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByPostIn(ByVal searchValue As String) As DJMusic
		' PostIn text is parsed with SqlDouble.Parse, like the cue fields.
		Return Me.FindByPostIn(System.Data.SqlTypes.SqlDouble.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByPostIn(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByPostIn(System.Data.SqlTypes.SqlDouble.Parse(searchValue), comparer)
	End Function

	Public Function FindByPostIn(ByVal searchValue As System.Data.SqlTypes.SqlDouble, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.PostIn, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByPostOut(ByVal searchValue As System.Data.SqlTypes.SqlDouble) As DJMusic
		Return Me.FindByPostOut(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByPostOut(ByVal searchValue As String) As DJMusic
		Return Me.FindByPostOut(System.Data.SqlTypes.SqlDouble.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByPostOut(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByPostOut(System.Data.SqlTypes.SqlDouble.Parse(searchValue), comparer)
	End Function

	Public Function FindByPostOut(ByVal searchValue As System.Data.SqlTypes.SqlDouble, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' PostOut match; Nothing when no item fits.
			If Match(comparer, item.PostOut, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByTrackYear(ByVal searchValue As System.Data.SqlTypes.SqlInt32) As DJMusic
		Return Me.FindByTrackYear(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByTrackYear(ByVal searchValue As String) As DJMusic
		' TrackYear uses SqlInt32, so "1999" parses to 1999 and values beyond Int32's range throw.
		Return Me.FindByTrackYear(System.Data.SqlTypes.SqlInt32.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByTrackYear(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByTrackYear(System.Data.SqlTypes.SqlInt32.Parse(searchValue), comparer)
	End Function

	Public Function FindByTrackYear(ByVal searchValue As System.Data.SqlTypes.SqlInt32, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.TrackYear, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByPlayCount(ByVal searchValue As System.Data.SqlTypes.SqlInt32) As DJMusic
		Return Me.FindByPlayCount(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByPlayCount(ByVal searchValue As String) As DJMusic
		Return Me.FindByPlayCount(System.Data.SqlTypes.SqlInt32.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByPlayCount(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByPlayCount(System.Data.SqlTypes.SqlInt32.Parse(searchValue), comparer)
	End Function

	Public Function FindByPlayCount(ByVal searchValue As System.Data.SqlTypes.SqlInt32, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' PlayCount is a SqlInt32 field; under EqualTo, searching for 0 returns the first item
			' whose stored count Match treats as equal to 0.
			If Match(comparer, item.PlayCount, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	Public Function FindByLastPlayed(ByVal searchValue As System.Data.SqlTypes.SqlDateTime) As DJMusic
		Return Me.FindByLastPlayed(searchValue, CompareType.EqualTo)
	End Function

	Public Function FindByLastPlayed(ByVal searchValue As String) As DJMusic
		' SqlDateTime.Parse converts the text. A string that is not a date, or a date outside
		' SqlDateTime's supported range, throws before any item is compared.
		Return Me.FindByLastPlayed(System.Data.SqlTypes.SqlDateTime.Parse(searchValue), CompareType.EqualTo)
	End Function

	Public Function FindByLastPlayed(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusic
		Return Me.FindByLastPlayed(System.Data.SqlTypes.SqlDateTime.Parse(searchValue), comparer)
	End Function

	Public Function FindByLastPlayed(ByVal searchValue As System.Data.SqlTypes.SqlDateTime, ByVal comparer As CompareType) As DJMusic
		Dim item As DJMusic
		For Each item In List
			' The first item, in current list order, whose LastPlayed satisfies the comparer is
			' returned.
			If Match(comparer, item.LastPlayed, searchValue) Then
				Return item
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' Typed IncNo filter that defaults to equality. It returns every match, not just the first.
	''' </summary>
	Public Function FilterByIncNo(ByVal searchValue As Integer) As DJMusicCollection
		Return Me.FilterByIncNo(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByIncNo(ByVal searchValue As Integer, ByVal comparer As CompareType) As DJMusicCollection
		' A new result is built for each call, leaving this collection's membership and order as
		' they were.
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.IncNo, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		' The result takes this collection's Parent, so it reports the same Parent as its source.
		filterCollection.Parent = Parent
		' For example, IncNo values 3, 7, 7 filtered with EqualTo 7 give a two-item collection in
		' source order. An empty source or no match gives an empty collection, not Nothing.
		Return filterCollection
	End Function

	Public Function FilterByIncNo(ByVal searchValue As String) As DJMusicCollection
		' Integer.Parse runs before the scan, so a bad string throws even when the collection is
		' empty.
		Return Me.FilterByIncNo(Integer.Parse(searchValue), CompareType.EqualTo)
	End Function

	''' <summary>
	''' Declared Private, so only code inside this class can use this string-plus-comparer form.
	''' Outside callers parse the value and call the typed overload themselves.
	''' </summary>
	Private Function FilterByIncNo(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByIncNo(Integer.Parse(searchValue), comparer)
	End Function

	Public Function FilterByFilePath(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByFilePath(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByFilePath(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' FilePath text is compared through Match as given, with no path normalisation.
			If Match(comparer, item.FilePath, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		' Parent is copied here in the same way as in the other field-specific filters.
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByFilename(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByFilename(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByFilename(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.Filename, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByTitle(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByTitle(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByTitle(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' Every item whose Title satisfies the comparer is added, in source order.
			If Match(comparer, item.Title, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByArtist(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByArtist(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByArtist(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.Artist, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		' The Artist subset carries the source's Parent.
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByAlbum(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByAlbum(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByAlbum(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.Album, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		' Album filter: the result is empty rather than Nothing when no album matches.
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByComment(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByComment(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByComment(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			If Match(comparer, item.Comment, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByGenre(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByGenre(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByGenre(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' For example, Genre values House, Techno, House with EqualTo House yield the first
			' and third items, in that order.
			If Match(comparer, item.Genre, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByMood(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByMood(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByMood(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' Every item whose Mood matches is kept, and the source is left unchanged.
			If Match(comparer, item.Mood, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByTrackNo(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByTrackNo(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByTrackNo(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' TrackNo is filtered with its String search value passed through unparsed.
			If Match(comparer, item.TrackNo, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByDriveLabel(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByDriveLabel(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByDriveLabel(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' Items whose DriveLabel satisfies the comparer are gathered into the new collection.
			If Match(comparer, item.DriveLabel, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByBPM(ByVal searchValue As System.Data.SqlTypes.SqlInt16) As DJMusicCollection
		Return Me.FilterByBPM(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByBPM(ByVal searchValue As System.Data.SqlTypes.SqlInt16, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' Each item's SqlInt16 BPM is compared with the search value. Matching items keep
			' their relative order, so 120, 128, 126, 128 filtered on 128 gives the second and
			' fourth items.
			If Match(comparer, item.BPM, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByBPM(ByVal searchValue As String) As DJMusicCollection
		' "128" becomes SqlInt16 128. Text above 32767 throws OverflowException before the scan.
		Return Me.FilterByBPM(System.Data.SqlTypes.SqlInt16.Parse(searchValue), CompareType.EqualTo)
	End Function

	''' <summary>
	''' Private string-plus-comparer form, available only within this class. It parses and then
	''' delegates to the typed overload.
	''' </summary>
	Private Function FilterByBPM(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByBPM(System.Data.SqlTypes.SqlInt16.Parse(searchValue), comparer)
	End Function

	Public Function FilterByRating(ByVal searchValue As System.Data.SqlTypes.SqlInt16) As DJMusicCollection
		Return Me.FilterByRating(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByRating(ByVal searchValue As System.Data.SqlTypes.SqlInt16, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' Rating filter over SqlInt16 values, with the same source-order result as the other
			' filters.
			If Match(comparer, item.Rating, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByRating(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByRating(System.Data.SqlTypes.SqlInt16.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByRating(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByRating(System.Data.SqlTypes.SqlInt16.Parse(searchValue), comparer)
	End Function

	Public Function FilterByMSNRating(ByVal searchValue As System.Data.SqlTypes.SqlInt16) As DJMusicCollection
		Return Me.FilterByMSNRating(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByMSNRating(ByVal searchValue As System.Data.SqlTypes.SqlInt16, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' MSNRating is filtered independently of Rating.
			If Match(comparer, item.MSNRating, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByMSNRating(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByMSNRating(System.Data.SqlTypes.SqlInt16.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByMSNRating(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByMSNRating(System.Data.SqlTypes.SqlInt16.Parse(searchValue), comparer)
	End Function

	Public Function FilterByCueIn(ByVal searchValue As System.Data.SqlTypes.SqlDouble) As DJMusicCollection
		Return Me.FilterByCueIn(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByCueIn(ByVal searchValue As System.Data.SqlTypes.SqlDouble, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' CueIn values are compared as SqlDouble through Match.
			If Match(comparer, item.CueIn, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByCueIn(ByVal searchValue As String) As DJMusicCollection
		' SqlDouble.Parse runs first, so invalid text throws even on an empty collection.
		Return Me.FilterByCueIn(System.Data.SqlTypes.SqlDouble.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByCueIn(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByCueIn(System.Data.SqlTypes.SqlDouble.Parse(searchValue), comparer)
	End Function

	Public Function FilterByCueOut(ByVal searchValue As System.Data.SqlTypes.SqlDouble) As DJMusicCollection
		Return Me.FilterByCueOut(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByCueOut(ByVal searchValue As System.Data.SqlTypes.SqlDouble, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' CueOut filter, with the result inheriting this collection's Parent.
			If Match(comparer, item.CueOut, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByCueOut(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByCueOut(System.Data.SqlTypes.SqlDouble.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByCueOut(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByCueOut(System.Data.SqlTypes.SqlDouble.Parse(searchValue), comparer)
	End Function

	Public Function FilterByTrackLength(ByVal searchValue As System.Data.SqlTypes.SqlInt16) As DJMusicCollection
		Return Me.FilterByTrackLength(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByTrackLength(ByVal searchValue As System.Data.SqlTypes.SqlInt16, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' TrackLength filter over SqlInt16 values.
			If Match(comparer, item.TrackLength, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByTrackLength(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByTrackLength(System.Data.SqlTypes.SqlInt16.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByTrackLength(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByTrackLength(System.Data.SqlTypes.SqlInt16.Parse(searchValue), comparer)
	End Function

	Public Function FilterByPostIn(ByVal searchValue As System.Data.SqlTypes.SqlDouble) As DJMusicCollection
		Return Me.FilterByPostIn(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByPostIn(ByVal searchValue As System.Data.SqlTypes.SqlDouble, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' PostIn values are compared as SqlDouble for each item.
			If Match(comparer, item.PostIn, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByPostIn(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByPostIn(System.Data.SqlTypes.SqlDouble.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByPostIn(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByPostIn(System.Data.SqlTypes.SqlDouble.Parse(searchValue), comparer)
	End Function

	Public Function FilterByPostOut(ByVal searchValue As System.Data.SqlTypes.SqlDouble) As DJMusicCollection
		Return Me.FilterByPostOut(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByPostOut(ByVal searchValue As System.Data.SqlTypes.SqlDouble, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' PostOut filter, following the same pattern as PostIn.
			If Match(comparer, item.PostOut, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByPostOut(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByPostOut(System.Data.SqlTypes.SqlDouble.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByPostOut(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByPostOut(System.Data.SqlTypes.SqlDouble.Parse(searchValue), comparer)
	End Function

	Public Function FilterByTrackYear(ByVal searchValue As System.Data.SqlTypes.SqlInt32) As DJMusicCollection
		Return Me.FilterByTrackYear(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByTrackYear(ByVal searchValue As System.Data.SqlTypes.SqlInt32, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' Every item whose TrackYear satisfies the comparer is kept, in source order.
			If Match(comparer, item.TrackYear, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByTrackYear(ByVal searchValue As String) As DJMusicCollection
		' SqlInt32.Parse converts the year text; anything outside Int32's range throws.
		Return Me.FilterByTrackYear(System.Data.SqlTypes.SqlInt32.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByTrackYear(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByTrackYear(System.Data.SqlTypes.SqlInt32.Parse(searchValue), comparer)
	End Function

	Public Function FilterByPlayCount(ByVal searchValue As System.Data.SqlTypes.SqlInt32) As DJMusicCollection
		Return Me.FilterByPlayCount(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByPlayCount(ByVal searchValue As System.Data.SqlTypes.SqlInt32, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' PlayCount filter over SqlInt32 values.
			If Match(comparer, item.PlayCount, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByPlayCount(ByVal searchValue As String) As DJMusicCollection
		Return Me.FilterByPlayCount(System.Data.SqlTypes.SqlInt32.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByPlayCount(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByPlayCount(System.Data.SqlTypes.SqlInt32.Parse(searchValue), comparer)
	End Function

	Public Function FilterByLastPlayed(ByVal searchValue As System.Data.SqlTypes.SqlDateTime) As DJMusicCollection
		Return Me.FilterByLastPlayed(searchValue, CompareType.EqualTo)
	End Function

	Public Function FilterByLastPlayed(ByVal searchValue As System.Data.SqlTypes.SqlDateTime, ByVal comparer As CompareType) As DJMusicCollection
		Dim filterCollection As New DJMusicCollection
		Dim item As DJMusic
		For Each item In List
			' Items whose LastPlayed satisfies the comparer against the SqlDateTime search value
			' are collected.
			If Match(comparer, item.LastPlayed, searchValue) Then
				filterCollection.Add(item)
			End If
		Next
		filterCollection.Parent = Parent
		Return filterCollection
	End Function

	Public Function FilterByLastPlayed(ByVal searchValue As String) As DJMusicCollection
		' SqlDateTime.Parse runs before the scan, so unparseable text fails whether or not the
		' collection has items.
		Return Me.FilterByLastPlayed(System.Data.SqlTypes.SqlDateTime.Parse(searchValue), CompareType.EqualTo)
	End Function

	Private Function FilterByLastPlayed(ByVal searchValue As String, ByVal comparer As CompareType) As DJMusicCollection
		Return Me.FilterByLastPlayed(System.Data.SqlTypes.SqlDateTime.Parse(searchValue), comparer)
	End Function

	''' <summary>
	''' Sorts by IncNo using a fixed property name. There is no overload that supplies a default
	''' direction, so the caller always chooses one.
	''' </summary>
	Public Function SortByIncNo(ByVal sortDirection As SortDirection) As DJMusicCollection
		' The property name is a string literal, so renaming the IncNo property leaves this name
		' stale, and the compiler does not flag it.
		InnerList.Sort(New ObjectPropertyComparer("IncNo"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		' The returned reference is this same reordered collection, not a copy; routing through
		' CObj makes it a runtime cast.
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByFilePath(ByVal sortDirection As SortDirection) As DJMusicCollection
		' Same sort-then-optionally-reverse sequence as SortBy, with the field name fixed.
		InnerList.Sort(New ObjectPropertyComparer("FilePath"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByFilename(ByVal sortDirection As SortDirection) As DJMusicCollection
		InnerList.Sort(New ObjectPropertyComparer("Filename"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByTitle(ByVal sortDirection As SortDirection) As DJMusicCollection
		' Ordering by Title follows whatever ObjectPropertyComparer does with that field's values.
		InnerList.Sort(New ObjectPropertyComparer("Title"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByArtist(ByVal sortDirection As SortDirection) As DJMusicCollection
		InnerList.Sort(New ObjectPropertyComparer("Artist"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByAlbum(ByVal sortDirection As SortDirection) As DJMusicCollection
		' Album sort; callers' index positions shift just as with SortBy.
		InnerList.Sort(New ObjectPropertyComparer("Album"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByComment(ByVal sortDirection As SortDirection) As DJMusicCollection
		InnerList.Sort(New ObjectPropertyComparer("Comment"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByGenre(ByVal sortDirection As SortDirection) As DJMusicCollection
		InnerList.Sort(New ObjectPropertyComparer("Genre"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByMood(ByVal sortDirection As SortDirection) As DJMusicCollection
		InnerList.Sort(New ObjectPropertyComparer("Mood"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByTrackNo(ByVal sortDirection As SortDirection) As DJMusicCollection
		' TrackNo is sorted as its stored values compare, which may differ from numeric order if
		' those values are text.
		InnerList.Sort(New ObjectPropertyComparer("TrackNo"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByDriveLabel(ByVal sortDirection As SortDirection) As DJMusicCollection
		' DriveLabel sort, reordering InnerList in place.
		InnerList.Sort(New ObjectPropertyComparer("DriveLabel"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByBPM(ByVal sortDirection As SortDirection) As DJMusicCollection
		' For example, BPM 128, 90, 120 sort ascending to 90, 120, 128; with Descend the reversal
		' yields 128, 120, 90.
		InnerList.Sort(New ObjectPropertyComparer("BPM"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByRating(ByVal sortDirection As SortDirection) As DJMusicCollection
		' Rating sort. Equal ratings end up in whatever order the sort and the reversal leave
		' them.
		InnerList.Sort(New ObjectPropertyComparer("Rating"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByMSNRating(ByVal sortDirection As SortDirection) As DJMusicCollection
		InnerList.Sort(New ObjectPropertyComparer("MSNRating"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByCueIn(ByVal sortDirection As SortDirection) As DJMusicCollection
		' CueIn sort over its SqlDouble values.
		InnerList.Sort(New ObjectPropertyComparer("CueIn"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByCueOut(ByVal sortDirection As SortDirection) As DJMusicCollection
		InnerList.Sort(New ObjectPropertyComparer("CueOut"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByTrackLength(ByVal sortDirection As SortDirection) As DJMusicCollection
		' TrackLength sort; Descend reverses the ascending result.
		InnerList.Sort(New ObjectPropertyComparer("TrackLength"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByPostIn(ByVal sortDirection As SortDirection) As DJMusicCollection
		' PostIn sort, reordering this collection rather than a copy.
		InnerList.Sort(New ObjectPropertyComparer("PostIn"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByPostOut(ByVal sortDirection As SortDirection) As DJMusicCollection
		InnerList.Sort(New ObjectPropertyComparer("PostOut"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByTrackYear(ByVal sortDirection As SortDirection) As DJMusicCollection
		' TrackYear sort, with the direction applied by reversal after the ascending sort.
		InnerList.Sort(New ObjectPropertyComparer("TrackYear"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByPlayCount(ByVal sortDirection As SortDirection) As DJMusicCollection
		' PlayCount sort; with Descend, the item the comparer ranks highest ends up at index 0.
		InnerList.Sort(New ObjectPropertyComparer("PlayCount"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		Return CType(CObj(Me), DJMusicCollection)
	End Function

	Public Function SortByLastPlayed(ByVal sortDirection As SortDirection) As DJMusicCollection
		' With Descend, items are first ordered by LastPlayed ascending and then reversed, so the
		' value the comparer ranks latest lands at index 0.
		InnerList.Sort(New ObjectPropertyComparer("LastPlayed"))
		If sortDirection = sortDirection.Descend Then
			InnerList.Reverse()
		End If
		' Because the same collection is returned, a FindBy call made after this sort sees the new
		' order, and its first match is the earliest item in that order.
		Return CType(CObj(Me), DJMusicCollection)
	End Function

End Class
