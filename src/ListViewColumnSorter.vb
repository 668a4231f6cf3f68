Option Strict On
Option Explicit On 

Imports System.Collections
Imports System.Windows.Forms


'-----------------------------------------------------------------------------
'-- ListViewColumnSorter Class------------------------------------------------
'-----------------------------------------------------------------------------
'This class is an implementation of the 'IComparer' interface.
Public Class ListViewColumnSorter : Implements IComparer
    ' Specifies the column to be sorted
    Private ColumnToSort As Integer
    ' Specifies the order in which to sort (i.e. 'Ascending').
    Private OrderOfSort As SortOrder
    ' Case insensitive comparer object
    Private ObjectCompare As CaseInsensitiveComparer

    ' Class constructor.  Initializes various elements
    Public Sub New()
        ' Initialize the column to '0'.
        ColumnToSort = 0
        ' Initialize the sort order to 'none'.
        OrderOfSort = SortOrder.None
        ' Initialize the CaseInsensitiveComparer object.
        ObjectCompare = New CaseInsensitiveComparer()
    End Sub

    ' This method is inherited from the IComparer interface.  It compares the two objects passed using a case insensitive comparison.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' SortColumn must be a valid subitem index for both items, or the SubItems lookup throws.
        Dim intCompareResult As Integer
        ' Cast the objects to be compared to ListViewItem objects
        Dim listviewX As ListViewItem = CType(x, ListViewItem)
        ' Both arguments must be ListViewItem objects, or the cast fails.
        Dim listviewY As ListViewItem = CType(y, ListViewItem)
        ' Compare the two items
        intCompareResult = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)
        ' Calculate correct return value based on object comparison
        If (OrderOfSort = SortOrder.Ascending) Then
            ' Ascending sort is selected, return typical result of compare operation
            Return intCompareResult
        ElseIf (OrderOfSort = SortOrder.Descending) Then
            ' Descending sort is selected, return negative result of compare operation
            Return (-intCompareResult)
        Else
            ' Return '0' to indicate they are equal
            Return 0
        End If

    End Function

    ' Gets or sets the number of the column to which to apply the sorting operation.
    Public Property SortColumn() As Integer
        Get
            Return ColumnToSort
        End Get
        Set(ByVal Value As Integer)
            ' Only the column is stored here. The list is not sorted again until the ListView's
            ' Sort is called.
            ColumnToSort = Value
        End Set
    End Property

    ' Gets or sets the order of sorting to apply (for example, 'Ascending').
    Public Property Order() As SortOrder
        Get
            Return OrderOfSort
        End Get
        Set(ByVal Value As SortOrder)
            ' With None every pair compares equal, so a sort gives the items no defined order.
            ' Switch Ascending and Descending here to reverse a column.
            OrderOfSort = Value
        End Set
    End Property
'-----------------------------------------------------------------------------
End Class
'-----------------------------------------------------------------------------
