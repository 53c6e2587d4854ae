' Concrete DJMusic row and collection types; the row class only passes its DataManager and DataRow
' to the template base.
Option Strict On
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient


Public Class DJMusic
    Inherits DJMusicOrmTemplate


    Friend Sub New(ByVal dataContext As DataManager, ByVal dr As DataRow)
        MyBase.New(dataContext, dr)
        row = dr
    End Sub

End Class


Public Class DJMusicCollection
    Inherits DJMusicCollectionOrmTemplate

End Class
