Imports System.ComponentModel

''' <summary>
''' BindingList that sorts by the property bound to the clicked column. IsSortable turns sorting
''' off, for example while an update runs.
''' </summary>
Public Class SortableBindingList(Of T)
    Inherits BindingList(Of T)

    ''' <summary>
    ''' These three fields record the last sort that was applied, so that IsSorted, SortDirection
    ''' and SortProperty report it to bound controls.
    ''' </summary>
    Private _bIsSorted As Boolean
    Private _eSortDirection As ListSortDirection
    Private _SortProperty As PropertyDescriptor

    Public Property IsSortable As Boolean = True

    ''' <summary>
    ''' While IsSortable is False, bound controls see sorting as unsupported.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportsSortingCore As Boolean
        Get
            Return IsSortable
        End Get
    End Property

    Protected Overrides ReadOnly Property IsSortedCore As Boolean
        Get
            Return _bIsSorted
        End Get
    End Property

    Protected Overrides ReadOnly Property SortDirectionCore As ListSortDirection
        Get
            Return _eSortDirection
        End Get
    End Property

    Protected Overrides ReadOnly Property SortPropertyCore As PropertyDescriptor
        Get
            Return _SortProperty
        End Get
    End Property

    Protected Overrides Sub ApplySortCore(ByVal prop As PropertyDescriptor, ByVal direction As ListSortDirection)
        ' With sorting off, the list order, the recorded sort and the notifications all stay
        ' unchanged.
        If Not IsSortable Then
            Return
        End If

        Dim lstItems As List(Of T) = CType(Items, List(Of T))
        Dim oComparer As Comparer = Comparer.Default
        ' Comparer.Default compares the two property values. A descending sort negates each
        ' result, so 3 against 5 gives -1 ascending and 1 descending. List.Sort is not stable, so
        ' equal values may change order.
        lstItems.Sort(Function(a As T, b As T)
                          Dim iResult As Integer = oComparer.Compare(prop.GetValue(a), prop.GetValue(b))
                          Return If(direction = ListSortDirection.Ascending, iResult, -iResult)
                      End Function)

        _SortProperty = prop
        _eSortDirection = direction
        _bIsSorted = True
        ' Sorting Items in place raises no per-item events, so this one Reset makes bound controls
        ' reread the whole list.
        OnListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
    End Sub

    Protected Overrides Sub RemoveSortCore()
        ' The direction is kept; only the flag and the property are cleared.
        _bIsSorted = False
        _SortProperty = Nothing
    End Sub

End Class
