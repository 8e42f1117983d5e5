Imports System.Collections.Specialized
Imports System.Collections.ObjectModel

Namespace Collections
    ''' <summary>
    ''' Collection that raises item events and INotifyCollectionChanged notices, clones itself item
    ''' by item, and saves to or loads from key/value byte streams.
    ''' </summary>
    <Serializable()> Public Class ObservableCollection(Of T)
        Inherits Collection(Of T)
        Implements INotifyCollectionChanged, IKeyValuePairSerializable, ICloneable

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal list As IList(Of T))
            MyBase.New(list)
        End Sub

        'Specify that an event observing the collections changes should be raised.
        Private Event Changed As NotifyCollectionChangedEventHandler Implements INotifyCollectionChanged.CollectionChanged
        'Notifies when an item has been inserted.
        Event ItemInserted(ByVal sender As Object, ByVal e As ObservableCollectionEventArgs(Of T))
        'Notifies when an item has been removed.
        Event ItemRemoved(ByVal sender As Object, ByVal e As ObservableCollectionEventArgs(Of T))
        'Notifies when an item has been changed (value only).
        Event ItemChanged(ByVal sender As Object, ByVal e As ObservableCollectionEventArgs(Of T))

        ''' <summary>
        ''' Adds the specified collection of items.
        ''' </summary>
        ''' <param name="items">The items to add.</param>
        Public Sub AddItems(ByVal items As IEnumerable(Of T))
            ' Each Add goes through InsertItem, so every item raises its own events.
            For Each item As T In items
                Me.Add(item)
            Next
        End Sub

        ''' <summary>
        ''' Clearing raises only a Reset notice, with no ItemRemoved for each item.
        ''' </summary>
        Protected Overrides Sub ClearItems()
            'Calls the base class's implementation of this method.
            MyBase.ClearItems()
            'Raise the collection changed event(s).
            RaiseEvent Changed(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        End Sub

        ''' <summary>
        ''' Creates a deep copy of the object.
        ''' </summary>
        Private Function _Clone() As Object Implements System.ICloneable.Clone
            'Define new cloned object.
            Dim cloned As New ObservableCollection(Of T)

            'Clone() over the items, adding them to the cloned
            'object.
            Dim subObj As Object, subObjCloneable As ICloneable

            'Decide if we want to use Clone() to clone each item,
            'or copy the value over deriectly.
            If GetType(T).IsValueType Then
                For Each subObj In Me
                    cloned.Add(subObj)
                Next
            Else
                'If the type is a reference type then use Clone()
                'to get the new value.
                For Each subObjCloneable In Me
                    ' Reference items must implement ICloneable, or the loop's cast throws. A
                    ' Nothing item fails on Clone.
                    cloned.Add(subObjCloneable.Clone())
                Next
            End If

            'Return the cloned version of the object.
            Return cloned
        End Function

        ''' <summary>
        ''' Both this method and ICloneable.Clone build the copy in _Clone.
        ''' ObservableSelectableCollection overrides it to copy its selection as well.
        ''' </summary>
        Public Overridable Function Clone() As ObservableCollection(Of T)
            Return _Clone()
        End Function

        ''' <summary>
        ''' Reads a collection of data from the given byte array and adds the items to
        ''' the collection.
        ''' </summary>
        Public Sub FromBytes(ByVal bytes() As Byte) Implements IKeyValuePairSerializable.FromBytes
            ' Nothing is rejected before a reader is opened. The reader is disposed whether
            ' reading finishes or throws.
            If bytes Is Nothing Then Throw New ArgumentNullException("bytes")
            Using reader As New KeyValuePairReader(bytes)
                FromBytes(reader)
            End Using
        End Sub
        ''' <summary>
        ''' Reads a collection of data from the given KeyValueReader and adds the items to
        ''' the collection.
        ''' </summary>
        Public Sub FromBytes(ByVal reader As KeyValuePairReader) Implements IKeyValuePairSerializable.FromBytes
            If reader Is Nothing Then Throw New ArgumentNullException("reader")

            'Define the type of the objects we'll be serializing and deserializing.

            Dim fieldKey As FieldKey
            Dim isString As Boolean
            Dim newItem As T

            'Test for string type.
            If GetType(T) Is GetType(String) Then
                ' Strings are read straight from the field's bytes, since they cannot be created
                ' and filled like other items.
                isString = True
            Else
                'Test to ensure that the object can be deserialized by
                'testing that it implements IKeyValuePairSerializable.
                Try
                    'Test to see if we we can cast the newly created object to IKeyValuePairSerializable
                    newItem = CType(Activator.CreateInstance(GetType(T)), T)
                    ' This instance only probes the item type and is then discarded. A type
                    ' without a parameterless constructor fails here, before any data is read.
                    If Not TypeOf newItem Is IKeyValuePairSerializable Then
                        Throw New InvalidOperationException("Cannot deserialize a collection containing items that do not implement IKeyValuePairSerializable.")
                    End If
                Catch ex As MissingMemberException
                    Throw New InvalidOperationException("Cannot deserialize a collection containing items that do not contain parameterless contructors.", ex)
                End Try
            End If

            ' Loading replaces existing content. Clearing goes through ClearItems, so observers get
            ' the Reset notice; a failure further down leaves the collection partly filled.
            Me.Clear()

            ' Reading stops at the end of the stream or at an End field. A nested collection
            ' therefore stops at its own marker and leaves the rest of the stream to its owner.
            While reader.EndOfStream = False
                'Read the next field key.
                fieldKey = reader.ReadField()
                Select Case fieldKey.Key
                    Case "Item"
                        If isString Then
                            'String is a special exception, oh the joy...
                            newItem = CType(CObj(reader.ReadString(fieldKey.Size)), T)
                        Else
                            'Create a new item, then tell it to deserialize itself.
                            newItem = CType(Activator.CreateInstance(GetType(T)), T)
                            ' The item reads its own fields from the same reader, which moves past
                            ' them.
                            CType(newItem, IKeyValuePairSerializable).FromBytes(reader)
                        End If
                        ' Each loaded item goes through Add, so it raises insert events.
                        Me.Add(newItem)
                    Case Else
                        ' Unknown fields are skipped by their recorded size, so extra fields are
                        ' ignored. End is skipped the same way before the loop exits.
                        reader.SkipBytes(fieldKey.Size)
                        If fieldKey.Key = "End" Then
                            Exit While
                        End If
                End Select
            End While

        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            'Calls the base class's implementation of this method.
            MyBase.InsertItem(index, item)
            RaiseEvent ItemInserted(Me, New ObservableCollectionEventArgs(Of T)(item, index))
            ' The Add notice carries no position. ItemInserted supplies the index.
            RaiseEvent Changed(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item))
        End Sub

        ''' <summary>
        ''' The removed item is captured first, because after removal index points at the next item
        ''' or past the end.
        ''' </summary>
        Protected Overrides Sub RemoveItem(index As Integer)
            'Get the item before actually removing it.
            Dim removedItem As T = Me.ElementAt(index)
            'Calls the base class's implementation of this method.
            MyBase.RemoveItem(index)
            'Raiese event(s).
            RaiseEvent ItemRemoved(Me, New ObservableCollectionEventArgs(Of T)(removedItem, index))
            RaiseEvent Changed(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, removedItem, index))
        End Sub

        Protected Overrides Sub SetItem(index As Integer, item As T)
            'Get new and old item.
            Dim orig As New List(Of T)
            Dim update As New List(Of T)
            orig.Add(Me.Items(index))
            update.Add(item)
            'Calls the base class's implementation of this method.
            MyBase.SetItem(index, item)
            RaiseEvent ItemChanged(Me, New ObservableCollectionEventArgs(Of T)(item, index))
            ' Replace carries one-element lists, new item first and old item second.
            RaiseEvent Changed(Me, New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, update, orig))
        End Sub

        Public Function ToArray() As T()
            Return Me.Items.ToArray()
        End Function

        ''' <summary>
        ''' Serializes the object to a byte array.
        ''' </summary>
        Public Function ToBytes() As Byte() Implements IKeyValuePairSerializable.ToBytes
            ' The writer is disposed after its bytes are taken, even if serializing throws.
            Dim bytes() As Byte
            Using writer As New KeyValuePairWriter()
                ToBytes(writer)
                bytes = writer.ToBytes()
            End Using
            Return bytes
        End Function
        ''' <summary>
        ''' Serializes the object to a KeyValueWriter returning the number of bytes written.
        ''' </summary>
        Public Function ToBytes(ByVal writer As KeyValuePairWriter) As Integer Implements IKeyValuePairSerializable.ToBytes
            ' The counter measures only this collection's output. It is popped on the error path
            ' as well, so every push is matched by a pop.
            writer.PushByteCounter()
            'Serialize each item.
            For Each item As T In Me.Items
                'Ensure object implements IKeyValuePairSerializable unless string.

                If TypeOf item Is String Then
                    ' A string is written as a string field, which FromBytes reads with ReadString.
                    writer.Write("Item", CStr(CObj(item)))
                ElseIf TypeOf item Is IKeyValuePairSerializable Then
                    'Write the object.
                    writer.Write("Item", CType(item, IKeyValuePairSerializable))
                Else
                    writer.PopByteCounter()
                    Throw New InvalidOperationException("Cannot serializable a collection containg items that do not implement IKeyValuePairSerializable.")
                End If
            Next
            ' The End marker tells FromBytes where this collection's items stop.
            writer.Write("End", 0)

            ' Returns the bytes written since PushByteCounter, narrowed to Integer.
            Return CInt(writer.PopByteCounter())
        End Function

    End Class
End Namespace
