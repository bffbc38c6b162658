' Extends ObservableCollection with in-place sorting and an optional automatic re-sort after every
' change. Each Sort overload ends in the ranged one, which sorts the underlying list and raises a
' single Reset so bound views reload. When AutoSort is on, OnCollectionChanged passes each change
' on and then sorts with Comparer, or with the default order when Comparer is Nothing.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized

Public Class SortableObservableCollection(Of T)
    Inherits ObservableCollection(Of T)

    Public Property AutoSort As Boolean
    Public Property Comparer As IComparer(Of T)

    ''' <summary>
    ''' Set while a sort runs, so the Reset that the sort raises does not start another sort.
    ''' </summary>
    Private mblnSorting As Boolean = False

    Public Sub New(Optional ByVal nAutoSort As Boolean = False, Optional ByVal nComparer As IComparer(Of T) = Nothing)
        AutoSort = nAutoSort
        Me.Comparer = nComparer
    End Sub

    Public Overloads Sub Sort()
        Sort(0, Count, Nothing)
    End Sub

    Public Overloads Sub Sort(ByVal Comparer As IComparer(Of T))
        Sort(0, Count, Comparer)
    End Sub

    Public Overloads Sub Sort(ByVal Index As Integer, ByVal Count As Integer, ByVal Comparer As IComparer(Of T))
        mblnSorting = True
        ' Items is sorted directly, which raises no per-item notifications. A Nothing comparer
        ' uses the default ordering of T.
        TryCast(Items, List(Of T)).Sort(Index, Count, Comparer)
        OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        mblnSorting = False
    End Sub

    ' Every subscriber gets the change first, so the indexes it carries still hold; the
    ' AutoSort comes after.
    Protected Overrides Sub OnCollectionChanged(ByVal e As NotifyCollectionChangedEventArgs)
        MyBase.OnCollectionChanged(e)
        SortableObservableCollection_CollectionChanged(Me, e)
    End Sub

    Private Sub SortableObservableCollection_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        If (mblnSorting) Then Exit Sub

        If Me.AutoSort Then
            If Me.Comparer IsNot Nothing Then
                Sort(Me.Comparer)
            Else
                Sort()
            End If
        End If
    End Sub
End Class
