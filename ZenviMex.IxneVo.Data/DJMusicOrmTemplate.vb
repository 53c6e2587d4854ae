' Maps one DataRow of music-library data onto typed properties: text columns come back as String
' or Nothing, and numeric and date columns come back as System.Data.SqlTypes values whose Null
' stands for DBNull. Every getter checks the row state and, for a row already marked Deleted,
' reads the Original version, because ADO.NET refuses current-version reads on deleted rows.
' Setters write straight into the row field, so changes stay in the DataRow and its DataTable
' until other code persists them. A string-keyed default property lets callers reach any of these
' members by name through reflection.
Option Strict On
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection


Public MustInherit Class DJMusicOrmTemplate
    Inherits Business

' Base constructor
    Friend Sub New(ByVal dataContext As DataManager, ByVal dr As DataRow)
        MyBase.New(dataContext)
        row = dr
    End Sub

	''' <summary>
	''' Lookup uses the exact, case-sensitive public member name on the runtime type, so overrides
	''' in DJMusic or further subclasses win. For example, Item("Title") finds the Title property;
	''' Item("Foo") with no Foo property falls back to a parameterless GetFoo method, and returns
	''' Nothing when neither exists.
	''' </summary>
	Default  Overloads Property Item( ByVal propertyName As String) As Object
		Get
			' Type.EmptyTypes limits the Get-method fallback to overloads taking no arguments, so
			' a GetX(Integer) overload is never picked.
			Dim paramTypes() As Type = Type.EmptyTypes
			
			Dim pi As PropertyInfo = Me.GetType().GetProperty(propertyName) 
			' A write-only property fails CanRead and is treated like a missing one, dropping to
			' the GetX method search.
			If (Not pi Is Nothing) AndAlso pi.CanRead Then
				Return pi.GetValue(Me, Nothing)
			Else
				Dim mi As MethodInfo = Me.GetType().GetMethod("Get" & propertyName, paramTypes)
				If (Not mi Is Nothing) Then
					Return mi.Invoke(Me, Nothing)
				Else
					Return Nothing
				End If
			End If
		End Get
		Set(ByVal value As Object)
			' The setter mirrors the getter, trying a writable property first and then a SetX
			' method; if neither exists the assignment is silently ignored. Read-only IncNo
			' therefore falls through to a SetIncNo lookup.
			Dim pi As PropertyInfo = Me.GetType().GetProperty(propertyName) 
			If (Not pi Is Nothing) AndAlso pi.CanWrite Then
				' The value is passed unconverted, so a value of an incompatible type makes
				' SetValue throw rather than being coerced.
				pi.SetValue(Me, value, Nothing)
			Else
				' Unlike the getter, this lookup passes no parameter types, so GetMethod throws
				' AmbiguousMatchException when more than one public SetX overload exists.
				Dim mi As MethodInfo = Me.GetType().GetMethod("Set" & propertyName)
				If (Not mi Is Nothing) Then
					' The single value becomes the only argument; a method whose parameter type
					' does not accept it makes Invoke throw.
					mi.Invoke(Me, New Object(){value})
				End If
			End If
		End Set
	End Property

    ''' <summary>
    ''' This is True once Delete has been called on a row that already existed. A row that was added
    ''' and then deleted becomes Detached instead, so it returns False here.
    ''' </summary>
    Public Function IsDeleted() As Boolean
        Return (row.RowState = DataRowState.Deleted)
    End Function

    ''' <summary>
    ''' Read-only: the wrapper offers no way to assign IncNo, the same kind of value
    ''' StoredProcedures.sp_PlaySong takes as its parameter.
    ''' </summary>
    Public Overridable ReadOnly Property IncNo() As Int32
    Get
    ' There is no DBNull check, so a null IncNo makes the Int32 conversion throw instead of
    ' returning zero.
    If row.rowState<> row.rowstate.deleted then Return CType(row("IncNo"), System.Int32) Else Return CType(row("IncNo", DataRowVersion.Original), System.Int32)
    End Get

End Property

    ''' <summary>
    ''' Every string column follows this pattern: DBNull is returned as Nothing, not as an empty
    ''' string, and a Deleted row reads its Original version.
    ''' </summary>
    Public Overridable Property FilePath() As System.String
    Get
    ' The deleted branch passes the DataColumn object because DataRow.IsNull offers a
    ' version-taking overload only for a DataColumn, not for a column name. IIf evaluates both
    ' arms, which does not throw here since indexing a null column yields DBNull.
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("FilePath"),Nothing,row("FilePath")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("FilePath"), DataRowVersion.Original),Nothing,row("FilePath", DataRowVersion.Original)), System.String)
    End Get
    Set

        ' Only the current version changes; the Original version that the deleted-row getter reads
        ' stays as it was until the row's changes are accepted.
        row("FilePath") = value

    End Set
End Property

    Public Overridable Property Filename() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("Filename"),Nothing,row("Filename")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("Filename"), DataRowVersion.Original),Nothing,row("Filename", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("Filename") = value

    End Set
End Property

    ''' <summary>
    ''' Reads after a Delete show the title as last loaded or accepted, not any edit made before
    ''' deleting.
    ''' </summary>
    Public Overridable Property Title() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("Title"),Nothing,row("Title")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("Title"), DataRowVersion.Original),Nothing,row("Title", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("Title") = value

    End Set
End Property

    Public Overridable Property Artist() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("Artist"),Nothing,row("Artist")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("Artist"), DataRowVersion.Original),Nothing,row("Artist", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("Artist") = value

    End Set
End Property

    Public Overridable Property Album() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("Album"),Nothing,row("Album")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("Album"), DataRowVersion.Original),Nothing,row("Album", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("Album") = value

    End Set
End Property

    Public Overridable Property Comment() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("Comment"),Nothing,row("Comment")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("Comment"), DataRowVersion.Original),Nothing,row("Comment", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("Comment") = value

    End Set
End Property

    Public Overridable Property Genre() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("Genre"),Nothing,row("Genre")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("Genre"), DataRowVersion.Original),Nothing,row("Genre", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("Genre") = value

    End Set
End Property

    Public Overridable Property Mood() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("Mood"),Nothing,row("Mood")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("Mood"), DataRowVersion.Original),Nothing,row("Mood", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("Mood") = value

    End Set
End Property

    ''' <summary>
    ''' Held as a String, so no numeric range check applies and any text the column accepts can be
    ''' stored.
    ''' </summary>
    Public Overridable Property TrackNo() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("TrackNo"),Nothing,row("TrackNo")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("TrackNo"), DataRowVersion.Original),Nothing,row("TrackNo", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("TrackNo") = value

    End Set
End Property

    Public Overridable Property DriveLabel() As System.String
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(IIf(row.IsNull("DriveLabel"),Nothing,row("DriveLabel")), System.String) Else Return CType(IIf(row.IsNull(row.Table.Columns("DriveLabel"), DataRowVersion.Original),Nothing,row("DriveLabel", DataRowVersion.Original)), System.String)
    End Get
    Set

        row("DriveLabel") = value

    End Set
End Property

    ''' <summary>
    ''' Nullable numeric columns surface as SqlTypes so callers can test IsNull instead of handling
    ''' DBNull. The same shape repeats for every SqlInt16, SqlInt32, SqlDouble and SqlDateTime
    ''' property below.
    ''' </summary>
    Public Overridable Property BPM() As System.Data.SqlTypes.SqlInt16
    Get
        Dim newVal As SqlTypes.SqlInt16
        If row.RowState <> DataRowState.Deleted Then
            ' DBNull is tested before conversion because CType of DBNull.Value to Int16 would
            ' throw.
            If IsDbNull(row("BPM")) Then
                Return SqlTypes.SqlInt16.Null
            Else
                ' CType converts the boxed column value to Int16, so a stored value outside -32768
                ' to 32767, such as 40000, raises an overflow instead of being truncated.
                newVal = New SqlTypes.SqlInt16(CType(row("BPM"), System.Int16))
                Return newVal
            End If
        Else
            ' The Original version holds the values as last loaded or accepted, so a deleted row
            ' reports those values, not edits made before deleting.
            If IsDbNull(row("BPM", DataRowVersion.Original)) Then
                Return SqlTypes.SqlInt16.Null
            Else
                newVal = New SqlTypes.SqlInt16(CType(row("BPM", System.Data.DataRowVersion.Original), System.Int16))
                Return newVal
            End If
        End If
    End Get
    Set

    ' SqlInt16.Null is written back as DBNull.Value; otherwise the unwrapped Short is stored. For
    ' example, New SqlInt16(120) stores 120, while SqlInt16.Null clears the column. Testing IsNull
    ' first matters because reading Value on a Null SqlInt16 throws SqlNullValueException.
    If value.IsNull then row("BPM") = DbNull.Value Else row("BPM") = value.Value

    End Set
End Property

    ''' <summary>
    ''' This uses the same SqlInt16 mapping as BPM, and null round-trips: setting SqlInt16.Null and
    ''' reading back returns SqlInt16.Null.
    ''' </summary>
    Public Overridable Property Rating() As System.Data.SqlTypes.SqlInt16
    Get
        Dim newVal As SqlTypes.SqlInt16
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("Rating")) Then
                Return SqlTypes.SqlInt16.Null
            Else
                newVal = New SqlTypes.SqlInt16(CType(row("Rating"), System.Int16))
                Return newVal
            End If
        Else
            If IsDbNull(row("Rating", DataRowVersion.Original)) Then
                Return SqlTypes.SqlInt16.Null
            Else
                newVal = New SqlTypes.SqlInt16(CType(row("Rating", System.Data.DataRowVersion.Original), System.Int16))
                Return newVal
            End If
        End If
    End Get
    Set

    If value.IsNull then row("Rating") = DbNull.Value Else row("Rating") = value.Value

    End Set
End Property

    ''' <summary>
    ''' This uses the same Int16 range and null handling as BPM and Rating.
    ''' </summary>
    Public Overridable Property MSNRating() As System.Data.SqlTypes.SqlInt16
    Get
        Dim newVal As SqlTypes.SqlInt16
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("MSNRating")) Then
                Return SqlTypes.SqlInt16.Null
            Else
                newVal = New SqlTypes.SqlInt16(CType(row("MSNRating"), System.Int16))
                Return newVal
            End If
        Else
            If IsDbNull(row("MSNRating", DataRowVersion.Original)) Then
                Return SqlTypes.SqlInt16.Null
            Else
                newVal = New SqlTypes.SqlInt16(CType(row("MSNRating", System.Data.DataRowVersion.Original), System.Int16))
                Return newVal
            End If
        End If
    End Get
    Set

    If value.IsNull then row("MSNRating") = DbNull.Value Else row("MSNRating") = value.Value

    End Set
End Property

    ''' <summary>
    ''' Doubles are wrapped in SqlDouble, which rejects NaN and infinity, so constructing one from
    ''' such a stored value throws OverflowException.
    ''' </summary>
    Public Overridable Property CueIn() As System.Data.SqlTypes.SqlDouble
    Get
        Dim newVal As SqlTypes.SqlDouble
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("CueIn")) Then
                Return SqlTypes.SqlDouble.Null
            Else
                newVal = New SqlTypes.SqlDouble(CType(row("CueIn"), System.Double))
                Return newVal
            End If
        Else
            If IsDbNull(row("CueIn", DataRowVersion.Original)) Then
                Return SqlTypes.SqlDouble.Null
            Else
                newVal = New SqlTypes.SqlDouble(CType(row("CueIn", System.Data.DataRowVersion.Original), System.Double))
                Return newVal
            End If
        End If
    End Get
    Set

    ' Value is read only when IsNull is False, since reading Value of SqlDouble.Null throws
    ' SqlNullValueException.
    If value.IsNull then row("CueIn") = DbNull.Value Else row("CueIn") = value.Value

    End Set
End Property

    Public Overridable Property CueOut() As System.Data.SqlTypes.SqlDouble
    Get
        Dim newVal As SqlTypes.SqlDouble
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("CueOut")) Then
                Return SqlTypes.SqlDouble.Null
            Else
                newVal = New SqlTypes.SqlDouble(CType(row("CueOut"), System.Double))
                Return newVal
            End If
        Else
            If IsDbNull(row("CueOut", DataRowVersion.Original)) Then
                Return SqlTypes.SqlDouble.Null
            Else
                newVal = New SqlTypes.SqlDouble(CType(row("CueOut", System.Data.DataRowVersion.Original), System.Double))
                Return newVal
            End If
        End If
    End Get
    Set

    If value.IsNull then row("CueOut") = DbNull.Value Else row("CueOut") = value.Value

    End Set
End Property

    ''' <summary>
    ''' Held as Int16, so a stored length above 32767, in whatever unit the column uses, cannot be
    ''' read through this property.
    ''' </summary>
    Public Overridable Property TrackLength() As System.Data.SqlTypes.SqlInt16
    Get
        Dim newVal As SqlTypes.SqlInt16
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("TrackLength")) Then
                Return SqlTypes.SqlInt16.Null
            Else
                newVal = New SqlTypes.SqlInt16(CType(row("TrackLength"), System.Int16))
                Return newVal
            End If
        Else
            If IsDbNull(row("TrackLength", DataRowVersion.Original)) Then
                Return SqlTypes.SqlInt16.Null
            Else
                newVal = New SqlTypes.SqlInt16(CType(row("TrackLength", System.Data.DataRowVersion.Original), System.Int16))
                Return newVal
            End If
        End If
    End Get
    Set

    If value.IsNull then row("TrackLength") = DbNull.Value Else row("TrackLength") = value.Value

    End Set
End Property

    ''' <summary>
    ''' This follows the same SqlDouble mapping and NaN restriction as CueIn.
    ''' </summary>
    Public Overridable Property PostIn() As System.Data.SqlTypes.SqlDouble
    Get
        Dim newVal As SqlTypes.SqlDouble
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("PostIn")) Then
                Return SqlTypes.SqlDouble.Null
            Else
                newVal = New SqlTypes.SqlDouble(CType(row("PostIn"), System.Double))
                Return newVal
            End If
        Else
            If IsDbNull(row("PostIn", DataRowVersion.Original)) Then
                Return SqlTypes.SqlDouble.Null
            Else
                newVal = New SqlTypes.SqlDouble(CType(row("PostIn", System.Data.DataRowVersion.Original), System.Double))
                Return newVal
            End If
        End If
    End Get
    Set

    If value.IsNull then row("PostIn") = DbNull.Value Else row("PostIn") = value.Value

    End Set
End Property

    ''' <summary>
    ''' This follows the same SqlDouble mapping and NaN restriction as CueIn and PostIn.
    ''' </summary>
    Public Overridable Property PostOut() As System.Data.SqlTypes.SqlDouble
    Get
        Dim newVal As SqlTypes.SqlDouble
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("PostOut")) Then
                Return SqlTypes.SqlDouble.Null
            Else
                newVal = New SqlTypes.SqlDouble(CType(row("PostOut"), System.Double))
                Return newVal
            End If
        Else
            If IsDbNull(row("PostOut", DataRowVersion.Original)) Then
                Return SqlTypes.SqlDouble.Null
            Else
                newVal = New SqlTypes.SqlDouble(CType(row("PostOut", System.Data.DataRowVersion.Original), System.Double))
                Return newVal
            End If
        End If
    End Get
    Set

    If value.IsNull then row("PostOut") = DbNull.Value Else row("PostOut") = value.Value

    End Set
End Property

    ''' <summary>
    ''' Converted through Int32 rather than Int16, so the full Int32 range of the column reads
    ''' without overflow.
    ''' </summary>
    Public Overridable Property TrackYear() As System.Data.SqlTypes.SqlInt32
    Get
        Dim newVal As SqlTypes.SqlInt32
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("TrackYear")) Then
                Return SqlTypes.SqlInt32.Null
            Else
                newVal = New SqlTypes.SqlInt32(CType(row("TrackYear"), System.Int32))
                Return newVal
            End If
        Else
            If IsDbNull(row("TrackYear", DataRowVersion.Original)) Then
                Return SqlTypes.SqlInt32.Null
            Else
                newVal = New SqlTypes.SqlInt32(CType(row("TrackYear", System.Data.DataRowVersion.Original), System.Int32))
                Return newVal
            End If
        End If
    End Get
    Set

    If value.IsNull then row("TrackYear") = DbNull.Value Else row("TrackYear") = value.Value

    End Set
End Property

    ''' <summary>
    ''' Under SqlInt32 arithmetic a Null count plus one stays Null, so a caller incrementing this
    ''' must handle Null first. For example, a count of 7 plus 1 gives 8, but Null plus 1 gives
    ''' Null.
    ''' </summary>
    Public Overridable Property PlayCount() As System.Data.SqlTypes.SqlInt32
    Get
        Dim newVal As SqlTypes.SqlInt32
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("PlayCount")) Then
                Return SqlTypes.SqlInt32.Null
            Else
                newVal = New SqlTypes.SqlInt32(CType(row("PlayCount"), System.Int32))
                Return newVal
            End If
        Else
            If IsDbNull(row("PlayCount", DataRowVersion.Original)) Then
                Return SqlTypes.SqlInt32.Null
            Else
                newVal = New SqlTypes.SqlInt32(CType(row("PlayCount", System.Data.DataRowVersion.Original), System.Int32))
                Return newVal
            End If
        End If
    End Get
    Set

    If value.IsNull then row("PlayCount") = DbNull.Value Else row("PlayCount") = value.Value

    End Set
End Property

    ''' <summary>
    ''' SqlDateTime has a narrower range than DateTime, so a stored value below SqlDateTime.MinValue
    ''' makes the constructor throw. Times are also rounded to SqlDateTime's 1/300-second precision.
    ''' </summary>
    Public Overridable Property LastPlayed() As System.Data.SqlTypes.SqlDateTime
    Get
        Dim newVal As SqlTypes.SqlDateTime
        If row.RowState <> DataRowState.Deleted Then
            If IsDbNull(row("LastPlayed")) Then
                Return SqlTypes.SqlDateTime.Null
            Else
                newVal = New SqlTypes.SqlDateTime(CType(row("LastPlayed"), System.DateTime))
                Return newVal
            End If
        Else
            If IsDbNull(row("LastPlayed", DataRowVersion.Original)) Then
                Return SqlTypes.SqlDateTime.Null
            Else
                newVal = New SqlTypes.SqlDateTime(CType(row("LastPlayed", System.Data.DataRowVersion.Original), System.DateTime))
                Return newVal
            End If
        End If
    End Get
    Set

    ' value.Value returns a DateTime already rounded to SqlDateTime precision, so the row stores
    ' the rounded time.
    If value.IsNull then row("LastPlayed") = DbNull.Value Else row("LastPlayed") = value.Value

    End Set
End Property

End Class
