Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Extensions
''' <summary>
''' Extension methods for lists.
''' </summary>
Public Module LinqExtensions
    ''' <summary>
    ''' Recursively flattens a tree structure whose nodes are of the same type.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="fnRecurse">Recursion function.</param>
    ''' <returns></returns>
    <Extension()>
    Public Function Flatten(Of T)(ByVal source As IEnumerable(Of T), ByVal fnRecurse As Func(Of T, IEnumerable(Of T))) As IEnumerable(Of T)
        ' Builds the whole result eagerly in depth-first pre-order. Example: A with children B
        ' (child D) and C gives A, B, D, C. Source must not be Nothing. Unlike the helper, this
        ' method does not guard against it.
        Dim result As New List(Of T)

        For Each item In source
            result.Add(item)
            ' A Nothing result marks a leaf. The structure must be acyclic, otherwise the
            ' recursion never ends.
            Dim children As IEnumerable(Of T) = fnRecurse.Invoke(item)
            If children IsNot Nothing Then result.AddRange(FlattenRecursiveFunction(children, fnRecurse))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Recursively flattens a tree structure whose nodes are of the same type.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="fnRecurse">Recursion function.</param>
    ''' <returns></returns>
    <Extension()>
    Private Function FlattenRecursiveFunction(Of T)(ByVal source As IEnumerable(Of T), ByVal fnRecurse As Func(Of T, IEnumerable(Of T))) As IEnumerable(Of T)
        Dim result As New List(Of T)

        If source Is Nothing Then
            Return result
        End If

        For Each item In source
            result.Add(item)
            Dim children As IEnumerable(Of T) = fnRecurse.Invoke(item)
            If children IsNot Nothing Then result.AddRange(FlattenRecursiveFunction(children, fnRecurse))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Returns a System.Collections.Generic.IEqualityComparer(Of T) as a delegate comparer, allowing
    ''' lambdas to be used as a comparer.
    ''' Example call:
    ''' Dim l = DistinctBy(bList, Function(x) x.BSP)
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <typeparam name="TIdentity"></typeparam>
    ''' <param name="identitySelector"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function [By](Of TSource, TIdentity)(ByVal identitySelector As Func(Of TSource, TIdentity)) As IEqualityComparer(Of TSource)
        ' Two items are equal when Object.Equals holds for their selected keys, so two Nothing
        ' keys count as equal.
        Return New DelegateComparer(Of TSource, TIdentity)(identitySelector)
    End Function

    ''' <summary>
    ''' Returns distinct elements of a sequence, comparing the specified members.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <typeparam name="TIdentity"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="identitySelector"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function DistinctBy(Of T, TIdentity)(ByVal source As IEnumerable(Of T), ByVal identitySelector As Func(Of T, TIdentity)) As IEnumerable(Of T)
        ' Distinct is deferred and yields the first item for each key, in source order.
        Return source.Distinct([By](identitySelector))
    End Function

    ''' <summary>
    ''' Converts an array to an observable collection of the same type.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    <Extension()>
    Public Function ToObservableCollection(Of T)(ByVal source As IEnumerable(Of T)) As ObservableCollection(Of T)
        If source Is Nothing Then
            Return Nothing
        End If

        ' Any exception while copying the source is swallowed and gives Nothing. Callers cannot
        ' tell a failure apart from Nothing input.
        Try
            Return New ObservableCollection(Of T)(source)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts a collection to a List(Of T).
    ''' </summary>
    ''' <typeparam name="T">Key type for returned List.</typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ToList(Of T)(ByVal source As ICollection) As List(Of T)
        ' Items that are not of type T, including Nothing items, are silently dropped. The source
        ' order is kept and nothing is sorted.
        If source Is Nothing Then Return Nothing

        Dim result As New List(Of T)

        For Each itm In source
            If TypeOf itm Is T Then result.Add(CType(itm, T))
        Next

        Return result
    End Function

    ''' <summary>
    ''' Converts a collection to a Collection.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Extension()>
    Public Function ToCollection(ByVal source As IEnumerable) As Collection
        If source Is Nothing Then Return Nothing

        ' Items are added without keys, so duplicates are kept. The Visual Basic Collection
        ' indexes from 1.
        Dim Items As New Collection

        For Each itm In source
            Items.Add(itm)
        Next

        Return Items
    End Function

    ''' <summary>
    ''' Performs the specified action on every Item in the provided source collection.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="action"></param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub [ForEach](Of T)(ByVal source As ICollection, ByVal action As Action(Of T))
        ' Items not of type T are skipped. A Nothing action means nothing is done.
        If source Is Nothing Then
            Exit Sub
        End If

        For Each itm In source
            If TypeOf itm Is T Then
                action?.Invoke(CType(itm, T))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Extension method to sort a non-generic list.
    ''' </summary>
    ''' <param name="items">Collection to act on.</param>
    <Extension()>
    Public Sub BubbleSort(ByVal items As IList)
        ' Every item must implement IComparable. Each outer pass moves the largest remaining item
        ' to outerIndex, so the inner range shrinks by one each time.
        For outerIndex As Integer = items.Count - 1 To 0 Step -1
            For innerIndex As Integer = 1 To outerIndex
                Dim object1 As Object = items(innerIndex - 1)
                Dim object2 As Object = items(innerIndex)
                If CType(object1, IComparable).CompareTo(object2) > 0 Then
                    ' Swap the IComparable objects...
                    items.Remove(object1)
                    ' On a bound list, each swap raises two change notifications, one for the
                    ' Remove and one for the Insert.
                    items.Insert(innerIndex, object1)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes everything from an ObservableCollection.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    <Extension()>
    Public Sub RemoveAll(Of T)(ByVal source As ObservableCollection(Of T))
        If source Is Nothing Then
            Return
        End If

        ' Removes from the end one item at a time, so listeners get one Remove notification per
        ' item rather than the single Reset that Clear raises.
        While source.Count > 0
            source.RemoveAt(source.Count - 1)
        End While
    End Sub

    ''' <summary>
    ''' Adds the elements of the specified collection to the end of the System.Collections.ObjectModel.ObservableCollection.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="items"></param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub AddRange(Of T)(ByVal source As ObservableCollection(Of T), ByVal items As IEnumerable(Of T))
        ' Raises one CollectionChanged event per added item. If either argument is Nothing,
        ' nothing is done.
        If source Is Nothing OrElse items Is Nothing Then Return

        For Each itm In items
            source.Add(itm)
        Next
    End Sub

    ''' <summary>
    ''' Adds the elements of the specified collection to the end of the System.Collections.ObjectModel.ObservableCollection.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="items"></param>
    ''' <remarks></remarks>
    <Extension()>
    Public Sub AddRange(Of T)(ByVal source As ObservableCollection(Of T), ByVal items() As T)
        If source Is Nothing OrElse items Is Nothing Then Return

        For Each itm In items
            source.Add(itm)
        Next
    End Sub

    ''' <summary>
    ''' Adds the elements of the specified collection to the end of the System.Collections.ObjectModel.ObservableCollection.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Sub InsertRange(Of T)(collection As ObservableCollection(Of T), items As IEnumerable(Of T))
        '/* The problem here is that the PropertyChanged event is defined as explicit interface implementation
        ' * in ObservableCollection<T>. This means that you cannot invoke the event handler by simply
        ' * doing 'PropertyChanged.Invoke(...)'. CollectionChanged has the same problem...
        ' * We can use 'Reflection'... */

        '/* Use 'ToList' to resolve the 'IEnumerable<T>' once only... So, if you subsequently
        ' * change one of the input collections [call it during one of the events fired below], 
        ' * it won't reflect inside this method... */
        Dim list = If(TryCast(items, List(Of T)), items?.ToList())

        ' AndAlso keeps list.Any() from running when items is Nothing, because list is then
        ' Nothing too. An empty input raises no events.
        If collection IsNot Nothing AndAlso items IsNot Nothing AndAlso list.Any() Then
            Dim type = collection.[GetType]()
            ' Applies the same reentrancy guard that ObservableCollection uses before its own
            ' changes.
            type.InvokeMember("CheckReentrancy", BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, collection, Nothing)
            ' Writing to the inner Items list bypasses InsertItem, so no per-item events fire
            ' during the loop.
            Dim target As IList(Of T) = TryCast(type.BaseType.GetProperty("Items", BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.FlattenHierarchy).GetValue(collection), IList(Of T))

            For Each item As T In list
                target.Add(item)
            Next

            ' "Count" and "Item[]" are the property names ObservableCollection itself reports. A
            ' single Reset replaces the per-item Add events, so listeners must reload the whole
            ' collection.
            type.InvokeMember("OnPropertyChanged", BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, collection, {New PropertyChangedEventArgs("Count")})
            type.InvokeMember("OnPropertyChanged", BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, collection, {New PropertyChangedEventArgs("Item[]")})
            type.InvokeMember("OnCollectionChanged", BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, collection, {New Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset)})
        End If
    End Sub

    ''' <summary>
    ''' The selector must not return Nothing for items that get hashed, because GetHashCode is
    ''' called on its result.
    ''' </summary>
    Private Class DelegateComparer(Of T, TIdentity)
        Implements IEqualityComparer(Of T)

        Private ReadOnly identitySelector As Func(Of T, TIdentity)

        Public Sub New(ByVal identitySelector As Func(Of T, TIdentity))
            Me.identitySelector = identitySelector
        End Sub

        Public Overloads Function Equals(ByVal x As T, ByVal y As T) As Boolean Implements IEqualityComparer(Of T).Equals
            Return Object.Equals(identitySelector.Invoke(x), identitySelector.Invoke(y))
        End Function

        Public Overloads Function GetHashCode(ByVal obj As T) As Integer Implements IEqualityComparer(Of T).GetHashCode
            Return If(identitySelector.Invoke(obj)?.GetHashCode(), 0)
        End Function
    End Class

End Module
End Namespace
