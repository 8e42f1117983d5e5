Imports System.Collections.Specialized
Imports Zalrilia.Collections

Public Class CollectionTests

    <Fact>
    Public Sub ItemsAndKeysSurviveBytesRoundTrip()
        Dim original As New KeyedCollection(Of String, KeyedItem)
        original.Add(New KeyedItem("one", 1))
        original.Add(New KeyedItem("two", 2))

        Dim loaded As New KeyedCollection(Of String, KeyedItem)
        ' ToBytes produces the whole collection as one array. FromBytes on a new, empty collection
        ' must rebuild both items and their key lookup.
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

        ' The rename goes only through the item, so the collection must stop matching the old key
        ' and find the same instance under the new one.
        item.Rename("new")

        Assert.False(collection.Contains("old"))
        Assert.Same(item, collection("new"))
    End Sub

    <Fact>
    Public Sub KeyedCollectionWrittenAsFieldKeepsStreamAligned()
        Dim collection As New KeyedCollection(Of String, KeyedItem)
        collection.Add(New KeyedItem("one", 1))
        Dim bytes As Byte()
        Using writer As New KeyValuePairWriter()
            writer.Write("Coll", collection)
            writer.Write("Next", 42)
            bytes = writer.ToBytes()
        End Using

        ' The field header's size skips the whole collection.
        Using reader As New KeyValuePairReader(bytes)
            ' ReadField gives the key and the byte size that the writer filled in from the count
            ' the collection returned. Skipping Size must therefore land exactly on the Next
            ' header.
            reader.SkipBytes(reader.ReadField().Size)
            Dim nextField As FieldKey = reader.ReadField()
            Assert.Equal("Next", nextField.Key)
            Assert.Equal(42, reader.ReadInteger(nextField.Size))
        End Using

        ' The collection loads from the field and leaves the reader at the next one.
        Using reader As New KeyValuePairReader(bytes)
            Assert.Equal("Coll", reader.ReadField().Key)
            Dim loaded As New KeyedCollection(Of String, KeyedItem)
            ' FromBytes(reader) must consume exactly the collection's bytes, or the ReadField that
            ' follows would not find Next.
            loaded.FromBytes(reader)
            Assert.Equal(1, loaded("one").Value)
            Assert.Equal("Next", reader.ReadField().Key)
        End Using
    End Sub

    <Fact>
    Public Sub StringObservableCollectionSurvivesBytesRoundTrip()
        Dim loaded As New ObservableCollection(Of String)
        ' Items of lengths 1 and 2 must come back whole and in their original order.
        loaded.FromBytes(New ObservableCollection(Of String)(New List(Of String) From {"a", "bc"}).ToBytes())
        Assert.Equal({"a", "bc"}, loaded.ToArray())
    End Sub

    <Fact>
    Public Sub LoadingSendsResetBeforeTheLoadedItems()
        Dim collection As New ObservableCollection(Of String)(New List(Of String) From {"old"})
        Dim actions As New List(Of NotifyCollectionChangedAction)
        AddHandler DirectCast(collection, INotifyCollectionChanged).CollectionChanged, Sub(sender, e) actions.Add(e.Action)

        collection.FromBytes(New ObservableCollection(Of String)(New List(Of String) From {"new"}).ToBytes())

        ' Loading replaces the old contents. That means one Reset for removing "old", then one Add
        ' for "new", with no separate event for each removed item.
        Assert.Equal("Reset,Add", String.Join(",", actions))
        Assert.Equal({"new"}, collection.ToArray())
    End Sub

    <Fact>
    Public Sub RemovingAnItemBeforeTheSelectionKeepsTheSelectedItem()
        Dim plain As New SelectableCollection(Of String)
        plain.AddRange("a", "b", "c")
        ' After index 0 is removed, the selected item must still be c, now at index 1. The same
        ' holds for all three collection types below.
        plain.SelectedIndex = 2
        plain.RemoveAt(0)
        Assert.Equal("c", plain.SelectedItem)

        Dim observable As New ObservableSelectableCollection(Of String)
        observable.AddRange("a", "b", "c")
        observable.SelectedIndex = 2
        observable.RemoveAt(0)
        Assert.Equal("c", observable.SelectedItem)

        Dim keyed As New SelectableIntKeyedCollection(Of NumberedItem)
        Dim last As New NumberedItem(30)
        keyed.Add(New NumberedItem(10))
        keyed.Add(New NumberedItem(20))
        keyed.Add(last)
        keyed.SelectedIndex = 2
        keyed.RemoveAt(0)
        Assert.Same(last, keyed.SelectedItem)
    End Sub

    <Fact>
    Public Sub NumberKeyedSelectionIsEmptyUntilMadeAndAfterClearing()
        Dim keyed As New SelectableKeyedCollection(Of Integer, NumberedItem)
        keyed.Add(New NumberedItem(0))
        keyed.Add(New NumberedItem(5))
        ' SelectedItem is Nothing before any selection, even though an item with key 0 exists, so
        ' an unset selection is not read as key 0.
        Assert.Null(keyed.SelectedItem)
        ' Here SelectedIndex 5 picks the item keyed 5, which sits at position 1. In this
        ' collection, then, the index is matched as a key, not a position.
        keyed.SelectedIndex = 5
        Assert.Equal(5, keyed.SelectedItem.Key)
        keyed.ClearSelected()
        Assert.Null(keyed.SelectedItem)
    End Sub

    <Fact>
    Public Sub ToArrayWorksOverAnArray()
        ' The constructor gets an Integer array here, rather than a List as in the tests above.
        Assert.Equal({1, 2}, New ObservableCollection(Of Integer)(New Integer() {1, 2}).ToArray())
    End Sub

End Class
