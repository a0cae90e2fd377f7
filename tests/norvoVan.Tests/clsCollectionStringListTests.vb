
''' <summary>
''' Checks that clsCollectionStringList keeps its order through Add, Insert, indexed set and Remove,
''' and that removing an absent value throws ArgumentException.
''' </summary>
Public Class clsCollectionStringListTests

    <Fact>
    Public Sub AddInsertIndexAndRemoveKeepOrder()
        Dim list As New clsCollectionStringList()
        list.Add("b")
        list.Insert(0, "a")
        list.Add("c")
        list(2) = "d"
        ' This leaves a, d, so "d" sits at index 1.
        list.Remove("b")
        Assert.Equal(New String() {"a", "d"}, list.Cast(Of String)().ToArray())
        Assert.Equal(1, list.IndexOf("d"))
        Assert.False(list.Contains("b"))
    End Sub

    <Fact>
    Public Sub RemovingAnAbsentValueThrows()
        Dim list As New clsCollectionStringList()
        list.Add("a")
        Assert.Throws(Of ArgumentException)(Sub() list.Remove("x"))
    End Sub

End Class
