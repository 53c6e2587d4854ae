' Rebuilds a lookup DataSet through a DataManager created from the given dsn; the constructor runs
' one refresh immediately.
Option Strict On
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class Lookups
	
	Dim data as DataManager

	Public Sub New(dsn As String)
		data = new DataManager(dsn)
		RefreshLookups()
	End Sub

	Public Function RefreshLookups() As DataSet
		Dim sqlAll as New String(CType("", Char()))
		Dim dsLookup As DataSet
		Dim r As DataRow
		' Criteria and table order persist on the DataManager between calls, so both are cleared
		' before each fill.
		data.QueryCriteria.Clear
		data.OrderedTables.Clear
		dsLookup = OrmDataSet.NewDataSet
		
		data.FillDataSet(sqlAll, dsLookup, true)
				
		
		Dim a As DataTable
		If sqlAll.Length > 0 And Not a Is Nothing  Then
			Return dsLookup
		Else
			' no lookups refreshed
			Return Nothing
		End If 

	End Function

End Class
