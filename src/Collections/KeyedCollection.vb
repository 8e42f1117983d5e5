' Keyed collection whose lookup stays correct when an item's key changes, by subscribing to each
' member's KeyChanging event on insert or replace and unsubscribing on remove, replace or clear.
' The handler passes the proposed key to the base ChangeItemKey so the internal lookup is
' re-keyed. Serialization writes each member as an "Item" field followed by an "End" field, and
' FromBytes rebuilds the collection from that layout, skipping other fields by their size.
Namespace Collections

    <Serializable()>
    Public Class KeyedCollection(Of TKey, TItem As IKeyable(Of TKey))
        Inherits System.Collections.ObjectModel.KeyedCollection(Of TKey, TItem)
        Implements IKeyValuePairSerializable

#Region "Public Methods"

        Public Sub FromBytes(ByVal bytes() As Byte) Implements IKeyValuePairSerializable.FromBytes
            Using reader As New KeyValuePairReader(bytes)
                Me.FromBytes(reader)
            End Using
        End Sub

        Public Sub FromBytes(reader As KeyValuePairReader) Implements IKeyValuePairSerializable.FromBytes
            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            Dim keyHeader As FieldKey
            Dim item As TItem

            Try
                ' A probe instance is made before clearing, so a TItem without a parameterless
                ' constructor or without serialization support fails while the current contents
                ' are still intact.
                item = CType(Activator.CreateInstance(GetType(TItem)), TItem)
                If Not TypeOf item Is IKeyValuePairSerializable Then Throw New InvalidOperationException("Cannot deserialize a collection containing items that do not implement IKeyValuePairSerializable.")
            Catch ex As MissingMemberException
                Throw New InvalidOperationException("Cannot deserialize a collection containing items that do not contain parameterless contructors.", ex)
            End Try

            Me.Clear()

            ' Reading stops at the "End" field or at the end of the stream; each "Item" field's
            ' data is read by a new item itself.
            Do Until reader.EndOfStream
                keyHeader = reader.ReadField

                Select Case keyHeader.Key
                    Case "Item"
                        item = CType(Activator.CreateInstance(GetType(TItem)), TItem)
                        CType(item, IKeyValuePairSerializable).FromBytes(reader)
                        Me.Add(item)
                    Case Else
                        ' Unknown fields, and the payload of the "End" marker, are skipped by
                        ' their declared size so the reader is positioned after them.
                        reader.SkipBytes(keyHeader.Size)
                        If keyHeader.Key = "End" Then Exit Do
                End Select
            Loop
        End Sub

        Public Sub MergeItems(ByVal items As IEnumerable(Of TItem))
            Dim item As TItem

            For Each item In items
                ' An item whose key is already present replaces the existing one at its position;
                ' others are appended.
                If Me.Contains(item.Key) Then
                    Me.SetItem(Me.IndexOf(Me(item.Key)), item)
                Else
                    Me.Add(item)
                End If
            Next
        End Sub

        Public Function ToBytes() As Byte() Implements IKeyValuePairSerializable.ToBytes
            Using writer As New KeyValuePairWriter
                Me.ToBytes(writer)
                Return writer.ToBytes()
            End Using
        End Function

        Public Function ToBytes(writer As KeyValuePairWriter) As Integer Implements IKeyValuePairSerializable.ToBytes
            Dim length As Integer

            ' The pop sits in Finally so this counter is removed even when an item fails to
            ' serialize; the popped value is returned.
            writer.PushByteCounter()

            Try
                For Each item As TItem In Me.Items
                    If Not TypeOf item Is IKeyValuePairSerializable Then Throw New InvalidOperationException("Cannot serializable a collection containg items that do not implement IKeyValuePairSerializable.")
                    writer.Write("Item", CType(item, IKeyValuePairSerializable))
                Next

                writer.Write("End", 0)
            Finally
                length = CInt(writer.PopByteCounter())
            End Try

            Return length
        End Function

#End Region

#Region "Overridden Methods"

        Protected Overrides Sub ClearItems()
            For Each item As TItem In Me
                ' Handlers are detached before the base clears the list, while the items are still
                ' reachable.
                RemoveHandler item.KeyChanging, AddressOf _KeyChanged
            Next
            MyBase.ClearItems()
        End Sub

        Protected Overrides Function GetKeyForItem(item As TItem) As TKey
            Return item.Key
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As TItem)
            ' The base insert runs first so an item it rejects, such as one with a duplicate key,
            ' never gets a handler attached.
            MyBase.InsertItem(index, item)
            AddHandler item.KeyChanging, AddressOf _KeyChanged
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            RemoveHandler Me.Items(index).KeyChanging, AddressOf _KeyChanged
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As TItem)
            ' The outgoing item loses its handler and the incoming one gains it, so only current
            ' members drive re-keying.
            RemoveHandler Me.Items(index).KeyChanging, AddressOf _KeyChanged
            MyBase.SetItem(index, item)
            AddHandler item.KeyChanging, AddressOf _KeyChanged
        End Sub

#End Region

#Region "Event Handlers"

        Private Sub _KeyChanged(ByVal sender As Object, ByVal e As KeyChangingEventArgs(Of TKey))
            ' Raised before the key changes, so the base re-keys the item under e.NewKey; a new
            ' key already in use makes the base throw an ArgumentException.
            MyBase.ChangeItemKey(CType(sender, TItem), e.NewKey)
        End Sub

#End Region

    End Class

    Public Class KeyChangingEventArgs(Of T)
        Inherits EventArgs

#Region "Public Constructors"

        Public Sub New(ByVal newKey As T)
            Me._newKey = newKey
        End Sub

#End Region

#Region "Public Properties"

        Private _newKey As T
        Public ReadOnly Property NewKey() As T
            Get
                Return Me._newKey
            End Get
        End Property

#End Region 'Public Properties

    End Class

End Namespace
