Option Strict Off
Option Explicit On
''' <summary>
''' Sorts numeric arrays in place by an index sort. The sort helpers index their keys from 1, while
''' the callers' Data arrays start at 0. Every routine reports its result as 1 for success or -1 for
''' a caught runtime error.
''' </summary>
Public Class SortX
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    ''' <summary>
    ''' The default is 0, so sorts run ascending until SortOrder is set to 1.
    ''' </summary>
    Public m_SortOrder As Long
    Public is_cpp As Boolean
    Private Sub SortX_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Same procedure as ColumnSort_Double, but as a private copy.
    ''' </summary>
    Private Function ColumnSort_Double2(ByRef Data(,) As Double, ByVal numrows As Long, ByVal numcol As Long, ByVal SortCol As Long) As Long
        On Error GoTo Bad_ColumnSortDbl2
        '
        'This function returns a sorted 2D matrix of doubles with respect to the column
        '   indicated by sortcol.  The sort function is an index sort.
        '   numrows is the number of rows and numcol is the number of
        '   columns.  Vectors can be sorted as a matrix of size (numrows X 1).
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        ' Slot 0 is never filled; keys go into 1..numrows because IndexSortDbl works on 1-based
        ' positions.
        Dim SortArray() As Double
        ' This copy of Data is needed because Data is overwritten row by row during write-back.
        ' Reading from Data itself would pick up rows already moved.
        Dim SortMatrix(,) As Double
        ' After the sort, IndexArray(k) holds the 1-based original row of the k-th smallest key.
        Dim IndexArray() As Long
        Dim col As Long
        'resize the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        If numcol > 0 Then ReDim SortMatrix(numrows, numcol)
        'Load the sort arrays
        For i = 0 To numrows - 1
            ' Row i of Data becomes key position i + 1. For example, row 0 is key 1.
            SortArray(i + 1) = Data(i, SortCol) 'column to sorted on
            'load the array to be sorted
            For col = 0 To numcol - 1
                SortMatrix(i, col) = Data(i, col) 'col to be shuffled by sorting
            Next col
        Next i
        'sort the arrays
        Call IndexSortDbl(SortArray, numrows, IndexArray)
        ' The sort itself is always ascending; the direction is applied only while writing rows
        ' back.
        If SortOrder = 1 Then
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' Descending fills Data from the last row upward. For sort-column values 3, 1,
                    ' 2 in rows 0 to 2, IndexArray(1..3) is 2, 3, 1. The rows are written to 2, 1
                    ' and 0, giving 3, 2, 1. Rows with equal keys end up in reverse of their
                    ' original order.
                    Data(numrows - 1 - i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        Else
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' The "- 1" turns the 1-based index back into a 0-based row. With keys 3, 1,
                    ' 2, rows 1, 2 and 0 are written to positions 0, 1 and 2, giving 1, 2, 3.
                    Data(i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        End If

        ' Data is written only after the load and the sort have finished. An index error while
        ' loading (numrows or numcol past Data's bounds, or SortCol out of range) therefore leaves
        ' Data unchanged.
        ColumnSort_Double2 = 1
        Exit Function
' Every runtime error in the function lands here, and the caller sees only -1. A numrows of 0
' never reaches this label: the loops are skipped and the function returns 1.
Bad_ColumnSortDbl2:
        ColumnSort_Double2 = -1
        Exit Function
    End Function
    '
    'Public function ColumnSort_Double to sort by column for 2D arrays of doubles
    '
    Public Function ColumnSort_Double(ByRef Data(,) As Double, ByVal numrows As Long, ByVal numcol As Long, ByVal SortCol As Long) As Long
        ' Public entry point for Double tables. All columns 0..numcol-1 of each row move together,
        ' following the order of column SortCol.
        On Error GoTo Bad_ColumnSortDbl
        '
        'This function returns a sorted 2D matrix of doubles with respect to the column
        '   indicated by sortcol.  The sort function is an index sort.
        '   numrows is the number of rows and numcol is the number of
        '   columns.  Vectors can be sorted as a matrix of size (numrows X 1).
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        ' Keys are stored at 1..numrows, and slot 0 stays unused.
        Dim SortArray() As Double
        ' This holds a snapshot of the rows, so rows can be moved without reading cells already
        ' overwritten in Data.
        Dim SortMatrix(,) As Double
        Dim IndexArray() As Long
        Dim col As Long
        'resize the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        'Load the sort arrays
        For i = 0 To numrows - 1
            ' Row i is stored as key i + 1 so that it matches the 1-based index sort.
            SortArray(i + 1) = Data(i, SortCol) 'column to sorted on
            'load the array to be sorted
            For col = 0 To numcol - 1
                SortMatrix(i, col) = Data(i, col) 'col to be shuffled by sorting
            Next col
        Next i
        'sort the arrays
        Call IndexSortDbl(SortArray, numrows, IndexArray)
        ' A SortOrder of exactly 1 reverses the output; every other value, including 0, gives
        ' ascending order.
        If SortOrder = 1 Then
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' The ascending result is written from the bottom row up. For example, with
                    ' numrows = 3 the smallest key goes to row 2.
                    Data(numrows - 1 - i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        Else
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' IndexArray holds 1-based rows, so 1 is subtracted to address SortMatrix.
                    Data(i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        End If

        ColumnSort_Double = 1
        Exit Function
' Any runtime error, such as an out-of-range index, returns -1 instead of raising.
Bad_ColumnSortDbl:
        ColumnSort_Double = -1
        Exit Function
    End Function
    '
    'Public function ColumnSort_Single to sort by column for 2D arrays of singles
    '
    Private Function ColumnSort_Single2(ByRef Data(,) As Single, ByVal numrows As Long, ByVal numcol As Long, ByVal SortCol As Long) As Long
        ' Same procedure as ColumnSort_Single, for Single tables, as a private copy.
        On Error GoTo Bad_ColumnSortSng2
        '
        'This function returns a sorted 2D matrix of singles with respect to the column
        '   indicated by sortcol.  The sort function is an index sort.
        '   numrows is the number of rows and numcol is the number of
        '   columns.  Vectors can be sorted as a matrix of size (numrows X 1).
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Single
        Dim SortMatrix(,) As Single
        Dim IndexArray() As Long
        Dim col As Long
        'resize the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        If numcol > 0 Then ReDim SortMatrix(numrows, numcol)
        'Load the sort arrays
        For i = 0 To numrows - 1
            ' Keys start at position 1 to match IndexSortSng.
            SortArray(i + 1) = Data(i, SortCol) 'column to sorted on
            'load the array to be sorted
            For col = 0 To numcol - 1
                SortMatrix(i, col) = Data(i, col) 'col to be shuffled by sorting
            Next col
        Next i
        'sort the arrays
        Call IndexSortSng(SortArray, numrows, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' Descending order is produced by writing the ascending result in reverse row
                    ' order.
                    Data(numrows - 1 - i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        Else
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    Data(i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        End If

        ColumnSort_Single2 = 1
        Exit Function
Bad_ColumnSortSng2:
        ColumnSort_Single2 = -1
        Exit Function
    End Function
    ''' <summary>
    ''' Public entry point for Single tables; the method is the same as ColumnSort_Double.
    ''' </summary>
    Public Function ColumnSort_Single(ByRef Data(,) As Single, ByVal numrows As Long, ByVal numcol As Long, ByVal SortCol As Long) As Long
        On Error GoTo Bad_ColumnSortSng
        '
        'This function returns a sorted 2D matrix of singles with respect to the column
        '   indicated by sortcol.  The sort function is an index sort.
        '   numrows is the number of rows and numcol is the number of
        '   columns.  Vectors can be sorted as a matrix of size (numrows X 1).
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Single
        Dim SortMatrix(,) As Single
        Dim IndexArray() As Long
        Dim col As Long
        'resize the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        'Load the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        If numcol > 0 Then ReDim SortMatrix(numrows, numcol)
        On Error GoTo Bad_ColumnSortSng
        'Load the sort arrays
        For i = 0 To numrows - 1
            ' Row i becomes key position i + 1; slot 0 of SortArray is not read.
            SortArray(i + 1) = Data(i, SortCol) 'column to sorted on
            'load the array to be sorted
            For col = 0 To numcol - 1
                ' Whole rows are copied so that the write-back can read from the copy instead of
                ' the partly rewritten Data.
                SortMatrix(i, col) = Data(i, col) 'col to be shuffled by sorting
            Next col
        Next i
        'sort the arrays
        Call IndexSortSng(SortArray, numrows, IndexArray)
        ' Only the value 1 selects descending order.
        If SortOrder = 1 Then
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' Equal keys come out in reverse of their original row order when sorting
                    ' descending.
                    Data(numrows - 1 - i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        Else
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' The 1-based index is mapped back to the 0-based SortMatrix row.
                    Data(i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        End If

        ColumnSort_Single = 1
        Exit Function
' Data has not been touched yet if the error happened before the sort finished.
Bad_ColumnSortSng:
        ColumnSort_Single = -1
        Exit Function
    End Function
    '
    'Public function ColumnSort_Long to sort by column for 2D arrays of longs
    '
    Private Function ColumnSort_Long2(ByRef Data(,) As Long, ByVal numrows As Long, ByVal numcol As Long, ByVal SortCol As Long) As Long
        ' Same procedure as ColumnSort_Long, for Long tables, as a private copy.
        On Error GoTo Bad_ColumnSortLong2
        '
        'This function returns a sorted 2D matrix of longs with respect to the column
        '   indicated by sortcol.  The sort function is an index sort.
        '   numrows is the number of rows and numcol is the number of
        '   columns.  Vectors can be sorted as a matrix of size (numrows X 1).
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Long
        Dim SortMatrix(,) As Long
        Dim IndexArray() As Long
        Dim col As Long

        On Error GoTo Bad_ColumnSortLong2
        'resize the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        'Load the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        If numcol > 0 Then ReDim SortMatrix(numrows, numcol)
        For i = 0 To numrows - 1
            ' Keys are loaded 1-based for IndexSortLong.
            SortArray(i + 1) = Data(i, SortCol) 'column to sorted on
            'load the array to be sorted
            For col = 0 To numcol - 1
                SortMatrix(i, col) = Data(i, col) 'col to be shuffled by sorting
            Next col
        Next i
        'sort the arrays
        Call IndexSortLong(SortArray, numrows, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' Descending writes from the last row upward.
                    Data(numrows - 1 - i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        Else
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    Data(i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        End If

        ColumnSort_Long2 = 1
        Exit Function
Bad_ColumnSortLong2:
        ColumnSort_Long2 = -1
        Exit Function
    End Function
    '
    Public Function ColumnSort_Long(ByRef Data(,) As Long, ByVal numrows As Long, ByVal numcol As Long, ByVal SortCol As Long) As Long
        ' Public entry point for Long tables; the method is the same as ColumnSort_Double.
        On Error GoTo Bad_ColumnSortLong
        '
        'This function returns a sorted 2D matrix of longs with respect to the column
        '   indicated by sortcol.  The sort function is an index sort.
        '   numrows is the number of rows and numcol is the number of
        '   columns.  Vectors can be sorted as a matrix of size (numrows X 1).
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Long
        Dim SortMatrix(,) As Long
        Dim IndexArray() As Long
        Dim col As Long
        'resize the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        'Load the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        If numcol > 0 Then ReDim SortMatrix(numrows, numcol)
        On Error GoTo Bad_ColumnSortLong
        'Load the sort arrays
        For i = 0 To numrows - 1
            ' Row i becomes key i + 1.
            SortArray(i + 1) = Data(i, SortCol) 'column to sorted on
            'load the array to be sorted
            For col = 0 To numcol - 1
                ' This snapshot is the source for the rearranged rows.
                SortMatrix(i, col) = Data(i, col) 'col to be shuffled by sorting
            Next col
        Next i
        'sort the arrays
        Call IndexSortLong(SortArray, numrows, IndexArray)
        ' A SortOrder of 1 means descending; any other value means ascending.
        If SortOrder = 1 Then
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' Rows are filled from the bottom, so the largest key ends in row 0.
                    Data(numrows - 1 - i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        Else
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' IndexArray(i + 1) - 1 is the original 0-based row of the i-th smallest key.
                    Data(i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        End If

        ColumnSort_Long = 1
        Exit Function
Bad_ColumnSortLong:
        ' The caller gets -1 for any runtime error.
        ColumnSort_Long = -1
        Exit Function
    End Function
    '
    'Public function ColumnSort_Integer to sort by column for 2D arrays of integers
    '
    Public Function ColumnSort_Integer(ByRef Data(,) As Integer, ByVal numrows As Long, ByVal numcol As Long, ByVal SortCol As Long) As Long
        ' Public entry point for Integer tables. Keys stay Integer, and only the positions are
        ' Long.
        On Error GoTo Bad_ColumnSortInt
        '
        'This function returns a sorted 2D matrix of integers with respect to the column
        '   indicated by sortcol.  The sort function is an index sort.
        '   numrows is the number of rows and numcol is the number of
        '   columns.  Vectors can be sorted as a matrix of size (numrows X 1).
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Integer
        Dim SortMatrix(,) As Integer
        Dim IndexArray() As Long
        Dim col As Long
        'resize the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        'Load the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        If numcol > 0 Then ReDim SortMatrix(numrows, numcol)
        On Error GoTo Bad_ColumnSortInt
        'Load the sort arrays
        For i = 0 To numrows - 1
            ' Row i becomes key position i + 1.
            SortArray(i + 1) = Data(i, SortCol) 'column to sorted on
            'load the array to be sorted
            For col = 0 To numcol - 1
                SortMatrix(i, col) = Data(i, col) 'col to be shuffled by sorting
            Next col
        Next i
        'sort the arrays
        Call IndexSortInt(SortArray, numrows, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' The ascending order is written in reverse to give descending.
                    Data(numrows - 1 - i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        Else
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    ' The 1-based sort index is converted back to a 0-based row.
                    Data(i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        End If

        ColumnSort_Integer = 1
        Exit Function
Bad_ColumnSortInt:
        ColumnSort_Integer = -1
        Exit Function
    End Function
    '
    'Public function ColumnSort_Integer to sort by column for 2D arrays of integers
    '
    Private Function ColumnSort_Integer2(ByRef Data(,) As Integer, ByVal numrows As Long, ByVal numcol As Long, ByVal SortCol As Long) As Long
        ' Same procedure as ColumnSort_Integer, as a private copy.
        On Error GoTo Bad_ColumnSortInt2
        '
        'This function returns a sorted 2D matrix of integers with respect to the column
        '   indicated by sortcol.  The sort function is an index sort.
        '   numrows is the number of rows and numcol is the number of
        '   columns.  Vectors can be sorted as a matrix of size (numrows X 1).
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Integer
        Dim SortMatrix(,) As Integer
        Dim IndexArray() As Long
        Dim col As Long
        'resize the sort arrays
        ReDim SortMatrix(numrows, numcol)
        ReDim IndexArray(numrows), SortArray(numrows)
        If numcol > 0 Then ReDim SortMatrix(numrows, numcol)
        'Load the sort arrays
        For i = 0 To numrows - 1
            ' Keys are loaded 1-based for IndexSortInt.
            SortArray(i + 1) = Data(i, SortCol) 'column to sorted on
            'load the array to be sorted
            For col = 0 To numcol - 1
                SortMatrix(i, col) = Data(i, col) 'col to be shuffled by sorting
            Next col
        Next i
        'sort the arrays
        Call IndexSortInt(SortArray, numrows, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    Data(numrows - 1 - i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        Else
            For i = 0 To numrows - 1
                For col = 0 To numcol - 1
                    Data(i, col) = SortMatrix(IndexArray(i + 1) - 1, col)
                Next col
            Next i
        End If

        ColumnSort_Integer2 = 1
        Exit Function
Bad_ColumnSortInt2:
        ColumnSort_Integer2 = -1
        Exit Function
    End Function
    '
    'Public function VectorSort_Double to sort a 1D vector of doubles
    '
    Private Function VectorSort_Double2(ByRef Data() As Double, ByVal num As Long) As Object
        ' Same procedure as VectorSort_Double, as a private copy.
        On Error GoTo Bad_VectorSortDbl2
        '
        'This function returns a sorted vector of doubles.
        '   The sort function is an index sort.
        '   num is the number of elements in the vector.
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Integer
        ' SortArray is both the key array and the source of the values written back, so no
        ' separate copy of Data is needed.
        Dim SortArray() As Double
        Dim IndexArray() As Long
        'resize the sort arrays
        ReDim IndexArray(num), SortArray(num)
        'Load the sort arrays
        ReDim IndexArray(num), SortArray(num)
        For i = 0 To num - 1
            ' Element i of Data becomes key position i + 1.
            SortArray(i + 1) = Data(i)
        Next i
        'sort the arrays
        Call IndexSortDbl(SortArray, num, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To num - 1
                ' Descending writes the smallest value to the last element.
                Data(num - 1 - i) = SortArray(IndexArray(i + 1))
            Next i
        Else
            For i = 0 To num - 1
                ' The index already points into the 1-based SortArray, so unlike the column sorts,
                ' no "- 1" is applied here.
                Data(i) = SortArray(IndexArray(i + 1))
            Next i
        End If

        VectorSort_Double2 = 1
        Exit Function
Bad_VectorSortDbl2:
        VectorSort_Double2 = -1
        Exit Function
    End Function
    ''' <summary>
    ''' Sorts the first num elements of a 0-based Double vector in place. The result is returned
    ''' boxed as an Object holding 1 or -1.
    ''' </summary>
    Public Function VectorSort_Double(ByRef Data() As Double, ByVal num As Long) As Object
        On Error GoTo Bad_VectorSortDbl
        ' The result is -1 until the sort completes.
        VectorSort_Double = -1
        '
        'This function returns a sorted vector of doubles.
        '   The sort function is an index sort.
        '   num is the number of elements in the vector.
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '

        Dim i As Long
        Dim SortArray() As Double
        Dim IndexArray() As Long
        'resize the sort arrays
        ReDim IndexArray(num), SortArray(num)

        'Load the sort arrays
        ReDim IndexArray(num), SortArray(num)
        On Error GoTo Bad_VectorSortDbl
        For i = 0 To num - 1
            ' Keys occupy 1..num, and slot 0 is not read by IndexSortDbl.
            SortArray(i + 1) = Data(i)
        Next i
        'sort the arrays
        Call IndexSortDbl(SortArray, num, IndexArray)
        ' Only a SortOrder of 1 gives descending order.
        If SortOrder = 1 Then
            For i = 0 To num - 1
                ' For example, with Data = 4, 9, 1 and num = 3, ascending gives 1, 4, 9.
                ' Descending writes those values into positions 2, 1 and 0, giving 9, 4, 1.
                Data(num - 1 - i) = SortArray(IndexArray(i + 1))
            Next i
        Else
            For i = 0 To num - 1
                ' Elements past num - 1 are left as they were.
                Data(i) = SortArray(IndexArray(i + 1))
            Next i
        End If

        VectorSort_Double = 1
        Exit Function
' Any runtime error returns -1. An error during loading leaves Data unchanged, because nothing is
' written before the sort ends.
Bad_VectorSortDbl:
        VectorSort_Double = -1
        Exit Function
    End Function
    '
    'Public function VectorSort_Single to sort a vector of singles
    '
    Private Function VectorSort_Single2(ByRef Data() As Single, ByVal num As Long) As Object
        '
        'This function returns a sorted vector of singles.
        '   The sort function is an index sort.
        '   num is the number of elements in the vector.
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Integer
        ' Same procedure as VectorSort_Single, as a private copy.
        Dim SortArray() As Single
        Dim IndexArray() As Long
        'resize the sort arrays
        ReDim IndexArray(num), SortArray(num)
        'Load the sort arrays
        ReDim IndexArray(num), SortArray(num)
        ' This routine has no On Error handler, so a runtime error here reaches the caller instead
        ' of returning -1.
        For i = 0 To num - 1
            SortArray(i + 1) = Data(i)
        Next i
        'sort the arrays
        Call IndexSortSng(SortArray, num, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To num - 1
                Data(num - 1 - i) = SortArray(IndexArray(i + 1))
            Next i
        Else
            For i = 0 To num - 1
                Data(i) = SortArray(IndexArray(i + 1))
            Next i
        End If

        VectorSort_Single2 = 1
    End Function
    ''' <summary>
    ''' Sorts the first num elements of a 0-based Single vector in place, returning 1 or -1 boxed as
    ''' an Object.
    ''' </summary>
    Public Function VectorSort_Single(ByRef Data() As Single, ByVal num As Long) As Object
        On Error GoTo Bad_VectorSortSng
        '
        'This function returns a sorted vector of singles.
        '   The sort function is an index sort.
        '   num is the number of elements in the vector.
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Single
        Dim IndexArray() As Long
        'resize the sort arrays
        ReDim IndexArray(num), SortArray(num)
        'Load the sort arrays
        ReDim IndexArray(num), SortArray(num)
        ' The result is -1 until the sort completes.
        VectorSort_Single = -1
        On Error GoTo Bad_VectorSortSng
        For i = 0 To num - 1
            ' Element i becomes key i + 1.
            SortArray(i + 1) = Data(i)
        Next i
        'sort the arrays
        Call IndexSortSng(SortArray, num, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To num - 1
                ' Descending order reverses the ascending result while writing.
                Data(num - 1 - i) = SortArray(IndexArray(i + 1))
            Next i
        Else
            For i = 0 To num - 1
                ' The values come straight from the 1-based SortArray.
                Data(i) = SortArray(IndexArray(i + 1))
            Next i
        End If

        VectorSort_Single = 1
        Exit Function
Bad_VectorSortSng:
        VectorSort_Single = -1
        Exit Function
    End Function
    '
    'Public function VectorSort_Long to sort a 1xnum column vector of longs
    '
    Private Function VectorSort_Long2(ByRef Data() As Long, ByVal num As Long) As Object
        ' Same procedure as VectorSort_Long, as a private copy.
        On Error GoTo Bad_VectorSortLong2
        '
        'This function returns a sorted vector of longs.
        '   The sort function is an index sort.
        '   num is the number of elements in the vector.
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Integer
        Dim SortArray() As Long
        Dim IndexArray() As Long
        'resize the sort arrays
        ReDim IndexArray(num), SortArray(num)
        'Load the sort arrays
        ReDim IndexArray(num), SortArray(num)
        For i = 0 To num - 1
            ' Keys are loaded 1-based for IndexSortLong.
            SortArray(i + 1) = Data(i)
        Next i
        'sort the arrays
        Call IndexSortLong(SortArray, num, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To num - 1
                Data(num - 1 - i) = SortArray(IndexArray(i + 1))
            Next i
        Else
            For i = 0 To num - 1
                Data(i) = SortArray(IndexArray(i + 1))
            Next i
        End If

        VectorSort_Long2 = 1
        Exit Function
Bad_VectorSortLong2:
        VectorSort_Long2 = -1
        Exit Function
    End Function
    ''' <summary>
    ''' Sorts the first num elements of a 0-based Long vector in place, returning 1 or -1 boxed as
    ''' an Object.
    ''' </summary>
    Public Function VectorSort_Long(ByRef Data() As Long, ByVal num As Long) As Object
        On Error GoTo Bad_VectorSortLong
        '
        'This function returns a sorted vector of longs.
        '   The sort function is an index sort.
        '   num is the number of elements in the vector.
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Long
        Dim IndexArray() As Long
        'resize the sort arrays
        ReDim IndexArray(num), SortArray(num)
        'Load the sort arrays
        ReDim IndexArray(num), SortArray(num)
        On Error GoTo Bad_VectorSortLong
        For i = 0 To num - 1
            ' Element i becomes key i + 1.
            SortArray(i + 1) = Data(i)
        Next i
        'sort the arrays
        Call IndexSortLong(SortArray, num, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To num - 1
                ' Descending writes from the last element backward.
                Data(num - 1 - i) = SortArray(IndexArray(i + 1))
            Next i
        Else
            For i = 0 To num - 1
                Data(i) = SortArray(IndexArray(i + 1))
            Next i
        End If

        VectorSort_Long = 1
        Exit Function
Bad_VectorSortLong:
        VectorSort_Long = -1
        Exit Function
    End Function
    '
    'Public function VectorSort_Integer to sort a 1xnum column vector of integers
    '
    Public Function VectorSort_Integer(ByRef Data() As Integer, ByVal num As Long) As Object
        ' Sorts the first num elements of a 0-based Integer vector in place, returning 1 or -1
        ' boxed as an Object.
        On Error GoTo Bad_VectorSortInt
        '
        'This function returns a sorted vector of integers.
        '   The sort function is an index sort.
        '   num is the number of elements in the vector.
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Integer
        Dim IndexArray() As Long
        'resize the sort arrays
        ReDim IndexArray(num), SortArray(num)
        'Load the sort arrays
        ReDim IndexArray(num), SortArray(num)
        ' The result is -1 until the sort completes.
        VectorSort_Integer = -1
        On Error GoTo Bad_VectorSortInt
        For i = 0 To num - 1
            ' Element i becomes key i + 1.
            SortArray(i + 1) = Data(i)
        Next i
        'sort the arrays
        Call IndexSortInt(SortArray, num, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To num - 1
                ' Descending reverses the ascending result.
                Data(num - 1 - i) = SortArray(IndexArray(i + 1))
            Next i
        Else
            For i = 0 To num - 1
                Data(i) = SortArray(IndexArray(i + 1))
            Next i
        End If

        VectorSort_Integer = 1
        Exit Function
Bad_VectorSortInt:
        VectorSort_Integer = -1
        Exit Function
    End Function
    '
    'Public function VectorSort_Integer to sort a 1xnum column vector of integers
    '
    Private Function VectorSort_Integer2(ByRef Data() As Integer, ByVal num As Long) As Object
        ' Same procedure as VectorSort_Integer, as a private copy.
        On Error GoTo Bad_VectorSortInt2
        '
        'This function returns a sorted vector of integers.
        '   The sort function is an index sort.
        '   num is the number of elements in the vector.
        '   The sort order is controlled by the value of SortOrder.  A value of 1
        '   returns a descending order, and any other value returns an ascending
        '   order.
        '
        'Data - value to be sorted
        '
        Dim i As Long
        Dim SortArray() As Integer
        Dim IndexArray() As Long
        'resize the sort arrays
        ReDim IndexArray(num), SortArray(num)
        'Load the sort arrays
        ReDim IndexArray(num), SortArray(num)
        For i = 0 To num - 1
            ' Keys are loaded 1-based for IndexSortInt.
            SortArray(i + 1) = Data(i)
        Next i
        'sort the arrays
        Call IndexSortInt(SortArray, num, IndexArray)
        If SortOrder = 1 Then
            For i = 0 To num - 1
                Data(num - 1 - i) = SortArray(IndexArray(i + 1))
            Next i
        Else
            For i = 0 To num - 1
                Data(i) = SortArray(IndexArray(i + 1))
            Next i
        End If

        VectorSort_Integer2 = 1
        Exit Function
Bad_VectorSortInt2:
        VectorSort_Integer2 = -1
        Exit Function
    End Function
    '
    'Private sub to swap the locations of two longs
    '
    Private Sub swap(ByVal A As Long, ByVal B As Long)
        Dim tt As Long
        tt = A
        A = B
        B = tt
    End Sub
    '
    'Private sub to sort a vector of doubles
    '
    Private Sub IndexSortDbl(ByRef arr() As Double, ByVal n As Long, ByRef indx() As Long)
        ' Fills indx(1..n) so that arr(indx(1)) through arr(indx(n)) are ascending. arr itself is
        ' not reordered. arr and indx must both have upper bound of at least n; element 0 of each
        ' is not used.
        Dim a As Double
        Dim l As Long
        Dim j As Long, ir As Long, indxt As Long, i As Long
        Dim jstack As Long, M As Long, NSTACK As Long, k As Long
        Dim istack() As Long
        NSTACK = 50
        ReDim istack(NSTACK), istack(NSTACK)

        ' l and ir are the inclusive 1-based bounds of the range being sorted.
        ir = n
        l = 1
        ' Because M equals n, on entry ir - l is n - 1, which is always below M.
        M = n
top10:
        ' indx starts as the identity, 1..n, so each entry names an original position.
        For j = 1 To n
            indx(j) = j
        Next j

top20:
        ' On entry this test always holds. The insertion pass therefore sorts the whole range
        ' 1..n, and the routine returns when jstack is 0.
        If ir - l < M Then
top30:
            For j = l + 1 To ir
                indxt = indx(j)
                a = arr(indxt)
                For i = j - 1 To 1 Step -1
                    ' The test uses "<=", so a key stops in front of equal keys. Equal keys
                    ' therefore keep their original order. For example, arr(1..3) = 5, 2, 5 gives
                    ' indx = 2, 1, 3.
                    If arr(indx(i)) <= a Then Exit For
                    indx(i + 1) = indx(i)
                Next i
                ' If no smaller or equal key was found, the loop ends with i = 0, so the entry
                ' goes to slot 1.
                indx(i + 1) = indxt
            Next j
            ' jstack of 0 means no pending subranges remain.
            If jstack = 0 Then Exit Sub ' return
            ' Each pending subrange takes two slots: its lower bound at jstack - 1 and its upper
            ' bound at jstack.
            ir = istack(jstack)
            jstack = jstack - 1
            l = istack(jstack)
            jstack = jstack - 1
            GoTo top20
        Else
top120:
            ' This is the midpoint of the range. For example, l = 1 and ir = 10 give k = 5.
            k = Int((l + ir) / 2)
            swap(indx(k), indx(l + 1))
            If arr(indx(l + 1)) > arr(indx(ir)) Then swap(indx(l + 1), indx(ir))
top130:
            If arr(indx(l)) > arr(indx(ir)) Then swap(indx(l), indx(ir))
top140:
            If arr(indx(l + 1)) > arr(indx(l)) Then swap(indx(l + 1), indx(l))
top150:
            i = l + 1
top160:
            j = ir
            indxt = indx(l)
            a = arr(indxt)
top165:
            i = i + 1
            If arr(indx(i)) >= a Then GoTo top165
top170:
            'downto
            j = j - 1
            If arr(indx(j)) <= a Then GoTo top170
top172:
            If j < i Then GoTo top175
            swap(indx(i), indx(j))
            GoTo top165
top175:
            indx(l) = indx(j)
            indx(j) = indxt
            ' Two slots are reserved for the subrange about to be pushed.
            jstack = jstack + 2
            If jstack > NSTACK Then
                MsgBox("STACK too small")
            End If
            ' The larger part is pushed and the smaller part is handled next, which keeps the
            ' number of pending entries small.
            If ir - i + 1 >= j - l Then
                istack(jstack) = ir
                istack(jstack - 1) = i

                ir = j - 1
            Else
                istack(jstack) = j - 1

                istack(jstack - 1) = l
                l = i
            End If
            GoTo top20
        End If
    End Sub
    '
    'Private sub to sort a vector of single
    '
    Private Sub IndexSortSng(ByRef arr() As Single, ByVal n As Long, ByRef indx() As Long)
        Dim l As Long
        Dim j As Long, ir As Long, indxt As Long, i As Long
        Dim jstack As Long, M As Long, NSTACK As Long, k As Long
        Dim istack() As Long
        Dim a As Single
        NSTACK = 50
        ReDim istack(NSTACK), istack(NSTACK)

        ir = n
        l = 1
        M = n
top10:
        ' indx starts as the identity permutation 1..n.
        For j = 1 To n
            indx(j) = j
        Next j

top20:
        ' With M = n, this branch handles the whole range on entry.
        If ir - l < M Then
top30:
            For j = l + 1 To ir
                indxt = indx(j)
                a = arr(indxt)
                For i = j - 1 To 1 Step -1
                    ' "<=" keeps equal keys in their original order.
                    If arr(indx(i)) <= a Then Exit For
                    indx(i + 1) = indx(i)
                Next i
                ' When the loop runs out, i is 0 and the entry lands in slot 1.
                indx(i + 1) = indxt
            Next j
            If jstack = 0 Then GoTo bye10
            ir = istack(jstack)
            jstack = jstack - 1
            l = istack(jstack)
            jstack = jstack - 1
            GoTo top20
        Else
top120:
            k = Int((l + ir) / 2)
            swap(indx(k), indx(l + 1))
            If arr(indx(l + 1)) > arr(indx(ir)) Then swap(indx(l + 1), indx(ir))
top130:
            If arr(indx(l)) > arr(indx(ir)) Then swap(indx(l), indx(ir))
top140:
            If arr(indx(l + 1)) > arr(indx(l)) Then swap(indx(l + 1), indx(l))
top150:
            i = l + 1
top160:
            j = ir
            indxt = indx(l)
            a = arr(indxt)
top165:
            i = i + 1
            If arr(indx(i)) >= a Then GoTo top165
top170:
            'downto
            j = j - 1
            If arr(indx(j)) <= a Then GoTo top170
top172:
            If j < i Then GoTo top175
            swap(indx(i), indx(j))
            GoTo top165
top175:
            indx(l) = indx(j)
            indx(j) = indxt
            jstack = jstack + 2
            If jstack > NSTACK Then
                MsgBox("STACK too small")
            End If
            If ir - i + 1 >= j - l Then
                istack(jstack) = ir
                istack(jstack - 1) = i

                ir = j - 1
            Else
                istack(jstack) = j - 1

                istack(jstack - 1) = l
                l = i
            End If
            GoTo top20
        End If
bye10:
    End Sub
    '
    'Private sub to sort a vector of integers
    '
    Private Sub IndexSortInt(ByRef arr() As Integer, ByVal n As Long, ByRef indx() As Long)
        Dim l As Long
        Dim j As Long, ir As Long, indxt As Long, i As Long
        Dim jstack As Long, M As Long, NSTACK As Long, k As Long
        Dim istack() As Long
        Dim a As Integer
        NSTACK = 50
        ReDim istack(NSTACK), istack(NSTACK)

        ir = n
        l = 1
        M = n
top10:
        For j = 1 To n
            indx(j) = j
        Next j

top20:
        ' With M = n, the whole range 1..n is sorted here.
        If ir - l < M Then
top30:
            For j = l + 1 To ir
                indxt = indx(j)
                a = arr(indxt)
                For i = j - 1 To 1 Step -1
                    ' Equal keys keep their original relative order.
                    If arr(indx(i)) <= a Then Exit For
                    indx(i + 1) = indx(i)
                Next i
                indx(i + 1) = indxt
            Next j
            If jstack = 0 Then GoTo bye20
            ir = istack(jstack)
            jstack = jstack - 1
            l = istack(jstack)
            jstack = jstack - 1
            GoTo top20
        Else
top120:
            k = Int((l + ir) / 2)
            swap(indx(k), indx(l + 1))
            If arr(indx(l + 1)) > arr(indx(ir)) Then swap(indx(l + 1), indx(ir))
top130:
            If arr(indx(l)) > arr(indx(ir)) Then swap(indx(l), indx(ir))
top140:
            If arr(indx(l + 1)) > arr(indx(l)) Then swap(indx(l + 1), indx(l))
top150:
            i = l + 1
top160:
            j = ir
            indxt = indx(l)
            a = arr(indxt)
top165:
            i = i + 1
            If arr(indx(i)) >= a Then GoTo top165
top170:
            'downto
            j = j - 1
            If arr(indx(j)) <= a Then GoTo top170
top172:
            If j < i Then GoTo top175
            swap(indx(i), indx(j))

            GoTo top165
top175:
            indx(l) = indx(j)
            indx(j) = indxt
            jstack = jstack + 2
            If jstack > NSTACK Then
                MsgBox("STACK too small")
            End If
            If ir - i + 1 >= j - l Then
                istack(jstack) = ir
                istack(jstack - 1) = i

                ir = j - 1
            Else
                istack(jstack) = j - 1

                istack(jstack - 1) = l
                l = i
            End If
            GoTo top20
        End If
bye20:
    End Sub
    '
    'Private sub to sort a vector of longs
    '
    Private Sub IndexSortLong(ByRef arr() As Long, ByVal n As Long, ByRef indx() As Long)
        Dim l As Long
        Dim j As Long, ir As Long, indxt As Long, i As Long
        Dim jstack As Long, M As Long, NSTACK As Long, k As Long
        Dim istack() As Long
        Dim a As Long
        NSTACK = 50
        ReDim istack(NSTACK), istack(NSTACK)

        ir = n
        l = 1
        M = n
top10:
        For j = 1 To n
            indx(j) = j
        Next j

top20:
        ' With M = n, the whole range 1..n is sorted here.
        If ir - l < M Then
top30:
            For j = l + 1 To ir
                indxt = indx(j)
                a = arr(indxt)
                For i = j - 1 To 1 Step -1
                    ' Equal keys keep their original relative order.
                    If arr(indx(i)) <= a Then Exit For
                    indx(i + 1) = indx(i)
                Next i
                indx(i + 1) = indxt
            Next j
            If jstack = 0 Then GoTo bye30
            ir = istack(jstack)
            jstack = jstack - 1
            l = istack(jstack)
            jstack = jstack - 1
            GoTo top20
        Else
top120:
            k = Int((l + ir) / 2)
            swap(indx(k), indx(l + 1))
            If arr(indx(l + 1)) > arr(indx(ir)) Then swap(indx(l + 1), indx(ir))
top130:
            If arr(indx(l)) > arr(indx(ir)) Then swap(indx(l), indx(ir))
top140:
            If arr(indx(l + 1)) > arr(indx(l)) Then swap(indx(l + 1), indx(l))
top150:
            i = l + 1
top160:
            j = ir
            indxt = indx(l)
            a = arr(indxt)
top165:
            i = i + 1
            If arr(indx(i)) >= a Then GoTo top165
top170:
            'downto
            j = j - 1
            If arr(indx(j)) <= a Then GoTo top170
top172:
            If j < i Then GoTo top175
            swap(indx(i), indx(j))
            GoTo top165
top175:
            indx(l) = indx(j)
            indx(j) = indxt
            jstack = jstack + 2
            If jstack > NSTACK Then
                MsgBox("STACK too small")
            End If
            If ir - i + 1 >= j - l Then
                istack(jstack) = ir
                istack(jstack - 1) = i

                ir = j - 1
            Else
                istack(jstack) = j - 1

                istack(jstack - 1) = l
                l = i
            End If
            GoTo top20
        End If
bye30:
    End Sub
    Public Property is_c_code() As Boolean
        Get
            is_c_code = is_cpp
        End Get
        Set(ByVal Value As Boolean)
            is_cpp = Value
        End Set
    End Property
    ''' <summary>
    ''' A value of 1 selects descending order in every sort; any other value gives ascending order.
    ''' The value is read at each call, so it can be changed between calls.
    ''' </summary>
    Public Property SortOrder() As Long
        Get
            SortOrder = m_SortOrder
        End Get
        Set(ByVal Value As Long)
            m_SortOrder = Value
        End Set
    End Property
End Class
