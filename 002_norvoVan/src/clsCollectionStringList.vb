''' <summary>
''' A string-typed list built on CollectionBase, whose inherited List stores the entries while these
''' members only narrow the element type to String.
''' </summary>
Public Class clsCollectionStringList

    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As String
        Get
            Return CType(List.Item(index), String)
        End Get
        Set(ByVal Value As String)
            List.Item(index) = Value
        End Set
    End Property

    ' Interface functions

    Public Sub Insert(ByVal index As Integer, ByVal value As String)
        List.Insert(index, CType(value, String))
    End Sub

    ''' <summary>
    ''' Returns the zero-based position of the new entry, so the first Add on an empty list gives 0.
    ''' </summary>
    Public Function Add(ByVal value As String) As Integer
        Return (List.Add(CType(value, String)))
    End Function

    ''' <summary>
    ''' Gives -1 when the value is absent.
    ''' </summary>
    Public Function IndexOf(ByVal value As String) As Integer
        Return (List.IndexOf(CType(value, String)))
    End Function

    Public Sub Remove(ByVal value As String)
        List.Remove(CType(value, String))
    End Sub

    Public Function Contains(ByVal value As String) As Boolean
        Return (List.Contains(CType(value, String)))
    End Function

End Class
