''' <summary>
''' Holds a SortedList and a Collection side by side, with no logic.
''' </summary>
Public Class BatchItem
	Public BatchlistSorted As New SortedList
	Public Batchlist As New Collection
End Class
