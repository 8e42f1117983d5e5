Imports Zalrilia.Collections

Public Class KeyedCollectionTests

    <Fact>
    Public Sub ItemsAndKeysSurviveBytesRoundTrip()
        Dim original As New KeyedCollection(Of String, KeyedItem)
        original.Add(New KeyedItem("one", 1))
        original.Add(New KeyedItem("two", 2))

        Dim loaded As New KeyedCollection(Of String, KeyedItem)
        loaded.FromBytes(original.ToBytes())

        Assert.Equal(2, loaded.Count)
        Assert.Equal(1, loaded("one").Value)
        Assert.Equal(2, loaded("two").Value)
    End Sub

    <Fact>
    Public Sub ChangingItemKeyMovesLookup()
        Dim collection As New KeyedCollection(Of String, KeyedItem)
        Dim item As New KeyedItem("old", 7)
        collection.Add(item)

        item.Rename("new")

        Assert.False(collection.Contains("old"))
        Assert.Same(item, collection("new"))
    End Sub

End Class
