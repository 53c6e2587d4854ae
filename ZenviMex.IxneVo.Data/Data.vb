' Defines an in-memory schema for two tables, AudioPlay and DJMusic, and a data manager that
' creates, loads and looks up their rows as wrapped objects. JoinPath and FetchPath hand out
' relation objects whose properties build up an ArrayList of OrmLib Relation entries. FetchPath
' relations are what the DataManager Get methods pass to CreateSql. OrmDataSet.NewDataSet builds
' the table schema and is called by every DataManager constructor and every fetch, so the
' manager's own DataSet and each query result have the same columns, keys and constraints. Methods
' ending in FromDataSet search only the manager's own DataSet, while the other Get methods fill a
' fresh DataSet on each call.
Imports System.Data.SqlClient
Imports OrmLib

''' <summary>
''' Entry point for join chains: each shared property starts a new chain with its own empty
''' ArrayList and the table name as alias, so two separate reads of JoinPath.AudioPlay never share
''' entries.
''' </summary>
Public Class JoinPath
 Private Sub New()
 End Sub

 Public Shared ReadOnly Property AudioPlay() As o.AudioPlayRelation
   Get
     Return New o.AudioPlayRelation(New ArrayList, "AudioPlay")
   End Get
 End Property

 Public Shared ReadOnly Property DJMusic() As o.DJMusicRelation
   Get
     Return New o.DJMusicRelation(New ArrayList, "DJMusic")
   End Get
 End Property
 
 '##########################################################
 '### PRELOADED PATH DEFINITION
 '##########################################################
 <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
 Public Class o
   Private Sub New()
   End Sub
   
   ''' <summary>
   ''' Start of a join chain for AudioPlay; it holds the list and alias only so that Columns can
   ''' pass them on.
   ''' </summary>
   Public Class AudioPlayRelation
     Inherits OrmLib.DataManagerBase.JoinPathRelation
     Friend Sub New(ByVal relationList As ArrayList, ByVal relationAlias As String)
       MyBase.RelationList = relationList
       MyBase.OrmAlias = relationAlias
     End Sub

     ''' <summary>
     ''' Returns a column selector bound to the same list instance and alias, so whatever the
     ''' selector appends also lands in this relation's list. A new selector is built on each read,
     ''' but it holds no state beyond those two references.
     ''' </summary>
     Public ReadOnly Property Columns() As AudioPlayColumns
       Get
         Return New AudioPlayColumns(RelationList, OrmAlias)
       End Get
     End Property

   End Class

   Public Class DJMusicRelation
     Inherits OrmLib.DataManagerBase.JoinPathRelation
     Friend Sub New(ByVal relationList As ArrayList, ByVal relationAlias As String)
       MyBase.RelationList = relationList
       MyBase.OrmAlias = relationAlias
     End Sub

     Public ReadOnly Property Columns() As DJMusicColumns
       Get
         Return New DJMusicColumns(RelationList,  OrmAlias)
       End Get
     End Property

   End Class

   ''' <summary>
   ''' Column selector for AudioPlay; it inherits JoinPathRelation so each column property can
   ''' return the selector itself.
   ''' </summary>
   Public Class AudioPlayColumns 
     Inherits OrmLib.DataManagerBase.JoinPathRelation
     Friend Sub New(ByVal relationList As ArrayList, ByVal relationAlias As String)
       MyBase.RelationList = relationList
       MyBase.OrmAlias = relationAlias
     End Sub

     ''' <summary>
     ''' Reading this property has a side effect: each read appends one Relation for table
     ''' "AudioPlay" and column "AudioID", with the chain's alias on both sides, so reading it twice
     ''' records the column twice.
     ''' </summary>
     Public ReadOnly Property AudioID() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("AudioPlay", "AudioID", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     ''' <summary>
     ''' Same pattern as AudioID: each read appends one entry for PlayDate.
     ''' </summary>
     Public ReadOnly Property PlayDate() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("AudioPlay", "PlayDate", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

   End Class

   ''' <summary>
   ''' Column selector for DJMusic with one property per column of the DJMusic table built in
   ''' InitDb. For example, reading Title and then Artist on the same selector leaves two entries in
   ''' the shared list, Title first, because entries are kept in the order they are read.
   ''' </summary>
   Public Class DJMusicColumns 
     Inherits OrmLib.DataManagerBase.JoinPathRelation
     Friend Sub New(ByVal relationList As ArrayList, ByVal relationAlias As String)
       MyBase.RelationList = relationList
       MyBase.OrmAlias = relationAlias
     End Sub

     ''' <summary>
     ''' IncNo is also the single primary-key column that OrmDataSet gives DJMusic.
     ''' </summary>
     Public ReadOnly Property IncNo() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "IncNo", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property FilePath() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "FilePath", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property Filename() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "Filename", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property Title() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "Title", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property Artist() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "Artist", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property Album() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "Album", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property Comment() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "Comment", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property Genre() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "Genre", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property Mood() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "Mood", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property TrackNo() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "TrackNo", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property DriveLabel() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "DriveLabel", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property BPM() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "BPM", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property Rating() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "Rating", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property MSNRating() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "MSNRating", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property CueIn() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "CueIn", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property CueOut() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "CueOut", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property TrackLength() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "TrackLength", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property PostIn() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "PostIn", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property PostOut() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "PostOut", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property TrackYear() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "TrackYear", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     Public ReadOnly Property PlayCount() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "PlayCount", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

     ''' <summary>
     ''' The list order follows the order in which properties are read, not the order in which they
     ''' are declared here.
     ''' </summary>
     Public ReadOnly Property LastPlayed() As OrmLib.DataManagerBase.JoinPathRelation
       Get
         RelationList.Add(New OrmLib.DataManagerBase.Relation("DJMusic", "LastPlayed", "", "", OrmAlias, OrmAlias))
         Return Me
       End Get
     End Property

   End Class

 End Class
End Class

''' <summary>
''' Mirrors JoinPath's entry points: each shared property returns a new relation with a fresh list
''' and the table name as alias. These are the objects that DataManager's Get methods hand to
''' CreateSql.
''' </summary>
Public Class FetchPath
 Private Sub New()
 End Sub

 Public Shared ReadOnly Property AudioPlay() As o.AudioPlayRelation
   Get
     Return New o.AudioPlayRelation(New ArrayList, "AudioPlay")
   End Get
 End Property

 Public Shared ReadOnly Property DJMusic() As o.DJMusicRelation
   Get
     Return New o.DJMusicRelation(New ArrayList, "DJMusic")
   End Get
 End Property

 '##########################################################
 '### PRELOADED PATH DEFINITION
 '##########################################################
 <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
 Public Class o
   Private Sub New()
   End Sub
   
   ''' <summary>
   ''' Fetch relation for AudioPlay; unlike the join relation, it exposes no column selector.
   ''' </summary>
   Public Class AudioPlayRelation
     Inherits OrmLib.DataManagerBase.FetchPathRelation
     ''' <summary>
     ''' relationList is passed ByRef, but the constructor only stores the reference and never
     ''' reassigns the parameter. The caller's variable is therefore left unchanged and shares the
     ''' list with this relation.
     ''' </summary>
     Friend Sub New(byref relationList As ArrayList, ByVal aliasName As String)
       MyBase.RelationList = relationList
       MyBase.OrmAlias = aliasName
     End Sub
   
     ''' <summary>
     ''' All, AllChildren and AllParents each return this same instance without touching the list or
     ''' the alias, so chaining them leaves the state exactly as FetchPath.AudioPlay created it.
     ''' </summary>
     Public ReadOnly Property All() As AudioPlayRelation
       Get
         Return Me
       End Get
     End Property

     Public ReadOnly Property AllChildren() As AudioPlayRelation
       Get
         Return Me
       End Get
     End Property

     Public ReadOnly Property AllParents() As AudioPlayRelation
       Get
         Return Me
       End Get
     End Property
   End Class

   ''' <summary>
   ''' Fetch relation for DJMusic, built the same way as the AudioPlay one.
   ''' </summary>
   Public Class DJMusicRelation
     Inherits OrmLib.DataManagerBase.FetchPathRelation
     Friend Sub New(byref relationList As ArrayList, ByVal aliasName As String)
       MyBase.RelationList = relationList
       MyBase.OrmAlias = aliasName
     End Sub
   
     ''' <summary>
     ''' As for AudioPlay, these three properties add nothing and return Me.
     ''' </summary>
     Public ReadOnly Property All() As DJMusicRelation
       Get
         Return Me
       End Get
     End Property

     Public ReadOnly Property AllChildren() As DJMusicRelation
       Get
         Return Me
       End Get
     End Property

     Public ReadOnly Property AllParents() As DJMusicRelation
       Get
         Return Me
       End Get
     End Property
   End Class

 End Class
End Class

Public Class OrmDataSet
 Private Sub New()
 End Sub
 ''' <summary>
 ''' Creates a DataSet named "OrmDataSet" with both tables, then turns on constraint checks and
 ''' case-insensitive string comparison. DataManager's constructors and every fetch method call it,
 ''' so each result set has identical columns and keys.
 ''' </summary>
 Public Shared Function NewDataSet() As System.Data.DataSet
  Dim ds As New System.Data.DataSet("OrmDataSet")
  InitDb(ds)
  ' Set after InitDb, so the keys, null rules and lengths it declares are checked on later row
  ' changes.
  ds.EnforceConstraints = True
  ' With CaseSensitive off, string comparisons inside this DataSet ignore case, for example in
  ' Select filters and in unique checks on string columns.
  ds.CaseSensitive = False
  Return ds
 End Function

 ''' <summary>
 ''' ds is only changed through its Tables collection and never replaced, so the ByRef has no effect
 ''' on the caller. t0 is reused for each table in turn.
 ''' </summary>
 Private Shared Sub InitDb(ByRef ds as System.Data.DataSet)
  Dim t0 as System.Data.DataTable
  t0 = ds.Tables.Add("AudioPlay")
  t0.Columns.Add("AudioID", GetType(Integer))
   ' AllowDBNull false means a row holding DBNull in this column fails the constraint checks. Both
   ' key columns of AudioPlay are set this way.
   t0.Columns("AudioID").AllowDBNull = false
   t0.Columns("AudioID").ReadOnly = false
  t0.Columns.Add("PlayDate", GetType(DateTime))
   t0.Columns("PlayDate").AllowDBNull = false
   t0.Columns("PlayDate").ReadOnly = false
   ' Composite key: a row is identified by the pair (AudioID, PlayDate). The same AudioID may
   ' appear many times with different dates, but adding a second row with an existing pair raises
   ' a constraint error while EnforceConstraints is on.
   ds.Tables("AudioPlay").PrimaryKey = _
    new System.Data.DataColumn() _
   { _
    ds.Tables("AudioPlay").Columns("AudioID"), _
    ds.Tables("AudioPlay").Columns("PlayDate") _
   }
  t0 = ds.Tables.Add("DJMusic")
  t0.Columns.Add("IncNo", GetType(Integer))
   t0.Columns("IncNo").AllowDBNull = false
   ' IncNo is ReadOnly, so once a row is in the table its key cannot be assigned through the row;
   ' its values come from the auto-increment set up below.
   t0.Columns("IncNo").ReadOnly = true
  t0.Columns.Add("FilePath", GetType(String))
   t0.Columns("FilePath").AllowDBNull = false
   t0.Columns("FilePath").ReadOnly = false
   ' MaxLength caps the accepted string length; setting a longer value on a row raises an
   ' exception rather than truncating the value.
   t0.Columns("FilePath").MaxLength = 500
  t0.Columns.Add("Filename", GetType(String))
   t0.Columns("Filename").AllowDBNull = false
   t0.Columns("Filename").ReadOnly = false
   t0.Columns("Filename").MaxLength = 255
  t0.Columns.Add("Title", GetType(String))
   t0.Columns("Title").AllowDBNull = true
   t0.Columns("Title").ReadOnly = false
   t0.Columns("Title").MaxLength = 254
  t0.Columns.Add("Artist", GetType(String))
   t0.Columns("Artist").AllowDBNull = true
   t0.Columns("Artist").ReadOnly = false
   t0.Columns("Artist").MaxLength = 254
  t0.Columns.Add("Album", GetType(String))
   t0.Columns("Album").AllowDBNull = true
   t0.Columns("Album").ReadOnly = false
   t0.Columns("Album").MaxLength = 254
  t0.Columns.Add("Comment", GetType(String))
   t0.Columns("Comment").AllowDBNull = true
   t0.Columns("Comment").ReadOnly = false
   t0.Columns("Comment").MaxLength = 2000
  t0.Columns.Add("Genre", GetType(String))
   t0.Columns("Genre").AllowDBNull = false
   t0.Columns("Genre").ReadOnly = false
   t0.Columns("Genre").MaxLength = 254
  t0.Columns.Add("Mood", GetType(String))
   t0.Columns("Mood").AllowDBNull = true
   t0.Columns("Mood").ReadOnly = false
   t0.Columns("Mood").MaxLength = 254
  t0.Columns.Add("TrackNo", GetType(String))
   t0.Columns("TrackNo").AllowDBNull = true
   t0.Columns("TrackNo").ReadOnly = false
   ' TrackNo is stored as text of at most 2 characters, so "12" fits but "123" is rejected.
   t0.Columns("TrackNo").MaxLength = 2
  t0.Columns.Add("DriveLabel", GetType(String))
   t0.Columns("DriveLabel").AllowDBNull = true
   t0.Columns("DriveLabel").ReadOnly = false
   t0.Columns("DriveLabel").MaxLength = 50
  t0.Columns.Add("BPM", GetType(Int16))
   t0.Columns("BPM").AllowDBNull = false
   t0.Columns("BPM").ReadOnly = false
  t0.Columns.Add("Rating", GetType(Int16))
   t0.Columns("Rating").AllowDBNull = false
   t0.Columns("Rating").ReadOnly = false
  t0.Columns.Add("MSNRating", GetType(Int16))
   t0.Columns("MSNRating").AllowDBNull = false
   t0.Columns("MSNRating").ReadOnly = false
  t0.Columns.Add("CueIn", GetType(Double))
   t0.Columns("CueIn").AllowDBNull = false
   t0.Columns("CueIn").ReadOnly = false
  t0.Columns.Add("CueOut", GetType(Double))
   t0.Columns("CueOut").AllowDBNull = false
   t0.Columns("CueOut").ReadOnly = false
  t0.Columns.Add("TrackLength", GetType(Int16))
   t0.Columns("TrackLength").AllowDBNull = false
   t0.Columns("TrackLength").ReadOnly = false
  t0.Columns.Add("PostIn", GetType(Double))
   t0.Columns("PostIn").AllowDBNull = false
   t0.Columns("PostIn").ReadOnly = false
  t0.Columns.Add("PostOut", GetType(Double))
   t0.Columns("PostOut").AllowDBNull = false
   t0.Columns("PostOut").ReadOnly = false
  t0.Columns.Add("TrackYear", GetType(Integer))
   t0.Columns("TrackYear").AllowDBNull = false
   t0.Columns("TrackYear").ReadOnly = false
  t0.Columns.Add("PlayCount", GetType(Integer))
   t0.Columns("PlayCount").AllowDBNull = false
   t0.Columns("PlayCount").ReadOnly = false
  t0.Columns.Add("LastPlayed", GetType(DateTime))
   t0.Columns("LastPlayed").AllowDBNull = true
   t0.Columns("LastPlayed").ReadOnly = false
   ' Single-column key on IncNo; PrimaryKey(0) below reads back that same column.
   ds.Tables("DJMusic").PrimaryKey = _
    new System.Data.DataColumn() _
   { _
    ds.Tables("DJMusic").Columns("IncNo") _
   }
   ' AutoIncrement fills IncNo when a row is added, which is how rows created through NewDJMusic
   ' get a key even though the column is read-only.
   ds.Tables("DJMusic").PrimaryKey( _
    0).AutoIncrement = true
   ' With a seed of -1000000 and a step of -1, rows added in memory get IncNo values that count
   ' down: the first gets -1000000, the next -1000001, then -1000002.
   ds.Tables("DJMusic").PrimaryKey( _
    0).AutoIncrementSeed = -1000000
   ds.Tables("DJMusic").PrimaryKey( _
    0).AutoIncrementStep = -1
 End Sub
End Class

''' <summary>
''' Each constructor hands the base class a freshly built DataSet, which the methods below reach
''' through the DataSet property. That DataSet holds rows created by NewAudioPlay and NewDJMusic,
''' while the Get methods query into separate DataSets built per call.
''' </summary>
Public Class DataManager
 Inherits OrmLib.DataManagerBase
 ''' <summary>
 ''' Cache for GetLookups; it stays Nothing until the first call.
 ''' </summary>
 Friend lookups As Lookups

 ''' <summary>
 ''' The three constructors differ only in how the connection is supplied: a DSN string, a
 ''' SqlConnection or a SqlTransaction. Each passes its own new DataSet, so two managers never share
 ''' in-memory rows.
 ''' </summary>
 Public Sub New(ByVal dsn As String)
  MyBase.New(dsn, OrmDataSet.NewDataSet)
 End Sub

 Public Sub New(ByVal connection As SqlConnection)
  MyBase.New(connection, OrmDataSet.NewDataSet)
 End Sub

 Public Sub New(ByVal transaction As SqlTransaction)
  MyBase.New(transaction, OrmDataSet.NewDataSet)
 End Sub

 ''' <summary>
 ''' Builds the Lookups object on the first call from this manager's Dsn and returns the same
 ''' instance on every later call.
 ''' </summary>
 Friend Function GetLookups() As Lookups
  If lookups Is Nothing Then
   lookups = New Lookups(Dsn)
  End If
  Return lookups
 End Function

 '##########################################################
 '### GET OBJECT
 '##########################################################

 Public Function NewAudioPlay(ByVal AudioID As Integer) As AudioPlay 
  ' The row is taken from and added to the manager's own DataSet. The new object is therefore
  ' visible to GetAudioPlayFromDataSet and GetAudioPlayCollectionFromDataSet.
  Dim row As DataRow = DataSet.Tables("AudioPlay").NewRow
  DataSet.Tables("AudioPlay").Rows.Add(row)
  Dim audioPlayItem As New AudioPlay(Me, row)
  ' The key is assigned through the wrapper after the row is already in the table; PlayDate, the
  ' other half of the key, is not set here.
  audioPlayItem.AudioID = AudioID
  Return audioPlayItem
 End Function

 '##########################################################
 Public Function GetAudioPlay(ParamArray relations() As OrmLib.DataManagerBase.FetchPathRelation) As AudioPlay 
  ' Each call builds a fresh DataSet, so fetched rows stay apart from the manager's own DataSet
  ' and from earlier fetches.
  Dim fetchedDataSet As DataSet = OrmDataSet.NewDataSet()
  ' The only difference from the collection version is False as the last argument, where the
  ' collection version passes True.
  FillDataSet(CreateSql("AudioPlay", relations), fetchedDataSet, False)
  Dim row As DataRow = GetRow(fetchedDataSet, "AudioPlay")
  ' When GetRow finds no row, the method returns Nothing rather than an empty object.
  If row Is Nothing Then
   Return Nothing
  Else
   ' The wrapper is given this manager, but its row belongs to fetchedDataSet, not to the
   ' manager's DataSet.
   Return New AudioPlay(Me, row)
  End If
 End Function

 '##########################################################
 Public Function GetAudioPlayFromDataSet(ByVal AudioID As Integer, ByVal PlayDate As DateTime) As AudioPlay
  ' Runs no query: it scans the rows already in the manager's DataSet in order and stops at the
  ' first match, so the cost grows linearly with the row count.
  Dim row As DataRow = Nothing
  Dim itRow As DataRow
  For Each itRow In DataSet.Tables("AudioPlay").Rows
   Dim itPlayDate As DateTime
   itPlayDate = itRow("PlayDate")
   ' Both sides use the default DateTime string form, which drops fractions of a second. Two
   ' times that differ only in milliseconds therefore match. Both halves of the key, AudioID and
   ' PlayDate, are compared.
   If itRow("AudioID") = AudioID AndAlso itPlayDate.ToString = PlayDate.ToString Then
    row = itRow
    Exit For
   End If
  Next
  If row Is Nothing Then
   Return Nothing
  Else
   Return New AudioPlay(Me, row)
  End If
 End Function
 '##########################################################
 '### GET COLLECTION
 '##########################################################
 Public Function GetAudioPlayCollection() As AudioPlayCollection 
  ' Parameterless overload: it uses a bare FetchPath.AudioPlay, which is a relation with an empty
  ' list and the alias "AudioPlay".
  Return GetAudioPlayCollection(FetchPath.AudioPlay)
 End Function

 '##########################################################
 Public Function GetAudioPlayCollection(ParamArray relations() As OrmLib.DataManagerBase.FetchPathRelation) As AudioPlayCollection 
  Dim fetchedDataSet As DataSet = OrmDataSet.NewDataSet()
  FillDataSet(CreateSql("AudioPlay", relations), fetchedDataSet, True)
  Dim rows() As DataRow = GetRows(fetchedDataSet, "AudioPlay")
  ' When GetRows returns Nothing, the method returns Nothing rather than an empty collection, so
  ' callers must check for it.
  If rows Is Nothing Then
   Return Nothing
  Else
   Dim collectionAudioPlay As New AudioPlayCollection()
   Dim row As DataRow
   For Each row in rows 
    collectionAudioPlay.Add(New AudioPlay(Me, row))
   Next
   ' The manager is attached to the collection only after all items have been added.
   collectionAudioPlay.DataManager = Me
   Return collectionAudioPlay
  End If
 End Function

 '##########################################################
 Public Function GetAudioPlayCollectionFromDataSet() As AudioPlayCollection 
  ' Reads the manager's own DataSet rather than querying, so it returns rows created by
  ' NewAudioPlay and any others held there, wrapping each in table order.
  Dim rows() As DataRow = GetRows(DataSet, "AudioPlay")
  Dim collectionAudioPlay As New AudioPlayCollection()
  Dim row As DataRow
  For Each row in rows 
   collectionAudioPlay.Add(New AudioPlay(Me, row))
  Next
  collectionAudioPlay.DataManager = Me
  Return collectionAudioPlay
 End Function

 '##########################################################
 '### GET OBJECT
 '##########################################################

 Public Function NewDJMusic(ByVal FilePath As String, ByVal Filename As String) As DJMusic 
  ' Follows the same pattern as NewAudioPlay. IncNo comes from the column's auto-increment, so on
  ' a table with no earlier added rows, the first DJMusic created gets -1000000.
  Dim row As DataRow = DataSet.Tables("DJMusic").NewRow
  DataSet.Tables("DJMusic").Rows.Add(row)
  Dim musicItem As New DJMusic(Me, row)
  ' The schema caps FilePath at 500 characters and Filename at 255, so longer values raise an
  ' exception at these assignments.
  musicItem.FilePath = FilePath
  musicItem.Filename = Filename
  Return musicItem
 End Function

 '##########################################################
 Public Function GetDJMusic(ParamArray relations() As OrmLib.DataManagerBase.FetchPathRelation) As DJMusic 
  ' Same flow as GetAudioPlay: one fresh DataSet per call, and Nothing when no row comes back.
  Dim fetchedDataSet As DataSet = OrmDataSet.NewDataSet()
  FillDataSet(CreateSql("DJMusic", relations), fetchedDataSet, False)
  Dim row As DataRow = GetRow(fetchedDataSet, "DJMusic")
  If row Is Nothing Then
   Return Nothing
  Else
   Return New DJMusic(Me, row)
  End If
 End Function

 '##########################################################
 Public Function GetDJMusicFromDataSet(ByVal IncNo As Integer) As DJMusic
  ' Scans the manager's own rows for the given IncNo and returns the first match, or Nothing if
  ' there is none.
  Dim row As DataRow = Nothing
  Dim itRow As DataRow
  For Each itRow In DataSet.Tables("DJMusic").Rows
   Dim itIncNo As Integer
   itIncNo = itRow("IncNo")
   ' The ToString forms of two Integers are equal exactly when the numbers are equal, so this acts
   ' as an integer comparison. For example, IncNo -1000001 finds the row that the auto-increment
   ' numbered second.
   If itIncNo.ToString = IncNo.ToString Then
    row = itRow
    Exit For
   End If
  Next
  If row Is Nothing Then
   Return Nothing
  Else
   Return New DJMusic(Me, row)
  End If
 End Function
 '##########################################################
 '### GET COLLECTION
 '##########################################################
 Public Function GetDJMusicCollection() As DJMusicCollection 
  ' Parameterless overload: it uses a bare FetchPath.DJMusic with an empty list and the alias
  ' "DJMusic".
  Return GetDJMusicCollection(FetchPath.DJMusic)
 End Function

 '##########################################################
 Public Function GetDJMusicCollection(ParamArray relations() As OrmLib.DataManagerBase.FetchPathRelation) As DJMusicCollection 
  Dim fetchedDataSet As DataSet = OrmDataSet.NewDataSet()
  FillDataSet(CreateSql("DJMusic", relations), fetchedDataSet, True)
  Dim rows() As DataRow = GetRows(fetchedDataSet, "DJMusic")
  ' As with AudioPlay, a Nothing result from GetRows gives Nothing instead of an empty collection.
  If rows Is Nothing Then
   Return Nothing
  Else
   Dim collectionDJMusic As New DJMusicCollection()
   Dim row As DataRow
   For Each row in rows 
    collectionDJMusic.Add(New DJMusic(Me, row))
   Next
   collectionDJMusic.DataManager = Me
   Return collectionDJMusic
  End If
 End Function

 '##########################################################
 Public Function GetDJMusicCollectionFromDataSet() As DJMusicCollection 
  ' Reads the manager's own DataSet rather than querying, wrapping each DJMusic row in table
  ' order, including rows created by NewDJMusic.
  Dim rows() As DataRow = GetRows(DataSet, "DJMusic")
  Dim collectionDJMusic As New DJMusicCollection()
  Dim row As DataRow
  For Each row in rows 
   collectionDJMusic.Add(New DJMusic(Me, row))
  Next
  collectionDJMusic.DataManager = Me
  Return collectionDJMusic
 End Function

End Class
