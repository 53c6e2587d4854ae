' Base for business objects tied to a DataManager: construction caches the context and its
' DataSet, and row gives DataManagers access to the backing DataRow.
Imports OrmLib
Imports System
Imports System.Data

<Serializable()> _
Public MustInherit Class Business
    Inherits BusinessBase

    Friend DataContext As DataManager

    Protected DataSet As DataSet

    Protected Relations As DataRelationCollection

    Protected Sub New(ByVal context As DataManager)

        Me.DataContext = context
        ' Captured at construction, so if the context later replaces its DataSet, this field keeps
        ' the old one.
        Me.DataSet = context.DataSet

    End Sub

    'Allow DataManagers to set and Get the Row
    Friend Property row() As DataRow
        Get
            Return dataRow
        End Get
        Set(ByVal value As DataRow)
            dataRow = value
        End Set
    End Property

End Class
