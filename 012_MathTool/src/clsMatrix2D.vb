' Holds a dense Double array whose stored bounds are inclusive upper indices, so a matrix built
' with (2, 3) has 3 by 4 elements, and builds arithmetic, inversion, linear solving and
' determinants on it. Most algorithms read and write elements through the default Expression
' property and size their loops from Dimension1 and Dimension2, so the array and the two bound
' fields must always agree. LUdcmp, LUbksb, GaussJordan and ToString treat the second index as the
' row and the first as the column. Size mismatches in the operators, Normalize and LUmatrix yield
' a fresh small result instead of an exception, while LUdcmp, GaussJordan and out-of-range
' indexing throw.
Option Strict On
Option Explicit On 

Public Class clsMatrix2D
    ''' <summary>
    ''' Backing store whose upper bounds must equal mDimension1 and mDimension2; Clone and Copyto
    ''' reassign the array and both bounds together, setting these Friend fields directly rather
    ''' than going through a constructor.
    ''' </summary>
    Friend Matrix(,) As Double
    Friend mDimension1 As Integer = 0
    Friend mDimension2 As Integer = 0

    ''' <summary>
    ''' The default instance is a single zero element at (0, 0), not an empty array; the operators
    ''' and shared helpers return this shape to signal mismatched sizes.
    ''' </summary>
    Public Sub New()
        mDimension1 = 0
        mDimension2 = 0
        ReDim Matrix(mDimension1, mDimension2)
    End Sub
    ''' <summary>
    ''' Arguments are upper bounds, not counts; negative values are clamped to 0, so New(-3, 2)
    ''' yields a 1 by 3 array.
    ''' </summary>
    Public Sub New(ByVal Dimension1 As Integer, ByVal Dimension2 As Integer)
        If Dimension1 < 0 Then Dimension1 = 0
        If Dimension2 < 0 Then Dimension2 = 0
        mDimension1 = Dimension1
        mDimension2 = Dimension2
        ReDim Matrix(mDimension1, mDimension2)
    End Sub

#Region "Define Mathematical Operator for 2D Matrix"
    ''' <summary>
    ''' The array Clone gives this object its own Double storage, so later writes to either matrix
    ''' do not affect the other; Copyto below does the same in the opposite direction.
    ''' </summary>
    Public Sub Clone(ByRef SourceMatrix As clsMatrix2D)
        Me.Matrix = CType(SourceMatrix.Matrix.Clone(), Double(,))
        Me.mDimension1 = SourceMatrix.mDimension1
        Me.mDimension2 = SourceMatrix.mDimension2
    End Sub
    Friend Sub Copyto(ByRef TargetMatrix As clsMatrix2D)
        TargetMatrix.Matrix = CType(Me.Matrix.Clone(), Double(,))
        TargetMatrix.mDimension1 = Me.mDimension1
        TargetMatrix.mDimension2 = Me.mDimension2
    End Sub
    ''' <summary>
    ''' Element-wise sum; if either bound differs the result is the single-element zero matrix from
    ''' the default constructor, so callers must check the returned bounds to detect failure.
    ''' </summary>
    Public Shared Operator +(ByVal Matrix1 As clsMatrix2D, ByVal Matrix2 As clsMatrix2D) As clsMatrix2D
        Dim Result As New clsMatrix2D()
        If Matrix1.Dimension1 <> Matrix2.Dimension1 Then
            Return Result
        End If
        If Matrix1.Dimension2 <> Matrix2.Dimension2 Then
            Return Result
        End If
        Result = New clsMatrix2D(Matrix1.Dimension1, Matrix1.Dimension2)
        For i As Integer = 0 To Matrix1.Dimension1
            For j As Integer = 0 To Matrix1.Dimension2
                Result.Expression(i, j) = Matrix1.Expression(i, j) + Matrix2.Expression(i, j)
            Next
        Next


        Return Result

    End Operator
    ''' <summary>
    ''' A mismatch of Matrix1's first bound with Matrix2's second bound returns a single-element
    ''' zero matrix. Otherwise the result takes Matrix2's first bound and Matrix1's second bound.
    ''' </summary>
    Public Shared Operator *(ByVal Matrix1 As clsMatrix2D, ByVal Matrix2 As clsMatrix2D) As clsMatrix2D
        Dim result As New clsMatrix2D()
        If Matrix1.Dimension1 <> Matrix2.Dimension2 Then
            Return result
        End If

        ' Reading the first index as column and the second as row, result(i, j) sums Matrix1(k, j)
        ' * Matrix2(i, k) over k, which is Matrix1 times Matrix2. For example, Matrix1 with bounds
        ' (1, 2) and Matrix2 with bounds (3, 1) share inner bound 1, so k runs 0 to 1 and the
        ' result has bounds (3, 2).
        result = New clsMatrix2D(Matrix2.Dimension1, Matrix1.Dimension2)
        For i As Integer = 0 To result.Dimension1
            For j As Integer = 0 To result.Dimension2
                Dim temp As Double = 0
                For k As Integer = 0 To Matrix1.Dimension1
                    temp += Matrix1.Expression(k, j) * Matrix2.Expression(i, k)
                Next
                result.Expression(i, j) = temp
            Next
        Next


        Return result
    End Operator
    ''' <summary>
    ''' The vector's bound is matched against Matrix2's second bound; on mismatch the result is a
    ''' new vector built with Matrix1's own bound. Result(i) sums Matrix1(j) * Matrix2(i, j), the
    ''' same contraction the clsMatrix2D-times-clsMatrix1D operator below performs.
    ''' </summary>
    Public Shared Operator *(ByVal Matrix1 As clsMatrix1D, ByVal Matrix2 As clsMatrix2D) As clsMatrix1D
        Dim Result As New clsMatrix1D(Matrix1.Dimension)
        If Matrix1.Dimension <> Matrix2.Dimension2 Then
            Return Result
        End If
        Result = New clsMatrix1D(Matrix2.Dimension1)
        For i As Integer = 0 To Result.Dimension
            Dim temp As Double = 0
            For j As Integer = 0 To Matrix2.Dimension2
                temp += Matrix1.Expression(j) * Matrix2.Expression(i, j)
            Next
            Result.Expression(i) = temp
        Next

        Return Result

    End Operator
    ''' <summary>
    ''' On mismatch this returns a vector from the parameterless clsMatrix1D constructor; otherwise
    ''' Result(i) is the dot product of the vector with the elements whose first index is i, giving
    ''' Dimension1 + 1 entries.
    ''' </summary>
    Public Shared Operator *(ByVal Matrix1 As clsMatrix2D, ByVal Matrix2 As clsMatrix1D) As clsMatrix1D
        Dim Result As New clsMatrix1D()
        If Matrix1.Dimension2 <> Matrix2.Dimension Then
            Return Result
        End If
        Result = New clsMatrix1D(Matrix1.Dimension1)
        For i As Integer = 0 To Matrix1.Dimension1
            Dim Temp As Double = 0
            For j As Integer = 0 To Matrix1.Dimension2
                Temp = Temp + Matrix1.Expression(i, j) * Matrix2.Expression(j)
            Next
            Result.Expression(i) = Temp
        Next

        Return Result
    End Operator
    ''' <summary>
    ''' Writes every scaled element into a new matrix of the same bounds, leaving Matrix1 unchanged.
    ''' </summary>
    Public Shared Operator *(ByVal Matrix1 As clsMatrix2D, ByVal m As Double) As clsMatrix2D
        Dim Result As New clsMatrix2D(Matrix1.Dimension1, Matrix1.Dimension2)
        For i = 0 To Matrix1.Dimension1
            For j = 0 To Matrix1.Dimension2
                Result.Expression(i, j) = Matrix1.Expression(i, j) * m
            Next
        Next

        Return Result
    End Operator
    Public Shared Operator *(ByVal m As Double, ByVal Matrix1 As clsMatrix2D) As clsMatrix2D
        Return Matrix1 * m
    End Operator
    ''' <summary>
    ''' Division multiplies by the reciprocal, so m = 0 produces infinite elements, or NaN where an
    ''' element is zero, rather than an exception.
    ''' </summary>
    Public Shared Operator /(ByVal Matrix1 As clsMatrix2D, ByVal m As Double) As clsMatrix2D
        Return Matrix1 * (1.0 / (m))
    End Operator
#End Region

#Region "Defind Classic Mathamatical Function"
    ''' <summary>
    ''' The sum of squares is divided by the element count (Dimension1 + 1) * (Dimension2 + 1). For
    ''' bounds (1, 1) holding 1, 2, 3, 4 the sum is 30, 30 / 4 = 7.5, and the square root is about
    ''' 2.739.
    ''' </summary>
    Public Function RMS() As Double
        Dim Result As Double
        For i As Integer = 0 To Dimension1
            For j As Integer = 0 To Dimension2
                Result += System.Math.Pow(Me.Expression(i, j), 2)
            Next
        Next
        Return Math.Sqrt(Result / (Dimension1 + 1) / (Dimension2 + 1))
    End Function
    Public Shared Function RMS(ByVal Matrix1 As clsMatrix2D) As Double
        Return Matrix1.RMS()
    End Function

    ''' <summary>
    ''' Overwrites this matrix with an identity. When the bounds differ, Clone first copies the
    ''' default single-element matrix into Me, so the loop then sees bounds (0, 0) and the matrix
    ''' ends as the 1 by 1 value 1.
    ''' </summary>
    Public Sub Normalize()
        Dim Result As New clsMatrix2D()
        If Dimension1 <> Dimension2 Then
            Clone(Result)
        End If

        For i As Integer = 0 To Dimension1
            For j As Integer = 0 To Dimension2
                If i = j Then
                    Expression(i, j) = 1
                Else
                    Expression(i, j) = 0
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Only the diagonal is written, relying on a fresh Double array starting at zero; a non-square
    ''' input yields the single-element zero matrix, and Matrix1 itself is never modified.
    ''' </summary>
    Public Shared Function Normalize(ByVal Matrix1 As clsMatrix2D) As clsMatrix2D
        Dim Result As New clsMatrix2D()
        If Matrix1.Dimension1 <> Matrix1.Dimension2 Then
            Return Result
        End If
        Result = New clsMatrix2D(Matrix1.Dimension1, Matrix1.Dimension2)
        For i As Integer = 0 To Matrix1.Dimension1
            For j As Integer = 0 To Matrix1.Dimension2
                If i = j Then
                    Result.Expression(i, j) = 1
                End If
            Next
        Next

        Return Result

    End Function
    ''' <summary>
    ''' Goes straight to the backing array with no check of its own, so an index above Dimension1 or
    ''' Dimension2 raises the runtime's IndexOutOfRangeException.
    ''' </summary>
    Default Public Property Expression(ByVal index1 As Integer, ByVal index2 As Integer) As Double
        Get
            Return Matrix(index1, index2)
        End Get
        Set(ByVal Value As Double)
            Matrix(index1, index2) = Value
        End Set
    End Property
    Public ReadOnly Property Dimension1() As Integer
        Get
            Return mDimension1
        End Get
    End Property
    Public ReadOnly Property Dimension2() As Integer
        Get
            Return mDimension2
        End Get
    End Property

#End Region

#Region "Defind Calculation of 2D Matrix"
    ''' <summary>
    ''' Replaces this matrix with its inverse: it factors Me into a unit lower l and an upper u
    ''' without row exchanges, then solves l u x = e for each identity column e and gathers the
    ''' solutions in result2. A non-square matrix is first replaced by the single-element zero
    ''' matrix and then goes through the same steps.
    ''' </summary>
    Public Sub LUmatrix()
        Dim Result As New clsMatrix2D()
        If Dimension1 <> Dimension2 Then
            Clone(Result)
        End If
        Dim a As New clsMatrix1D(Dimension1)
        Dim b As New clsMatrix1D(Dimension1)
        Dim result1 As New clsMatrix1D(Dimension1)
        Dim result2 As clsMatrix2D
        Dim u As New clsMatrix2D(Dimension1, Dimension2)
        Dim l As New clsMatrix2D(Dimension1, Dimension2)
        result2 = New clsMatrix2D(Dimension1, Dimension2)
        Result = New clsMatrix2D(Dimension1, Dimension1)
        Result.Normalize()
        ' Step for row i: each u(i, j) with j >= i subtracts products of finished l and u entries,
        ' and each l(j, i) below the diagonal is divided by the pivot u(i, i). With
        ' Expression(0,0)=4, (0,1)=3, (1,0)=6, (1,1)=3, u's row 0 is 4, 3, l(1, 0) = 6 / 4 = 1.5
        ' and u(1, 1) = 3 - 1.5 * 3 = -1.5.
        For i As Integer = 0 To Dimension1
            For j As Integer = i To Dimension1
                l.Expression(i, i) = 1.0      ' Just because in the LU Matrix method Matirx by=amtrix lb.
                u.Expression(i, j) = Expression(i, j)
                For k As Integer = 0 To i - 1
                    u.Expression(i, j) = u.Expression(i, j) - l.Expression(i, k) * u.Expression(k, j)
                Next
            Next
            For j As Integer = i + 1 To Dimension1
                l.Expression(j, i) = Expression(j, i)
                For k As Integer = 0 To i - 1
                    l.Expression(j, i) = l.Expression(j, i) - l.Expression(j, k) * u.Expression(k, i)
                Next
                ' A zero pivot is replaced by 1e-7 instead of stopping, so a singular input
                ' returns, possibly very large, values rather than raising an error.
                If u.Expression(i, i) = 0 Then
                    u.Expression(i, i) = 0.0000001
                End If
                l.Expression(j, i) = l.Expression(j, i) / u.Expression(i, i)
            Next
        Next
        ' For each identity column k, forward substitution solves l b = e_k using l's unit
        ' diagonal, then back substitution solves u a = b from the last index up. Continuing the 2
        ' by 2 example with k = 0: b = (1, -1.5), a(1) = -1.5 / -1.5 = 1 and a(0) = (1 - 1 * 3) /
        ' 4 = -0.5, the first column of the inverse.
        For k = 0 To Dimension1
            For i As Integer = 0 To Dimension1
                b.Expression(i) = Result.Expression(i, k)
                For j As Integer = 0 To i - 1
                    b.Expression(i) = b.Expression(i) - l.Expression(i, j) * b.Expression(j)
                Next
            Next
            For i As Integer = Dimension1 To 0 Step -1
                a.Expression(i) = b.Expression(i)
                For j As Integer = Dimension1 To i + 1 Step -1
                    a.Expression(i) = a.Expression(i) - a.Expression(j) * u.Expression(i, j)
                Next
                If u.Expression(i, i) = 0 Then
                    u.Expression(i, i) = 0.0000001
                End If
                a.Expression(i) = a.Expression(i) / u.Expression(i, i)
            Next
            For i = 0 To Dimension1
                result2.Expression(i, k) = a.Expression(i)
            Next
            For i = 0 To Dimension1
                a.Expression(i) = 0
            Next
        Next

        ' Me is overwritten only here, so the factorization above reads the original elements
        ' throughout.
        Clone(result2)
    End Sub
    ''' <summary>
    ''' Inverts a copy of Matrix1, leaving the argument unchanged; a non-square input returns the
    ''' single-element zero matrix without attempting the inversion.
    ''' </summary>
    Public Shared Function LUmatrix(ByVal Matrix1 As clsMatrix2D) As clsMatrix2D
        Dim Result As New clsMatrix2D()
        If Matrix1.Dimension1 <> Matrix1.Dimension2 Then
            Return Result
        End If
        Result.Clone(Matrix1)
        Result.LUmatrix()
        Return Result
    End Function
    ''' <summary>
    ''' Factors a in place with the second index as row: afterwards a holds U on and above the
    ''' diagonal and L below it with an implied unit diagonal, and indx(j) records the row swapped
    ''' into position j. indx must have an upper bound of at least a.Dimension1.
    ''' </summary>
    Private Sub LUdcmp(ByRef a As clsMatrix2D, ByRef indx As clsMatrix1D)

        Dim d, dum, sum As Double
        Dim i, imax, j, k As Integer
        Dim aamax As Double
        ' variable in NR, but requred to be unchanged quantities                '
        Dim TINY As Double = 1.0E-20

        ' find dimension of matrix and allocate memory for scaling information  '
        Dim n As Integer = a.Dimension1 + 1

        Dim vv As New clsMatrix1D(n - 1)

        d = 1.0
        ' Each row's scale factor is the reciprocal of its largest absolute entry, so the pivot
        ' search compares entries relative to their own row; a row of all zeros throws at once.
        For i = 0 To n - 1                    ' loop over rows to get scaling information '
            aamax = 0.0
            For j = 0 To n - 1
                dum = System.Math.Abs(a.Expression(j, i))
                If (dum > aamax) Then
                    aamax = dum
                End If
            Next
            If (aamax = 0.0) Then
                Throw New Exception("Singular Matrix")
            End If
            vv.Expression(i) = 1.0 / aamax
        Next

        For j = 0 To n - 1            ' loop over columns of Crout's method             '
            For i = 0 To j - 1            ' solve for U matrix elements                     '
                sum = a.Expression(j, i)
                For k = 0 To i - 1
                    sum = sum - a.Expression(k, i) * a.Expression(j, k)
                Next
                a.Expression(j, i) = sum
            Next

            aamax = 0.0                  ' find important row for partial pivoting                ' 
            imax = 0            ' initialize the search for important row '
            ' Rows j and below are finished as pivot candidates and the largest scaled magnitude
            ' wins; since the test is >=, a later row wins a tie, e.g. scaled values 0.5, 0.8, 0.8
            ' select the third, and an all-zero column selects the last row.
            For i = j To n - 1
                sum = a.Expression(j, i)
                For k = 0 To j - 1
                    sum = sum - a.Expression(k, i) * a.Expression(j, k)
                Next
                a.Expression(j, i) = sum
                dum = vv.Expression(i) * System.Math.Abs(sum)
                If (dum >= aamax) Then
                    aamax = dum
                    imax = i                   ' row with biggest figure of merit to date '
                End If
            Next

            ' Swapping whole rows keeps the already computed L entries with their rows, and the
            ' scale factors are swapped too so later pivot searches stay consistent.
            If (j <> imax) Then             ' interchange rows, if necessary '
                For k = 0 To n - 1
                    dum = a.Expression(k, imax)
                    a.Expression(k, imax) = a.Expression(k, j)
                    a.Expression(k, j) = dum
                Next
                d = -d                        ' and change the parity of d '
                dum = vv.Expression(imax) ' interchange scaling factor accordinglynch '
                vv.Expression(imax) = vv.Expression(j)
                vv.Expression(j) = dum
            End If

            indx.Expression(j) = imax
            ' A zero pivot left after the swap is set to 1e-20 so the divisions here and in LUbksb
            ' stay finite; the factorization continues instead of reporting singularity.
            If (a.Expression(j, j) = 0.0) Then
                a.Expression(j, j) = TINY             ' avoid divide by 0 in LUbksb '
            End If
            If (j <> (n - 1)) Then               ' redivide by pivot element '
                dum = 1.0 / (a.Expression(j, j))
                For i = j + 1 To n - 1
                    a.Expression(j, i) = a.Expression(j, i) * dum
                Next
            End If

        Next j

    End Sub
    ''' <summary>
    ''' Solves A x = b with the factors and indx from LUdcmp, overwriting b with x. The first loop
    ''' applies the recorded row swaps in LUdcmp's order while forward-substituting with L's unit
    ''' diagonal; the second divides by U's diagonal from the last row up.
    ''' </summary>
    Private Sub LUbksb(ByRef a As clsMatrix2D, ByRef indx As clsMatrix1D, ByRef b As clsMatrix1D)

        Dim i, ip, j, II As Integer
        Dim n As Integer
        Dim sum As Double

        n = a.Dimension1 + 1

        ' II holds one more than the index of the first nonzero right-hand element, so while it is
        ' 0 the inner loop is skipped and leading zero entries of b cost no work.
        II = 0
        For i = 0 To n - 1
            ip = CInt(indx.Expression(i))
            sum = b.Expression(ip)          ' b = matrix for forward and back substitution 
            b.Expression(ip) = b.Expression(i)
            If (II <> 0) Then                  ' forward substitution phase (b) '
                For j = II - 1 To i - 1
                    sum = sum - a.Expression(j, i) * b.Expression(j)
                Next
            ElseIf (sum <> 0.0) Then
                II = i + 1
            End If
            b.Expression(i) = sum              ' b accepts forward substitution value '
        Next

        For i = n - 1 To 0 Step -1           ' back subtitution phase  '
            sum = b.Expression(i)         ' b = matrix for forward and back substitution '
            For j = i + 1 To n - 1
                sum = sum - a.Expression(j, i) * b.Expression(j)
            Next
            b.Expression(i) = sum / a.Expression(i, i)     '///// answer is found as matrix b !! /////'
        Next

    End Sub
    ''' <summary>
    ''' Overwrites Me with its LU factors and b with the solution, so the original matrix is lost
    ''' and a second call would factor the factors rather than reuse them. indx is sized by
    ''' Dimension1 to match LUdcmp's loops.
    ''' </summary>
    Public Sub LUSolveLE(ByRef b As clsMatrix1D)

        Dim indx = New clsMatrix1D(Dimension1)

        ' LU decomposition - changes Me ( the matrix a to LU form ) '
        LUdcmp(Me, indx)

        ' find solution by forward- and back- (scalar division replaced by matrix multiplication with Inverse matrix) '
        LUbksb(Me, indx, b)

        ' Matrix b now contains the answer '
    End Sub
#End Region

    ''' <summary>
    ''' Emits one line per value of the second index, each listing elements along the first index as
    ''' "(v)" joined by commas, with Mid dropping the trailing comma. Bounds (1, 0) holding 1 and 2
    ''' print as "(1),(2)" plus a newline; CStr formats numbers with the current culture.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim Result As String = ""

        For i = 0 To Dimension2
            Dim temp As String = ""
            For j = 0 To Dimension1
                temp = temp & "(" & CStr([Matrix](j, i)) & "),"
            Next
            temp = Mid(temp, 1, temp.Length - 1)

            Result = Result & temp & vbNewLine
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Transposes a raw array: the result's bounds are the input's swapped, so a (2, 4) array
    ''' becomes (4, 2), and Nothing passes straight through.
    ''' </summary>
    Public Shared Function TransverseArray(ByVal Array As Double(,)) As Double(,)
        If Array Is Nothing Then
            Return Nothing
        End If

        Dim result(UBound(Array, 2), UBound(Array, 1)) As Double
        For iRow As Integer = 0 To UBound(Array, 1)
            For iCol As Integer = 0 To UBound(Array, 2)
                result(iCol, iRow) = Array(iRow, iCol)
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Gauss-Jordan elimination with full pivoting, second index as row: on return MatA holds its
    ''' inverse and MatB, whose first index selects a right-hand side, holds the solutions. Both
    ''' objects are changed in place and the caller sees the changes, since ByVal passes only the
    ''' reference.
    ''' </summary>
    Public Shared Sub GaussJordan(ByVal MatA As clsMatrix2D, ByVal MatB As clsMatrix2D)
        Dim h, i, j, k, l, m As Integer
        Dim pivinv, dum, big As Double

        Dim n As Integer = MatA.Dimension2
        m = MatB.Dimension1

        Dim indxc(n) As Integer
        Dim indxr(n) As Integer
        Dim ipiv(n) As Integer

        For j = 0 To n
            ipiv(j) = 0
        Next

        For i = 0 To n      ' Main loop over columns to be reduced.
            big = 0.0
            ' Scans every entry whose row and column have not yet been pivots and keeps the
            ' largest magnitude; with >= the last of equal candidates wins, and an all-zero
            ' remainder still picks a zero entry, which the singular check below catches.
            For j = 0 To n       ' Outer loop of search for pivot element.
                If (ipiv(j) <> 1) Then
                    For k = 0 To n
                        If (ipiv(k) = 0) Then
                            If (System.Math.Abs(MatA.Expression(k, j)) >= big) Then
                                big = System.Math.Abs(MatA.Expression(k, j))
                                l = j
                                h = k
                            End If
                        End If
                    Next
                End If
            Next

            ' l and h are the pivot's row and column; the pivot row is swapped into row h of both
            ' MatA and MatB, and indxr and indxc keep the pair so the implied column relabelling
            ' can be undone at the end.
            ipiv(h) = ipiv(h) + 1
            If (l <> h) Then              ' We now have the pivot element, so we interchange '
                For k = 0 To n          ' rows,if needed, to put the pivot element on the '
                    dum = MatA.Expression(k, l)     ' diagonal.The columns are not physically '
                    MatA.Expression(k, l) = MatA.Expression(k, h)     'interchanged, only relabeled: indxc(i),the '
                    MatA.Expression(k, h) = dum 'column of the ith pivot element, is the '
                Next    ' ith column that is reduced, while indxr(i) is the '
                For k = 0 To m      'ith row that was moved. The IndxrckwardntroductionoRestore '
                    dum = MatB.Expression(k, l)      ' the original column ordering at the end.'
                    MatB.Expression(k, l) = MatB.Expression(k, h)
                    MatB.Expression(k, h) = dum
                Next
            End If

            indxr(i) = l
            indxc(i) = h

            If (MatA.Expression(h, h) = 0) Then
                Throw New Exception("gaussj: Singluar Matrix")
            End If

            '///// This is the begining of the Gauss - Jordan Process /////
            pivinv = 1.0 / MatA.Expression(h, h)
            ' Setting the pivot to 1 before scaling its row leaves pivinv in that slot, which is
            ' how the inverse is built inside MatA's own storage.
            MatA.Expression(h, h) = 1.0
            For k = 0 To n                  ' Set pivot column to 1.'
                MatA.Expression(k, h) = (MatA.Expression(k, h)) * pivinv
            Next
            For k = 0 To m
                MatB.Expression(k, h) = (MatB.Expression(k, h)) * pivinv
            Next
            ' Each other row subtracts dum times the pivot row; zeroing its column-h entry first
            ' lets the same subtraction write the inverse's value there. l is reused as the row
            ' counter, the pivot row having been saved in indxr.
            For l = 0 To n          ' reduce rows. '
                If (l <> h) Then            ' except for pivot row.'
                    dum = MatA.Expression(h, l)
                    MatA.Expression(h, l) = 0.0
                    For k = 0 To n
                        MatA.Expression(k, l) = (MatA.Expression(k, l)) - (MatA.Expression(k, h)) * dum
                    Next
                    For k = 0 To m
                        MatB.Expression(k, l) = (MatB.Expression(k, l)) - (MatB.Expression(k, h)) * dum
                    Next
                End If
            Next
        Next

        ' Walks the recorded pivots backwards and swaps columns indxr(l) and indxc(l) across all
        ' rows, undoing the relabelling in the reverse order of the row swaps.
        For l = n - 1 To 0 Step -1          ' Unscrambling the column order by Backward.'
            If (indxr(l) <> indxc(l)) Then  ' Introduction of Column elimination '
                For k = 0 To n
                    dum = MatA.Expression(indxr(l), k)       ' Restore the original column ordering at the end '
                    MatA.Expression(indxr(l), k) = MatA.Expression(indxc(l), k)
                    MatA.Expression(indxc(l), k) = dum
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Cofactor expansion over the elements with first index 0: each term is (-1)^l times Matrix(0,
    ''' l) times the determinant of the minor with first index 0 and second index l removed,
    ''' recursing down to the closed 2 by 2 formula. For bounds (2, 2), l = 1 contributes -Matrix(0,
    ''' 1) times the minor from first indices 1, 2 and second indices 0, 2. Work grows factorially
    ''' with size.
    ''' </summary>
    Public Function Determinant() As Double
        Dim Result As Double

        If (mDimension1 <> mDimension2) Then
            Return 0
        End If

        If mDimension1 = 0 Then
            Return Matrix(0, 0)
        End If

        If mDimension1 = 1 Then
            Return Matrix(0, 0) * Matrix(1, 1) - Matrix(0, 1) * Matrix(1, 0)
        End If

        Result = 0
        For l As Integer = 0 To mDimension2
            ' ii and jj fill the minor densely: ii counts the kept first indices from 1 upward and
            ' jj advances only for kept second indices, so the minor has bounds one less in each
            ' direction.
            Dim Mnext As New MathTool.clsMatrix2D(mDimension1 - 1, mDimension2 - 1)
            Dim ii As Integer = 0
            Dim jj As Integer = 0
            For i As Integer = 1 To mDimension1
                jj = 0
                For j As Integer = 0 To mDimension2
                    If (j <> l) Then
                        Mnext.Expression(ii, jj) = Matrix(i, j)
                        jj = jj + 1
                    End If

                Next
                ii = ii + 1
            Next
            Dim DetTemp As Double = System.Math.Pow(-1, l) * Matrix(0, l) * Mnext.Determinant
            Result = Result + DetTemp
        Next
        Return Result
    End Function


End Class
