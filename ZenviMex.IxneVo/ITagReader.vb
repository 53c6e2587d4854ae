''' <summary>
''' Base for the tag readers: each member reports failure or Nothing until a subclass overrides it,
''' and the Tag setter discards its value.
''' </summary>
Public Class ITagReader
    Public Overridable Function ReadTag(ByVal strFileName As String) As Boolean
        Return False
    End Function

    Public Overridable Function SupportsFile(ByVal strFileName As String) As Boolean
        Return False
    End Function

    Public Overridable Property Tag() As MusicTag
        Get
            Return Nothing
        End Get
        Set(ByVal Value As MusicTag)

        End Set
    End Property

End Class
