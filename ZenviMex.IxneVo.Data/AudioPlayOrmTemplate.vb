' Wraps one AudioPlay DataRow, exposing AudioID and PlayDate as typed properties that read and
' write the row's columns directly. Each getter reads the Original version once the row is
' Deleted, because a deleted DataRow rejects current-version reads. A string-keyed default
' property reaches the same members by name through reflection, falling back to GetX and SetX
' methods.
Option Strict On
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Reflection


Public MustInherit Class AudioPlayOrmTemplate
    Inherits Business

' Base constructor
    Friend Sub New(ByVal dataContext As DataManager, ByVal dr As DataRow)
        MyBase.New(dataContext)
        row = dr
    End Sub

	''' <summary>
	''' An unknown name reads as Nothing and a write to it is ignored; for example, Item("AudioID")
	''' returns the boxed Int32.
	''' </summary>
	Default  Overloads Property Item( ByVal propertyName As String) As Object
		Get
			Dim paramTypes() As Type = Type.EmptyTypes
			
			Dim pi As PropertyInfo = Me.GetType().GetProperty(propertyName) 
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
			Dim pi As PropertyInfo = Me.GetType().GetProperty(propertyName) 
			If (Not pi Is Nothing) AndAlso pi.CanWrite Then
				pi.SetValue(Me, value, Nothing)
			Else
				Dim mi As MethodInfo = Me.GetType().GetMethod("Set" & propertyName)
				If (Not mi Is Nothing) Then
					mi.Invoke(Me, New Object(){value})
				End If
			End If
		End Set
	End Property

    Public Function IsDeleted() As Boolean
        Return (row.RowState = DataRowState.Deleted)
    End Function

    Public Overridable Property AudioID() As Int32
    Get
    ' There is no DBNull check, so a null AudioID or PlayDate makes CType throw.
    If row.rowState<> row.rowstate.deleted then Return CType(row("AudioID"), System.Int32) Else Return CType(row("AudioID", DataRowVersion.Original), System.Int32)
    End Get
    Set

        row("AudioID") = value

    End Set
End Property

    Public Overridable Property PlayDate() As System.DateTime
    Get
    If row.rowState<> row.rowstate.deleted then Return CType(row("PlayDate"), System.DateTime) Else Return CType(row("PlayDate", DataRowVersion.Original), System.DateTime)
    End Get
    Set

        row("PlayDate") = value

    End Set
End Property

End Class
