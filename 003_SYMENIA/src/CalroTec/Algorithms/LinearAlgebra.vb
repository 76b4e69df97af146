' Holds shared numeric helpers on plain Single and Double arrays, OpenGL-style projection and
' unprojection, and builders for per-face and per-vertex normals and tangents of triangle meshes.
' Most array routines come in pairs, with an f suffix for Single and a d suffix for Double. MatLUf
' and MatLUd factor a matrix in place and fill a pivot array. MatLUSolvef, MatLUSolved, MatDetf,
' MatDetd, MatPermVecf and MatPermVecd consume that factored matrix and pivot array, and MatSolvef
' and MatSolved chain factoring and solving. The mesh builders read triangles as consecutive index
' or vertex triples and apply scalingMatrix to every position before computing geometry. The only
' shared state is the two epsilon fields, which serve as pivot and diagonal thresholds.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms

''' <summary>
''' This class takes the C# code from the book Numerical Recipes Third Edition 2007
''' and translates it to VB. 
''' </summary>
''' <remarks></remarks>
Public Class LinearAlgebra

#Region "Shared members"
   ''' <summary>
   ''' Pivot threshold for the Single routines: MatLUf writes it in place of any smaller pivot, and
   ''' MatLUSolvef flags any diagonal entry below it.
   ''' </summary>
   Private Shared _singleEpsilon As Single = 0.0000001
   ''' <summary>
   ''' Same role as the Single threshold, but for MatLUd and MatLUSolved.
   ''' </summary>
   Private Shared _doubleEpsilon As Double = 0.000000000000001
#End Region

#Region "Original methods"
   ''' <summary>
   ''' Converts model coordinates to window coordinates using the given view and projection matrices.
   ''' </summary>
   Public Shared Sub GLProject(viewMat As Double(), projMat As Double(), viewport As Integer(), modelX As [Double], modelY As [Double], modelZ As [Double], _
    ByRef screenX As [Double], ByRef screenY As [Double], Optional ByRef screenZ As [Double] = Nothing)

      ' W is 1 so the translation part of the view matrix applies to the point.
      Dim modelVec As New Vector4d(modelX, modelY, modelZ, 1.0)
      Dim viewVec As Vector4d, postProjVec As Vector4d

      ' The view matrix is applied first and the projection second; matrix products do not
      ' commute, so swapping the order gives a different point.
      viewVec = New Matrix4d(viewMat, False).MultiplyBy(modelVec)

      postProjVec = New Matrix4d(projMat, False).MultiplyBy(viewVec)
      ' Perspective divide into normalized device coordinates. A W of zero would divide by zero,
      ' so such a point is sent to the NDC origin, which lands at the viewport centre.
      If postProjVec.W <> 0.0 Then
         postProjVec /= postProjVec.W
      Else
         postProjVec.X = 0.0
         postProjVec.Y = 0.0
         postProjVec.Z = 0.0
         postProjVec.W = 1.0
      End If

      ' Maps NDC from [-1, 1] onto the viewport rectangle (x, y, width, height). With viewport (0,
      ' 0, 800, 600), NDC X of 0 gives 0 + 800 * 1 / 2 = 400, and NDC X of -1 gives 0.
      screenX = viewport(0) + viewport(2) * (postProjVec.X + 1) / 2
      screenY = viewport(1) + viewport(3) * (postProjVec.Y + 1) / 2
      ' Depth is remapped from [-1, 1] to [0, 1]. screenZ is optional, so callers that need only X
      ' and Y can omit it.
      screenZ = (postProjVec.Z + 1) / 2
   End Sub

   ''' <summary>
   ''' Converts window coordinates back to model coordinates using the given view and projection matrices.
   ''' </summary>
   Public Shared Sub GLUnProject(viewMat As Double(), projMat As Double(), viewport As Integer(), screenX As [Double], screenY As [Double], depth As [Double], _
    ByRef modelX As [Double], ByRef modelY As [Double], ByRef modelZ As [Double])
      Dim m As Matrix4d
      Dim A As Matrix4d
      Dim _in As Vector4d
      Dim [out] As Vector4d = Nothing

      ' Both matrices are built with True here, whereas GLProject builds them with False.
      m = New Matrix4d(viewMat, True)
      A = New Matrix4d(projMat, True)
      ' Invert works on A itself, so from here on A holds the inverse of the projection.
      A.Invert()
      ' Reverses the viewport and depth mapping of GLProject. With viewport (0, 0, 800, 600),
      ' screen X of 400 gives 2 * 400 / 800 - 1 = 0, and depth 0.5 gives 0.
      _in = New Vector4d(2 * (screenX - viewport(0)) / viewport(2) - 1.0, _
                         2 * (screenY - viewport(1)) / viewport(3) - 1.0, _
                         2 * depth - 1.0, _
                         1.0)

      ' When the first row of the view matrix's 3x3 part is all zero, the matrix cannot be
      ' inverted. A copy with XX set to 1 is inverted instead, and m itself is left unchanged.
      ' Only the first such row found, checked in the order X, Y, Z, is patched.
      If m.XX = 0 AndAlso m.XY = 0 AndAlso m.XZ = 0 Then
         Dim s As New Matrix4d(m)
         s.XX = 1

         s.Invert()
         ' Calls MultiplyBy with the inverted projection, then applies s to the normalized screen
         ' point.
         s.MultiplyBy(A)
         [out] = s * _in

      ElseIf m.YX = 0 AndAlso m.YY = 0 AndAlso m.YZ = 0 Then
         Dim s As New Matrix4d(m)
         s.YY = 1

         s.Invert()
         s.MultiplyBy(A)
         [out] = s * _in

      ElseIf m.ZX = 0 AndAlso m.ZY = 0 AndAlso m.ZZ = 0 Then
         Dim s As New Matrix4d(m)
         s.ZZ = 1

         s.Invert()
         s.MultiplyBy(A)
         [out] = s * _in
      Else
         ' General case: no all-zero row, so the view matrix itself is inverted and combined with
         ' the inverted projection.
         m.Invert()
         m.MultiplyBy(A)
         [out] = m * _in
      End If

      ' Divides by W to leave homogeneous coordinates. In Double arithmetic a W of zero yields
      ' Infinity or NaN rather than an exception.
      modelX = [out].X / [out].W
      modelY = [out].Y / [out].W
      modelZ = [out].Z / [out].W
   End Sub
#End Region

#Region "Printing matrices and vectors"
   Public Shared Sub PrintMatf(A As [Single](,), name As [String])
      Dim rowmax As Integer = A.GetUpperBound(0)
      Dim colmax As Integer = A.GetUpperBound(1)
      For i As Integer = 0 To rowmax
         For j As Integer = 0 To colmax
         Next
      Next
   End Sub

   Public Shared Sub PrintMatd(A As [Double](,), name As [String])
      Dim rowmax As Integer = A.GetUpperBound(0)
      Dim colmax As Integer = A.GetUpperBound(1)
      For i As Integer = 0 To rowmax
         For j As Integer = 0 To colmax
         Next
      Next
   End Sub

   Public Shared Sub PrintVeci(v As Integer(), name As [String])
      Dim max As Integer = v.GetUpperBound(0)
      For i As Integer = 0 To max
      Next
   End Sub

   Public Shared Sub PrintVecf(v As [Single](), name As [String])
      Dim max As Integer = v.GetUpperBound(0)
      For i As Integer = 0 To max
      Next
   End Sub

   Public Shared Sub PrintVecd(v As [Double](), name As [String])
      Dim max As Integer = v.GetUpperBound(0)
      For i As Integer = 0 To max
      Next
   End Sub
#End Region

#Region "Matrix and vector norms"
   ''' <summary>
   ''' Returns the largest absolute entry. For {{1, -3}, {2, 0}} that is 3. An empty array has upper
   ''' bound -1, so the loop never runs and the result is 0. ByRef passes the array reference only;
   ''' entries are not changed.
   ''' </summary>
   Public Shared Function MatMaxNormf(ByRef A As [Single](,)) As [Single]
      Dim maxval As [Single] = 0
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            maxval = Math.Max(Math.Abs(A(i, j)), maxval)
         Next
      Next
      Return maxval
   End Function

   ''' <summary>
   ''' Double counterpart of MatMaxNormf, with the same result on an empty array.
   ''' </summary>
   Public Shared Function MatMaxNormd(ByRef A As [Double](,)) As [Double]
      Dim maxval As [Double] = 0
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            maxval = Math.Max(Math.Abs(A(i, j)), maxval)
         Next
      Next
      Return maxval
   End Function

   ''' <summary>
   ''' Largest absolute element of a vector. For {-4, 2} it returns 4, and for an empty array it
   ''' returns 0.
   ''' </summary>
   Public Shared Function VecMaxNormf(ByRef A As [Single]()) As [Single]
      Dim maxval As [Single] = 0
      For i As Integer = 0 To A.GetUpperBound(0)
         maxval = Math.Max(Math.Abs(A(i)), maxval)
      Next
      Return maxval
   End Function

   ''' <summary>
   ''' Double counterpart of VecMaxNormf.
   ''' </summary>
   Public Shared Function VecMaxNormd(ByRef A As [Double]()) As [Double]
      Dim maxval As [Double] = 0
      For i As Integer = 0 To A.GetUpperBound(0)
         maxval = Math.Max(Math.Abs(A(i)), maxval)
      Next
      Return maxval
   End Function
#End Region

#Region "Initialization routines for data classes"
   ''' <summary>
   ''' Builds an n by n identity matrix. VB array bounds are upper indices, so n - 1 gives n entries
   ''' per dimension, and n of 0 gives an empty array.
   ''' </summary>
   Public Shared Function MatEyef(n As Integer) As [Single](,)
      Dim eye As [Single](,) = New [Single](n - 1, n - 1) {}

      For i As Integer = 0 To n - 1
         For j As Integer = 0 To n - 1
            ' IIf evaluates both branches and returns an Object, so the result is converted back
            ' to Single.
            eye(i, j) = CSng(IIf(i = j, 1, 0))
         Next
      Next
      Return eye
   End Function

   ''' <summary>
   ''' Double counterpart of MatEyef.
   ''' </summary>
   Public Shared Function MatEyed(n As Integer) As [Double](,)
      Dim eye As [Double](,) = New [Double](n - 1, n - 1) {}

      For i As Integer = 0 To n - 1
         For j As Integer = 0 To n - 1
            eye(i, j) = CDbl(IIf(i = j, 1, 0))
         Next
      Next
      Return eye
   End Function

   ''' <summary>
   ''' Fills an m by n matrix with values in [lower, upper). Randomize seeds VB's Rnd from the
   ''' system timer, and Rnd lies in [0, 1). With lower -1 and upper 3, Rnd of 0.5 gives 4 * 0.5 - 1
   ''' = 1.
   ''' </summary>
   Public Shared Function MatRandf(m As Integer, n As Integer, lower As [Single], upper As [Single]) As [Single](,)
      Randomize()

      Dim A As [Single](,) = New [Single](m - 1, n - 1) {}
      For i As Integer = 0 To m - 1
         For j As Integer = 0 To n - 1
            A(i, j) = (upper - lower) * Rnd() + lower
         Next
      Next
      Return A
   End Function

   ''' <summary>
   ''' Same range mapping as MatRandf, using Random.NextDouble, which lies in [0, 1).
   ''' </summary>
   Public Shared Function MatRandd(m As Integer, n As Integer, lower As [Double], upper As [Double]) As [Double](,)
      Dim rand As New Random()
      Dim A As [Double](,) = New [Double](m - 1, n - 1) {}
      For i As Integer = 0 To m - 1
         For j As Integer = 0 To n - 1
            A(i, j) = (upper - lower) * rand.NextDouble() + lower
         Next
      Next
      Return A
   End Function

   ''' <summary>
   ''' Vector form of MatRandf: m values in [lower, upper).
   ''' </summary>
   Public Shared Function VecRandf(m As Integer, lower As [Single], upper As [Single]) As [Single]()
      Randomize()

      Dim v As [Single]() = New [Single](m - 1) {}
      For i As Integer = 0 To m - 1
         v(i) = (upper - lower) * Rnd() + lower
      Next
      Return v
   End Function

   ''' <summary>
   ''' Vector form of MatRandd.
   ''' </summary>
   Public Shared Function VecRandd(m As Integer, lower As [Double], upper As [Double]) As [Double]()
      Dim rand As New Random()
      Dim v As [Double]() = New [Double](m - 1) {}
      For i As Integer = 0 To m - 1
         v(i) = (upper - lower) * rand.NextDouble() + lower
      Next
      Return v
   End Function
#End Region

#Region "Sign flip matrix and vector functions"
   ''' <summary>
   ''' Returns a new array of the same bounds with every entry negated; the input array is only
   ''' read.
   ''' </summary>
   Public Shared Function MatNegf(ByRef A As [Single](,)) As [Single](,)
      Dim m As [Single](,) = Nothing

      m = New [Single](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            m(i, j) = A(i, j) * (-1)
         Next
      Next
      Return m
   End Function

   ''' <summary>
   ''' Double counterpart of MatNegf.
   ''' </summary>
   Public Shared Function MatNegd(ByRef A As [Double](,)) As [Double](,)
      Dim m As [Double](,) = Nothing

      m = New [Double](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            m(i, j) = A(i, j) * (-1)
         Next
      Next
      Return m
   End Function

   ''' <summary>
   ''' Elementwise sum into a new array shaped like A. Rows follow A's bound and columns follow B's,
   ''' so A and B must have the same shape.
   ''' </summary>
   Public Shared Function MatAddf(ByRef A As [Single](,), ByRef B As [Single](,)) As [Single](,)
      Dim m As [Single](,) = Nothing

      m = New [Single](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To B.GetUpperBound(1)
            m(i, j) = A(i, j) + B(i, j)
         Next
      Next
      Return m
   End Function

   ''' <summary>
   ''' Double counterpart of MatAddf, with the same shape rule.
   ''' </summary>
   Public Shared Function MatAddd(ByRef A As [Double](,), ByRef B As [Double](,)) As [Double](,)
      Dim m As [Double](,) = Nothing

      m = New [Double](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To B.GetUpperBound(1)
            m(i, j) = A(i, j) + B(i, j)
         Next
      Next
      Return m
   End Function

   ''' <summary>
   ''' New vector holding each element times -1; the input is only read.
   ''' </summary>
   Public Shared Function VecNegf(ByRef v As [Single]()) As [Single]()
      Dim nv As [Single]() = Nothing

      nv = New [Single](v.GetUpperBound(0)) {}
      For i As Integer = 0 To v.GetUpperBound(0)
         nv(i) = v(i) * (-1)
      Next
      Return nv
   End Function

   Public Shared Function VecNegd(ByRef v As [Double]()) As [Double]()
      Dim nv As [Double]() = Nothing

      nv = New [Double](v.GetUpperBound(0)) {}
      For i As Integer = 0 To v.GetUpperBound(0)
         nv(i) = v(i) * (-1)
      Next
      Return nv
   End Function

   ''' <summary>
   ''' Elementwise vector sum sized by A, so B needs at least as many elements as A.
   ''' </summary>
   Public Shared Function VecAddf(ByRef A As [Single](), ByRef B As [Single]()) As [Single]()
      Dim v As [Single]() = Nothing

      v = New [Single](A.GetUpperBound(0)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         v(i) = A(i) + B(i)
      Next
      Return v
   End Function

   Public Shared Function VecAddd(ByRef A As [Double](), ByRef B As [Double]()) As [Double]()
      Dim v As [Double]() = Nothing

      v = New [Double](A.GetUpperBound(0)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         v(i) = A(i) + B(i)
      Next
      Return v
   End Function
#End Region

#Region "Addition and subtraction functions"
   ''' <summary>
   ''' Elementwise difference A - B into a new array, with the same shape rule as MatAddf.
   ''' </summary>
   Public Shared Function MatSubf(ByRef A As [Single](,), ByRef B As [Single](,)) As [Single](,)
      Dim m As [Single](,) = Nothing

      m = New [Single](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To B.GetUpperBound(1)
            m(i, j) = A(i, j) - B(i, j)
         Next
      Next
      Return m
   End Function

   ''' <summary>
   ''' Double counterpart of MatSubf.
   ''' </summary>
   Public Shared Function MatSubd(ByRef A As [Double](,), ByRef B As [Double](,)) As [Double](,)
      Dim m As [Double](,) = Nothing

      m = New [Double](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To B.GetUpperBound(1)
            m(i, j) = A(i, j) - B(i, j)
         Next
      Next
      Return m
   End Function

   ''' <summary>
   ''' Elementwise A - B sized by A; B needs at least as many elements.
   ''' </summary>
   Public Shared Function VecSubf(ByRef A As [Single](), ByRef B As [Single]()) As [Single]()
      Dim v As [Single]() = Nothing

      v = New [Single](A.GetUpperBound(0)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         v(i) = A(i) - B(i)
      Next
      Return v
   End Function

   ''' <summary>
   ''' Double counterpart of VecSubf.
   ''' </summary>
   Public Shared Function VecSubd(ByRef A As [Double](), ByRef B As [Double]()) As [Double]()
      Dim v As [Double]() = Nothing

      v = New [Double](A.GetUpperBound(0)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         v(i) = A(i) - B(i)
      Next
      Return v
   End Function
#End Region

#Region "Multiplication of matrices and vectors"
   ''' <summary>
   ''' Standard matrix product. The result has A's rows and B's columns, and the inner k loop runs
   ''' over A's columns, so B needs that many rows. A 2x3 times a 3x2 gives a 2x2 whose entries are
   ''' each a sum of three products.
   ''' </summary>
   Public Shared Function MatMultf(ByRef A As [Single](,), ByRef B As [Single](,)) As [Single](,)
      Dim m As [Single](,) = Nothing

      m = New [Single](A.GetUpperBound(0), B.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To B.GetUpperBound(1)
            m(i, j) = 0
            For k As Integer = 0 To A.GetUpperBound(1)
               m(i, j) += A(i, k) * B(k, j)
            Next
         Next
      Next
      Return m
   End Function

   ''' <summary>
   ''' Double counterpart of MatMultf.
   ''' </summary>
   Public Shared Function MatMultd(ByRef A As [Double](,), ByRef B As [Double](,)) As [Double](,)
      Dim m As [Double](,) = Nothing

      m = New [Double](A.GetUpperBound(0), B.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To B.GetUpperBound(1)
            m(i, j) = 0
            For k As Integer = 0 To A.GetUpperBound(1)
               m(i, j) += A(i, k) * B(k, j)
            Next
         Next
      Next
      Return m
   End Function

   ''' <summary>
   ''' Matrix times column vector: v(i) is the dot product of row i with x. The result has one entry
   ''' per row of A, and x must have one entry per column.
   ''' </summary>
   Public Shared Function MatMultVecf(ByRef A As [Single](,), ByRef x As [Single]()) As [Single]()
      Dim v As [Single]() = Nothing

      v = New [Single](A.GetUpperBound(0)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         v(i) = 0
         For j As Integer = 0 To A.GetUpperBound(1)
            v(i) += A(i, j) * x(j)
         Next
      Next
      Return v
   End Function

   Public Shared Function MatMultVecd(ByRef A As [Double](,), ByRef x As [Double]()) As [Double]()
      Dim v As [Double]() = Nothing

      v = New [Double](A.GetUpperBound(0)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         v(i) = 0
         For j As Integer = 0 To A.GetUpperBound(1)
            v(i) += A(i, j) * x(j)
         Next
      Next
      Return v
   End Function
#End Region

#Region "Matrix transpose function"
   ''' <summary>
   ''' Builds a new array with the bounds swapped, so a 2x3 input gives a 3x2 result with m(j, i) =
   ''' A(i, j).
   ''' </summary>
   Public Shared Function MatTransposef(ByRef A As [Single](,)) As [Single](,)
      Dim m As [Single](,) = Nothing

      m = New [Single](A.GetUpperBound(1), A.GetUpperBound(0)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            m(j, i) = A(i, j)
         Next
      Next
      Return m
   End Function

   Public Shared Function MatTransposed(ByRef A As [Double](,)) As [Double](,)
      Dim m As [Double](,) = Nothing

      m = New [Double](A.GetUpperBound(1), A.GetUpperBound(0)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            m(j, i) = A(i, j)
         Next
      Next
      Return m
   End Function
#End Region

#Region "Matrix triangular extraction functions"
   ''' <summary>
   ''' Keeps entries where j - i &gt;= offset and zeroes the rest. Offset 0 keeps the diagonal and
   ''' everything above it, offset 1 keeps only entries strictly above, and a negative offset also
   ''' keeps that many subdiagonals. At (0, 0) with offset 1, 0 &lt;= -1 fails, so the entry becomes
   ''' 0.
   ''' </summary>
   Public Shared Function MatTriuf(ByRef A As [Single](,), offset As Integer) As [Single](,)
      Dim m As [Single](,) = Nothing

      m = New [Single](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            m(i, j) = CSng(IIf(i <= j - offset, A(i, j), 0))
         Next
      Next
      Return m
   End Function
   ''' <summary>
   ''' Upper triangle including the diagonal.
   ''' </summary>
   Public Shared Function MatTriuf(ByRef A As [Single](,)) As [Single](,)
      Return MatTriuf(A, 0)
   End Function

   ''' <summary>
   ''' Double counterpart of MatTriuf(A, offset).
   ''' </summary>
   Public Shared Function MatTriud(ByRef A As [Double](,), offset As Integer) As [Double](,)
      Dim m As [Double](,) = Nothing

      m = New [Double](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            m(i, j) = CDbl(IIf(i <= j - offset, A(i, j), 0))
         Next
      Next
      Return m
   End Function
   Public Shared Function MatTriud(ByRef A As [Double](,)) As [Double](,)
      Return MatTriud(A, 0)
   End Function

   ''' <summary>
   ''' Keeps entries where j - i &lt;= offset. Offset 0 keeps the diagonal and below, and offset -1
   ''' keeps only entries strictly below the diagonal.
   ''' </summary>
   Public Shared Function MatTrilf(ByRef A As [Single](,), offset As Integer) As [Single](,)
      Dim m As [Single](,) = Nothing

      m = New [Single](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            m(i, j) = CSng(IIf(i >= j - offset, A(i, j), 0))
         Next
      Next
      Return m
   End Function
   ''' <summary>
   ''' Lower triangle including the diagonal.
   ''' </summary>
   Public Shared Function MatTrilf(ByRef A As [Single](,)) As [Single](,)
      Return MatTrilf(A, 0)
   End Function

   Public Shared Function MatTrild(ByRef A As [Double](,), offset As Integer) As [Double](,)
      Dim m As [Double](,) = Nothing

      m = New [Double](A.GetUpperBound(0), A.GetUpperBound(1)) {}
      For i As Integer = 0 To A.GetUpperBound(0)
         For j As Integer = 0 To A.GetUpperBound(1)
            m(i, j) = CDbl(IIf(i >= j - offset, A(i, j), 0))
         Next
      Next
      Return m
   End Function
   Public Shared Function MatTrild(ByRef A As [Double](,)) As [Double](,)
      Return MatTrild(A, 0)
   End Function
#End Region

#Region "LU Decomposition and determinants"
   ''' <summary>
   ''' Crout LU decomposition with scaled partial pivoting, done in place. Afterwards A holds L
   ''' below the diagonal, with an implied unit diagonal, and U on and above it. P(j) holds the row
   ''' swapped with row j at step j, and d is +1 or -1 by the parity of the swaps. A must be square;
   ''' n is its upper index, not its size. The function returns False if any pivot had to be
   ''' replaced by the threshold.
   ''' </summary>
   Public Shared Function MatLUf(ByRef A As [Single](,), P As Integer(), ByRef d As [Single]) As [Boolean]
      Dim n As Integer = A.GetUpperBound(0)
      Dim badVal As [Boolean] = False
      Dim tinyVal As [Single] = _singleEpsilon
      d = 1

      ' vv(i) is the reciprocal of row i's largest magnitude, so pivots are compared by size
      ' relative to their own row. A row (100, 1) gets a scale of 0.01.
      Dim vv As [Single]() = New [Single](n) {}
      For i As Integer = 0 To n
         Dim big As [Single] = 0
         For j As Integer = 0 To n
            big = Math.Max(big, Math.Abs(A(i, j)))
         Next
         vv(i) = 1 / big
      Next

      For j As Integer = 0 To n
         ' Finishes the U entries above the diagonal in column j, using only columns already
         ' processed.
         For i As Integer = 0 To j - 1
            For k As Integer = 0 To i - 1
               A(i, j) -= A(i, k) * A(k, j)
            Next
         Next
         Dim imax As Integer = 0
         Dim big As [Single] = 0
         ' Finishes the rest of column j and picks the row with the largest scaled magnitude.
         ' Because the test is >=, ties go to the later row.
         For i As Integer = j To n
            For k As Integer = 0 To j - 1
               A(i, j) -= A(i, k) * A(k, j)
            Next
            Dim bigNew As [Single] = vv(i) * Math.Abs(A(i, j))
            If bigNew >= big Then
               big = bigNew
               imax = i
            End If
         Next
         ' Swaps whole rows and flips the parity. The old row j's scale moves to its new position
         ' imax. vv(j) is never read again, because later columns start below j.
         If j <> imax Then
            Dim tmp As [Single]
            For k As Integer = 0 To n
               tmp = A(imax, k)
               A(imax, k) = A(j, k)
               A(j, k) = tmp
            Next
            d = -d
            vv(imax) = vv(j)
         End If
         P(j) = imax
         ' Replaces a near-zero pivot with the threshold so the division below stays finite; the
         ' result is then reported as bad.
         If Math.Abs(A(j, j)) < tinyVal Then
            badVal = True
            A(j, j) = tinyVal
         End If

         ' Turns the entries below the pivot into L multipliers. The last column has none.
         If j <> n Then
            For i As Integer = j + 1 To n
               A(i, j) /= A(j, j)
            Next
         End If
      Next

      Return Not badVal
   End Function

   ''' <summary>
   ''' Convenience overload that discards the swap parity.
   ''' </summary>
   Public Shared Function MatLUf(ByRef A As [Single](,), P As Integer()) As [Boolean]
      Dim d As [Single] = 1
      Return MatLUf(A, P, d)
   End Function

   ''' <summary>
   ''' Double version of MatLUf: same algorithm and outputs, with the Double threshold.
   ''' </summary>
   Public Shared Function MatLUd(ByRef A As [Double](,), P As Integer(), ByRef d As [Double]) As [Boolean]
      Dim n As Integer = A.GetUpperBound(0)
      Dim badVal As [Boolean] = False
      Dim tinyVal As [Double] = _doubleEpsilon
      d = 1

      Dim vv As [Double]() = New [Double](n) {}
      For i As Integer = 0 To n
         Dim big As [Double] = 0
         For j As Integer = 0 To n
            big = Math.Max(big, Math.Abs(A(i, j)))
         Next
         vv(i) = 1 / big
      Next

      For j As Integer = 0 To n
         For i As Integer = 0 To j - 1
            For k As Integer = 0 To i - 1
               A(i, j) -= A(i, k) * A(k, j)
            Next
         Next
         Dim imax As Integer = 0
         Dim big As [Double] = 0
         For i As Integer = j To n
            For k As Integer = 0 To j - 1
               A(i, j) -= A(i, k) * A(k, j)
            Next
            Dim bigNew As [Double] = vv(i) * Math.Abs(A(i, j))
            If bigNew >= big Then
               big = bigNew
               imax = i
            End If
         Next
         If j <> imax Then
            Dim tmp As [Double]
            For k As Integer = 0 To n
               tmp = A(imax, k)
               A(imax, k) = A(j, k)
               A(j, k) = tmp
            Next
            d = -d
            vv(imax) = vv(j)
         End If
         P(j) = imax
         If Math.Abs(A(j, j)) < tinyVal Then
            badVal = True
            A(j, j) = tinyVal
         End If

         If j <> n Then
            For i As Integer = j + 1 To n
               A(i, j) /= A(j, j)
            Next
         End If
      Next

      Return Not badVal
   End Function
   ''' <summary>
   ''' Double overload that discards the swap parity.
   ''' </summary>
   Public Shared Function MatLUd(ByRef A As [Double](,), P As Integer()) As [Boolean]
      Dim d As [Double] = 1
      Return MatLUd(A, P, d)
   End Function

   ''' <summary>
   ''' Determinant as the swap parity times the product of U's diagonal. An exch of 0 means A is not
   ''' yet factored: a clone is factored, so A stays intact, and exch receives the parity. A nonzero
   ''' exch means A is already factored and exch is its parity. For {{1, 2}, {3, 4}} the factored
   ''' diagonal is 3 and 2/3 with one swap, giving -1 * 3 * 2/3 = -2.
   ''' </summary>
   Public Shared Function MatDetf(ByRef A As [Single](,), exch As [Single]) As [Single]
      Dim invert As [Single](,)
      Dim perm As Integer() = New Integer(A.GetUpperBound(0)) {}

      If exch = 0.0 Then
         invert = DirectCast(A.Clone(), [Single](,))
         ' The success flag is not checked. A near-singular matrix therefore yields a product
         ' involving the threshold pivot rather than exactly 0.
         MatLUf(invert, perm, exch)
      Else
         invert = A
      End If

      For i As Integer = 0 To A.GetUpperBound(0)
         exch *= invert(i, i)
      Next

      Return exch
   End Function
   ''' <summary>
   ''' Factors a copy of A first, because 0 is passed as exch.
   ''' </summary>
   Public Shared Function MatDetf(ByRef A As [Single](,)) As [Single]
      Return MatDetf(A, 0.0F)
   End Function

   ''' <summary>
   ''' Double counterpart of MatDetf(A, exch), with the same meaning for exch.
   ''' </summary>
   Public Shared Function MatDetd(ByRef A As [Double](,), exch As [Double]) As [Double]
      Dim invert As [Double](,)
      Dim perm As Integer() = New Integer(A.GetUpperBound(0)) {}

      If exch = 0.0 Then
         invert = DirectCast(A.Clone(), [Double](,))
         MatLUd(invert, perm, exch)
      Else
         invert = A
      End If

      For i As Integer = 0 To A.GetUpperBound(0)
         exch *= invert(i, i)
      Next

      Return exch
   End Function
   Public Shared Function MatDetd(ByRef A As [Double](,)) As [Double]
      Return MatDetd(A, 0.0)
   End Function
#End Region

#Region "LU Solution functions and the linear equation solver"
   ''' <summary>
   ''' Expands the pivot array from MatLUf into an explicit permutation matrix. rowSwap tracks which
   ''' original row sits at each position as the swaps are replayed. This relies on perm(i) &gt;= i,
   ''' as the LU routines produce, because rowSwap(i) is not read after step i. For perm {1, 1} the
   ''' result is {{0, 1}, {1, 0}}.
   ''' </summary>
   Public Shared Function MatPermVecf(size As Integer, ByRef perm As Integer()) As [Single](,)
      Dim rowSwap As Integer() = New Integer(size - 1) {}
      Dim matder As [Single](,) = New [Single](size - 1, size - 1) {}

      For i As Integer = 0 To size - 1
         rowSwap(i) = i
      Next

      For i As Integer = 0 To size - 1
         Dim row As Integer = perm(i)
         For j As Integer = 0 To size - 1
            matder(i, j) = CSng(IIf(j = rowSwap(row), 1, 0))
         Next
         rowSwap(row) = rowSwap(i)
      Next

      Return matder
   End Function

   ''' <summary>
   ''' Double counterpart of MatPermVecf.
   ''' </summary>
   Public Shared Function MatPermVecd(size As Integer, ByRef perm As Integer()) As [Double](,)
      Dim rowSwap As Integer() = New Integer(size - 1) {}
      Dim matder As [Double](,) = New [Double](size - 1, size - 1) {}

      For i As Integer = 0 To size - 1
         rowSwap(i) = i
      Next

      For i As Integer = 0 To size - 1
         Dim row As Integer = perm(i)
         For j As Integer = 0 To size - 1
            matder(i, j) = CDbl(IIf(j = rowSwap(row), 1, 0))
         Next
         rowSwap(row) = rowSwap(i)
      Next

      Return matder
   End Function

   ''' <summary>
   ''' Solves A x = b for an A already factored by MatLUf with pivots P, overwriting b with x. The
   ''' forward pass replays the row swaps and substitutes with the unit lower factor, and the
   ''' backward pass divides through U. With factored {{3, 4}, {1/3, 2/3}}, P {1, 1} and b {5, 6},
   ''' the forward pass gives {6, 3} and the backward pass gives {-4, 4.5}.
   ''' </summary>
   Public Shared Function MatLUSolvef(A As [Single](,), P As Integer(), ByRef b As [Single]()) As [Boolean]
      Dim badVal As [Boolean] = False
      Dim n As Integer = A.GetUpperBound(0)
      Dim index As Integer = 0
      For i As Integer = 0 To n
         Dim sum As [Single] = b(P(i))
         ' Takes the value at the pivot row and moves b(i) there, applying the swaps in the same
         ' order the factorization made them.
         b(P(i)) = b(i)
         ' index stays 0 until the first nonzero right-hand value. Leading zero entries then skip
         ' the inner subtraction, since they contribute nothing.
         If index <> 0 Then
            For j As Integer = index - 1 To i - 1
               sum -= A(i, j) * b(j)
            Next
         ElseIf sum <> 0 Then
            index = i + 1
         End If
         b(i) = sum
      Next

      For i As Integer = n To 0 Step -1
         For j As Integer = i + 1 To n
            b(i) -= A(i, j) * b(j)
         Next
         ' A tiny diagonal is flagged, but the division still happens, so the affected entries may
         ' become very large, Infinity or NaN.
         If Math.Abs(A(i, i)) < _singleEpsilon Then
            badVal = True
         End If
         b(i) /= A(i, i)
      Next

      Return Not badVal
   End Function

   ''' <summary>
   ''' Double version of MatLUSolvef without the leading-zero skip: forward substitution with row
   ''' swaps, then back substitution, with b overwritten by x.
   ''' </summary>
   Public Shared Function MatLUSolved(A As [Double](,), P As Integer(), ByRef b As [Double]()) As [Boolean]
      Dim badVal As [Boolean] = False
      Dim n As Integer = A.GetUpperBound(0)
      For i As Integer = 0 To n
         Dim sum As [Double] = b(P(i))
         b(P(i)) = b(i)
         For j As Integer = 0 To i - 1
            sum -= A(i, j) * b(j)
         Next
         b(i) = sum
      Next

      For i As Integer = n To 0 Step -1
         For j As Integer = i + 1 To n
            b(i) -= A(i, j) * b(j)
         Next
         If Math.Abs(A(i, i)) < _doubleEpsilon Then
            badVal = True
         End If
         b(i) /= A(i, i)
      Next

      Return Not badVal
   End Function

   ''' <summary>
   ''' Arrays are reference types, so even with ByVal the caller's A is overwritten with its LU
   ''' factors, and b is overwritten with the solution and also returned. The success flags are not
   ''' passed on; call MatLUf and MatLUSolvef directly to get them.
   ''' </summary>
   Public Shared Function MatSolvef(A As [Single](,), ByRef b As [Single]()) As [Single]()
      Dim perm As Integer() = New Integer(A.GetUpperBound(0)) {}
      MatLUf(A, perm)
      MatLUSolvef(A, perm, b)
      Return b
   End Function

   ''' <summary>
   ''' Double counterpart of MatSolvef, with the same in-place effects on A and b.
   ''' </summary>
   Public Shared Function MatSolved(A As [Double](,), ByRef b As [Double]()) As [Double]()
      Dim perm As Integer() = New Integer(A.GetUpperBound(0)) {}
      MatLUd(A, perm)
      MatLUSolved(A, perm, b)
      Return b
   End Function
#End Region

#Region "Matrix Inversion Code"
   ''' <summary>
   ''' Gauss-Jordan inversion with full pivoting; A is replaced by its inverse. choose counts how
   ''' often each column has served as pivot, and swapr and swapc record each step's pivot position
   ''' so the column order can be restored at the end. Returns False if a column would be used twice
   ''' or a pivot is exactly zero. For {{2}} the result is {{0.5}}.
   ''' </summary>
   Public Shared Function MatInversef(ByRef A As [Single](,)) As [Boolean]
      Dim row As Integer, col As Integer
      Dim n As Integer = A.GetUpperBound(0)
      Dim choose As Integer() = New Integer(n) {}
      Dim swapr As Integer() = New Integer(n) {}
      Dim swapc As Integer() = New Integer(n) {}

      For i As Integer = 0 To n
         choose(n) = 0
      Next

      ' Each pass takes the largest absolute entry among rows and columns not yet used as pivots.
      For i As Integer = 0 To n
         Dim big As [Single] = 0
         For j As Integer = 0 To n
            If choose(j) <> 1 Then
               For k As Integer = 0 To n
                  If choose(k) = 0 Then
                     If Math.Abs(A(j, k)) >= big Then
                        big = Math.Abs(A(j, k))
                        row = j
                        col = k
                     End If
                  ElseIf choose(k) > 1 Then
                     Return False
                  End If
               Next
            End If
         Next
         choose(col) += 1

         ' Swaps rows so the chosen pivot lands on the diagonal at (col, col).
         If row <> col Then
            Dim tmp As [Single]
            For k As Integer = 0 To n
               tmp = A(row, k)
               A(row, k) = A(col, k)
               A(col, k) = tmp
            Next
         End If
         swapr(i) = row
         swapc(i) = col
         If A(col, col) = 0 Then
            Return False
         End If
         ' Setting the pivot slot to 1 before scaling leaves pivinv in that slot afterwards. This
         ' lets the inverse build up inside A with no separate identity matrix.
         Dim pivinv As [Single] = 1 / A(col, col)
         A(col, col) = 1
         For j As Integer = 0 To n
            A(col, j) *= pivinv
         Next
         ' Clears column col from every other row. A(j, col) is zeroed first, so it ends holding
         ' -ajk * pivinv, which is again the inverse's entry.
         For j As Integer = 0 To n
            If j <> col Then
               Dim ajk As [Single] = A(j, col)
               A(j, col) = 0
               For k As Integer = 0 To n
                  A(j, k) -= A(col, k) * ajk
               Next
            End If
         Next
      Next
      ' The row swaps made on A correspond to column swaps on the inverse, so they are undone as
      ' column swaps in reverse order.
      For j As Integer = n To 0 Step -1
         If swapr(j) <> swapc(j) Then
            For k As Integer = 0 To n
               Dim temp As [Single] = A(k, swapr(j))
               A(k, swapr(j)) = A(k, swapc(j))
               A(k, swapc(j)) = temp
            Next
         End If
      Next
      Return True
   End Function

   ''' <summary>
   ''' Double version of MatInversef, with the same full-pivot in-place algorithm and return rules.
   ''' </summary>
   Public Shared Function MatInversed(ByRef A As [Double](,)) As [Boolean]
      Dim row As Integer, col As Integer
      Dim n As Integer = A.GetUpperBound(0)
      Dim choose As Integer() = New Integer(n) {}
      Dim swapr As Integer() = New Integer(n) {}
      Dim swapc As Integer() = New Integer(n) {}

      For i As Integer = 0 To n
         choose(n) = 0
      Next

      For i As Integer = 0 To n
         Dim big As [Double] = 0
         For j As Integer = 0 To n
            If choose(j) <> 1 Then
               For k As Integer = 0 To n
                  If choose(k) = 0 Then
                     If Math.Abs(A(j, k)) >= big Then
                        big = Math.Abs(A(j, k))
                        row = j
                        col = k
                     End If
                  ElseIf choose(k) > 1 Then
                     Return False
                  End If
               Next
            End If
         Next
         choose(col) += 1

         If row <> col Then
            Dim tmp As [Double]
            For k As Integer = 0 To n
               tmp = A(row, k)
               A(row, k) = A(col, k)
               A(col, k) = tmp
            Next
         End If
         swapr(i) = row
         swapc(i) = col
         If A(col, col) = 0 Then
            Return False
         End If
         Dim pivinv As [Double] = 1 / A(col, col)
         A(col, col) = 1
         For j As Integer = 0 To n
            A(col, j) *= pivinv
         Next
         For j As Integer = 0 To n
            If j <> col Then
               Dim ajk As [Double] = A(j, col)
               A(j, col) = 0
               For k As Integer = 0 To n
                  A(j, k) -= A(col, k) * ajk
               Next
            End If
         Next
      Next
      For j As Integer = n To 0 Step -1
         If swapr(j) <> swapc(j) Then
            For k As Integer = 0 To n
               Dim temp As [Double] = A(k, swapr(j))
               A(k, swapr(j)) = A(k, swapc(j))
               A(k, swapc(j)) = temp
            Next
         End If
      Next
      Return True
   End Function
#End Region

#Region " Normal code "
   ' ****************************************************************
   ' ****************************************************************
   ' ************************ F A C E S *****************************
   ' ****************************************************************
   ' ****************************************************************

   Public Shared Function BuildFaceNormalsFromTriangles(vertices As Utilities.PartitionedArray(Of Vector3d), scalingMatrix As Matrix4d) As Utilities.PartitionedArray(Of Vector3d)

      ' Produces one normal per consecutive vertex triple, appended in triangle order. With 7
      ' vertices, triangles start at 0 and 3, and the 7th vertex is ignored.
      Dim normals As New Utilities.PartitionedArray(Of Vector3d)()
      Dim pt0, pt1, pt2 As Vector3d

      For i As Integer = 0 To vertices.Length - 1 Step 3

         ' stop if we don't have at least 3 vertices
         If (i + 2) >= vertices.Length Then
            Exit For
         End If

         ' get the three points in this triangle
         pt0 = scalingMatrix * vertices(i)
         pt1 = scalingMatrix * vertices(i + 1)
         pt2 = scalingMatrix * vertices(i + 2)

         ' Positions are scaled first, so the normal reflects the scaled geometry.
         normals.Add(pt0.GetNormalForTriangle(pt1, pt2))
      Next

      Return normals

   End Function

   ''' <summary>
   ''' Indexed form that produces one normal per index triple. A triangle with any index at or past
   ''' vertices.Length adds nothing, so later normals then shift down and no longer match their
   ''' triangle number.
   ''' </summary>
   Public Shared Function BuildFaceNormalsFromTriangles(vertices As Utilities.PartitionedArray(Of Vector3d), indices As Utilities.PartitionedArray(Of Integer), scalingMatrix As Matrix4d) As Utilities.PartitionedArray(Of Vector3d)

      Dim normals As New Utilities.PartitionedArray(Of Vector3d)()
      Dim ind0, ind1, ind2 As Integer
      Dim pt0, pt1, pt2 As Vector3d

      For i As Integer = 0 To indices.Length - 1 Step 3

         ' stop if we don't have at least 3 vertices
         If (i + 2) >= indices.Length Then
            Exit For
         End If

         ' get the three points in this triangle
         ind0 = indices(i)
         ind1 = indices(i + 1)
         ind2 = indices(i + 2)

         If ind0 < vertices.Length AndAlso ind1 < vertices.Length AndAlso ind2 < vertices.Length Then

            pt0 = scalingMatrix * vertices(ind0)
            pt1 = scalingMatrix * vertices(ind1)
            pt2 = scalingMatrix * vertices(ind2)

            normals.Add(pt0.GetNormalForTriangle(pt1, pt2))

         End If

      Next

      Return normals

   End Function

   Public Shared Function BuildFaceNormalsFromTriangles(vertexes As Poly3, indexes As List(Of Integer), scalingMatrix As Matrix4d) As Poly3

      ' Preallocated with one slot per complete triangle. Writing to slot i \ 3 keeps each normal
      ' aligned with its triangle, and skipped triangles keep their initial slot value.
      Dim normals As New Poly3(indexes.Count \ 3)
      Dim ind0, ind1, ind2 As Integer
      Dim pt0, pt1, pt2 As Vec3

      For i As Integer = 0 To indexes.Count - 1 Step 3

         ' stop if we don't have at least 3 vertices
         If (i + 2) >= indexes.Count Then
            Exit For
         End If

         ' get the three points in this triangle
         ind0 = indexes(i)
         ind1 = indexes(i + 1)
         ind2 = indexes(i + 2)

         If ind0 < vertexes.Count AndAlso ind1 < vertexes.Count AndAlso ind2 < vertexes.Count Then

            pt0 = scalingMatrix * vertexes(ind0)
            pt1 = scalingMatrix * vertexes(ind1)
            pt2 = scalingMatrix * vertexes(ind2)

            ' Triangle starting at index 6 writes slot 2.
            normals(i \ 3) = GetNormalForTriangle(pt0, pt1, pt2)
         End If
      Next

      Return normals

   End Function

   ' https://github.com/HeliumProject/Helium/blob/master/Source/DirectX/HeliumPipeline.cpp
   Public Shared Function BuildFaceTangentsFromTriangles(vertices As Poly3, indices As List(Of Integer), tangentTransform As Matrix4d, scalingMatrix As Matrix4d) As Poly3

      ' skip this if we don't have a tangent transform
      If tangentTransform Is Nothing Then
         ' Callers must handle Nothing when no tangent transform is supplied.
         Return Nothing
      End If

      ' One tangent per triangle, stored at slot i \ 3.
      Dim tangents As New Poly3(indices.Count \ 3)
      Dim pt0, pt1, pt2 As Vec3
      Dim pt0t, pt1t, pt2t As Vec3
      Dim e0, e1, uv0, uv1 As Vec3
      Dim x, y, z As Double
      Dim m, inv As Matrix2d

      For i As Integer = 0 To indices.Count - 1 Step 3
         ' There is no bounds or partial-triangle check here, so indices.Count must be a multiple
         ' of three and every index must be valid.
         pt0 = scalingMatrix * vertices(indices(i))
         pt1 = scalingMatrix * vertices(indices(i + 1))
         pt2 = scalingMatrix * vertices(indices(i + 2))
         ' tangentTransform maps each scaled position into a second space, whose X and Y serve as
         ' the two surface parameters. uv0 and uv1 are the triangle's edges in that space.
         pt0t = tangentTransform * pt0
         pt1t = tangentTransform * pt1
         pt2t = tangentTransform * pt2

         e0 = pt1 - pt0
         e1 = pt2 - pt0
         uv0 = pt1t - pt0t
         uv1 = pt2t - pt0t
         ' Builds the 2x2 matrix of parameter-space edge deltas. Its inverse relates steps in the
         ' parameters to the position-space edges e0 and e1.
         m = New Matrix2d(uv0.X, uv0.Y, uv1.X, uv1.Y)
         inv = m.Inverse()

         ' Combines e0 and e1 using the first row of the inverse, giving the position-space
         ' direction for a step in the first parameter.
         x = inv.XX * e0.X + inv.XY * e1.X
         y = inv.XX * e0.Y + inv.XY * e1.Y
         z = inv.XX * e0.Z + inv.XY * e1.Z

         tangents(i \ 3) = New Vec3(x, y, z).Unit()
      Next

      Return tangents

   End Function

   ' ****************************************************************
   ' ****************************************************************
   ' ************************ I N D E X E S *************************
   ' ****************************************************************
   ' ****************************************************************

   ' https://github.com/HeliumProject/Helium/blob/master/Source/DirectX/HeliumPipeline.cpp
   Public Shared Function BuildVertexNormalsFromTriangles(vertices As Poly3, indexes As List(Of Integer), scalingMatrix As Matrix4d) As Poly3

      ' total normals we will generate, one for each vertex
      Dim normals As New Poly3(vertices.Count)

      ' loop through the indices and build the normals
      Dim ind0, ind1, ind2 As Integer
      Dim pos0, pos1, pos2 As Vec3
      Dim faceNormal As Vec3
      For i As Integer = 0 To indexes.Count - 1 Step 3

         ' stop if we don't have at least 3 vertices
         If (i + 2) >= indexes.Count Then
            Exit For
         End If

         ' get the three points in this triangle
         ind0 = indexes(i)
         ind1 = indexes(i + 1)
         ind2 = indexes(i + 2)

         If ind0 < vertices.Count AndAlso ind1 < vertices.Count AndAlso ind2 < vertices.Count Then

            pos0 = scalingMatrix * vertices(ind0)
            pos1 = scalingMatrix * vertices(ind1)
            pos2 = scalingMatrix * vertices(ind2)

            ' The face normal is unit length, so each adjacent face contributes equally to a
            ' vertex, whatever its area.
            faceNormal = GetNormalForTriangle(pos0, pos1, pos2)

            ' Adds the face normal to all three corners. A vertex shared by faces with normals (0,
            ' 0, 1) and (1, 0, 0) sums to (1, 0, 1), which normalizes to about (0.707, 0, 0.707).
            normals(ind0) += faceNormal
            normals(ind1) += faceNormal
            normals(ind2) += faceNormal

         End If

      Next

      ' normalize everything
      For i As Integer = 0 To normals.Count - 1
         ' Rescales each accumulated sum to unit length, giving the average direction of the
         ' adjacent faces.
         normals(i) = normals(i).Unit()
      Next

      Return normals

   End Function

   ''' <summary>
   ''' Per-vertex form of the Poly3 face tangent builder. Each triangle's tangent is added to its
   ''' three corners, and the sums are then normalized. Returns Nothing without a tangent transform.
   ''' </summary>
   Public Shared Function BuildVertexTangentsFromTriangles(vertices As Poly3, indices As List(Of Integer), tangentTransform As Matrix4d, scalingMatrix As Matrix4d) As Poly3

      ' skip this if we don't have a tangent transform
      If tangentTransform Is Nothing Then
         Return Nothing
      End If

      Dim tangents As New Poly3(vertices.Count)
      Dim pt0, pt1, pt2 As Vec3
      Dim pt0t, pt1t, pt2t As Vec3
      Dim e0, e1, uv0, uv1 As Vec3
      Dim x, y, z As Double
      Dim m, inv As Matrix2d

      For i As Integer = 0 To indices.Count - 1 Step 3
         ' As in the face version, every index triple is read without a bounds check.
         pt0 = scalingMatrix * vertices(indices(i))
         pt1 = scalingMatrix * vertices(indices(i + 1))
         pt2 = scalingMatrix * vertices(indices(i + 2))
         pt0t = tangentTransform * pt0
         pt1t = tangentTransform * pt1
         pt2t = tangentTransform * pt2

         e0 = pt1 - pt0
         e1 = pt2 - pt0
         uv0 = pt1t - pt0t
         uv1 = pt2t - pt0t
         m = New Matrix2d(uv0.X, uv0.Y, uv1.X, uv1.Y)
         inv = m.Inverse()

         x = inv.XX * e0.X + inv.XY * e1.X
         y = inv.XX * e0.Y + inv.XY * e1.Y
         z = inv.XX * e0.Z + inv.XY * e1.Z

         ' The per-face tangent is added before normalizing, so faces with larger tangent vectors
         ' weigh more in the vertex average.
         tangents(indices(i)) += New Vec3(x, y, z)
         tangents(indices(i + 1)) += New Vec3(x, y, z)
         tangents(indices(i + 2)) += New Vec3(x, y, z)
      Next

      ' normalize everything
      For i As Integer = 0 To tangents.Count - 1
         ' Normalizes each vertex's summed tangent.
         tangents(i) = tangents(i).Unit()
      Next

      Return tangents

   End Function

   ''' <summary>
   ''' Unit normal from the cross product (p1 - p0) x (p2 - p0), so the direction follows the
   ''' right-hand rule for the order p0, p1, p2. Points (0, 0, 0), (1, 0, 0), (0, 1, 0) give (0, 0,
   ''' 1), and reversing the winding flips the sign.
   ''' </summary>
   Public Shared Function GetNormalForTriangle(p0 As Vec3, p1 As Vec3, p2 As Vec3) As Vec3
      Dim e1 As Vec3 = p2 - p0
      Dim e0 As Vec3 = p1 - p0
      Return e0.Cross(e1).Unit()
   End Function
#End Region

#Region " Vector Version "
   ' ****************************************************************
   ' ****************************************************************
   ' ************************ I N D E X E S *************************
   ' ****************************************************************
   ' ****************************************************************

   ' https://github.com/HeliumProject/Helium/blob/master/Source/DirectX/HeliumPipeline.cpp
   Public Shared Function BuildVertexNormalsFromTriangles(vertices As Utilities.PartitionedArray(Of Vector3d), indices As Utilities.PartitionedArray(Of Integer), scalingMatrix As Matrix4d) As Utilities.PartitionedArray(Of Vector3d)

      ' total normals we will generate, one for each vertex
      Dim normals As New Utilities.PartitionedArray(Of Vector3d)()
      ' One fresh Vector3d per vertex, so every valid index has a slot to accumulate into.
      For i As Integer = 0 To vertices.Length - 1
         normals.Add(New Vector3d())
      Next

      ' loop through the indices and build the normals
      Dim ind0, ind1, ind2 As Integer
      Dim pos0, pos1, pos2 As Vector3d
      Dim faceNormal As Vector3d
      ' Walks the index list one triangle at a time; triangles with an out-of-range index are
      ' skipped.
      For i As Integer = 0 To indices.Length - 1 Step 3

         ' stop if we don't have at least 3 vertices
         If (i + 2) >= indices.Length Then
            Exit For
         End If

         ' get the three points in this triangle
         ind0 = indices(i)
         ind1 = indices(i + 1)
         ind2 = indices(i + 2)

         If ind0 < vertices.Length AndAlso ind1 < vertices.Length AndAlso ind2 < vertices.Length Then

            pos0 = scalingMatrix * vertices(ind0)
            pos1 = scalingMatrix * vertices(ind1)
            pos2 = scalingMatrix * vertices(ind2)

            ' Uses Vector3d's own normal routine in place of the shared Vec3 helper.
            faceNormal = pos0.GetNormalForTriangle(pos1, pos2)

            ' Sums the face normal into each corner, as the Poly3 version does.
            normals(ind0) += faceNormal
            normals(ind1) += faceNormal
            normals(ind2) += faceNormal

         End If

      Next

      ' normalize everything
      For i As Integer = 0 To vertices.Length - 1
         ' Normalizes each vertex's summed normal.
         normals(i) = normals(i).Normalize()
      Next

      Return normals
   End Function
#End Region

   ' ****************************************************************
   ' ****************************************************************
   ' ************************ F A C E S *****************************
   ' ****************************************************************
   ' ****************************************************************

   ' https://github.com/HeliumProject/Helium/blob/master/Source/DirectX/HeliumPipeline.cpp
   Public Shared Function BuildFaceTangentsFromTriangles(vertices As Utilities.PartitionedArray(Of Vector3d), tangentTransform As Matrix4d, scalingMatrix As Matrix4d) As Utilities.PartitionedArray(Of Vector3d)

      ' skip this if we don't have a tangent transform
      If tangentTransform Is Nothing Then
         Return Nothing
      End If

      ' Non-indexed form: each consecutive vertex triple is one triangle, and each gets one
      ' appended tangent. Unlike the normal builders there is no check for a trailing partial
      ' triangle, so vertices.Length must be a multiple of three.
      Dim tangents As New Utilities.PartitionedArray(Of Vector3d)()
      Dim pt0, pt1, pt2 As Vector3d
      Dim pt0t, pt1t, pt2t As Vector3d
      Dim e0, e1, uv0, uv1 As Vector3d
      Dim x, y, z As Double
      Dim m As Matrix2d
      Dim inv As Matrix2d

      Dim endVert As Integer = vertices.Length - 1
      For i As Integer = 0 To endVert Step 3
         pt0 = scalingMatrix * vertices(i)
         pt1 = scalingMatrix * vertices(i + 1)
         pt2 = scalingMatrix * vertices(i + 2)
         pt0t = tangentTransform * pt0
         pt1t = tangentTransform * pt1
         pt2t = tangentTransform * pt2

         e0 = pt1 - pt0
         e1 = pt2 - pt0
         uv0 = pt1t - pt0t
         uv1 = pt2t - pt0t
         ' Same parameter-space solve as the Poly3 builder, using the inverse of the edge-delta
         ' matrix.
         m = New Matrix2d(uv0.X, uv0.Y, uv1.X, uv1.Y)
         inv = m.Inverse()

         x = inv.XX * e0.X + inv.XY * e1.X
         y = inv.XX * e0.Y + inv.XY * e1.Y
         z = inv.XX * e0.Z + inv.XY * e1.Z

         ' Normalized before storing, giving one unit tangent per triangle in order.
         tangents.Add(New Vector3d(x, y, z).Normalize())
      Next

      Return tangents
   End Function

   ' ****************************************************************
   ' ****************************************************************
   ' ************************ I N D E X E S *************************
   ' ****************************************************************
   ' ****************************************************************

   Public Shared Function BuildFaceTangentsFromTriangles(vertices As Utilities.PartitionedArray(Of Vector3d), indices As Utilities.PartitionedArray(Of Integer), tangentTransform As Matrix4d, scalingMatrix As Matrix4d) As Utilities.PartitionedArray(Of Vector3d)

      ' skip this if we don't have a tangent transform
      If tangentTransform Is Nothing Then
         Return Nothing
      End If

      ' Indexed form: each index triple is one triangle, and each gets one appended unit tangent.
      ' indices.Length must be a multiple of three and every index must be valid.
      Dim tangents As New Utilities.PartitionedArray(Of Vector3d)()
      Dim pt0, pt1, pt2 As Vector3d
      Dim pt0t, pt1t, pt2t As Vector3d
      Dim e0, e1, uv0, uv1 As Vector3d
      Dim x, y, z As Double
      Dim m As Matrix2d
      Dim inv As Matrix2d

      Dim endVert As Integer = indices.Length - 1
      For i As Integer = 0 To endVert Step 3
         pt0 = scalingMatrix * vertices(indices(i))
         pt1 = scalingMatrix * vertices(indices(i + 1))
         pt2 = scalingMatrix * vertices(indices(i + 2))
         pt0t = tangentTransform * pt0
         pt1t = tangentTransform * pt1
         pt2t = tangentTransform * pt2

         e0 = pt1 - pt0
         e1 = pt2 - pt0
         uv0 = pt1t - pt0t
         uv1 = pt2t - pt0t
         ' Same parameter-space solve as the other tangent builders.
         m = New Matrix2d(uv0.X, uv0.Y, uv1.X, uv1.Y)
         inv = m.Inverse()

         x = inv.XX * e0.X + inv.XY * e1.X
         y = inv.XX * e0.Y + inv.XY * e1.Y
         z = inv.XX * e0.Z + inv.XY * e1.Z

         ' One unit tangent per triangle, in index order.
         tangents.Add(New Vector3d(x, y, z).Normalize())
      Next

      Return tangents
   End Function

   ' https://github.com/HeliumProject/Helium/blob/master/Source/DirectX/HeliumPipeline.cpp
   Public Shared Function BuildVertexTangentsFromTriangles(vertices As Utilities.PartitionedArray(Of Vector3d), indices As Utilities.PartitionedArray(Of Integer), tangentTransform As Matrix4d, scalingMatrix As Matrix4d) As Utilities.PartitionedArray(Of Vector3d)

      ' skip this if we don't have a tangent transform
      If tangentTransform Is Nothing Then
         Return Nothing
      End If

      Dim tangents As New Utilities.PartitionedArray(Of Vector3d)()
      ' One slot per vertex, so every index can accumulate into its own entry.
      For i As Integer = 0 To vertices.Length - 1
         tangents.Add(New Vector3d())
      Next

      Dim pt0, pt1, pt2 As Vector3d
      Dim pt0t, pt1t, pt2t As Vector3d
      Dim e0, e1, uv0, uv1 As Vector3d
      Dim m As Matrix2d
      Dim inv As Matrix2d
      Dim x, y, z As Double

      Dim endVert As Integer = indices.Length - 1
      ' Each index triple is one triangle; there is no bounds or partial-triangle check.
      For i As Integer = 0 To endVert Step 3
         pt0 = scalingMatrix * vertices(indices(i))
         pt1 = scalingMatrix * vertices(indices(i + 1))
         pt2 = scalingMatrix * vertices(indices(i + 2))
         pt0t = tangentTransform * pt0
         pt1t = tangentTransform * pt1
         pt2t = tangentTransform * pt2

         e0 = pt1 - pt0
         e1 = pt2 - pt0
         uv0 = pt1t - pt0t
         uv1 = pt2t - pt0t
         m = New Matrix2d(uv0.X, uv0.Y, uv1.X, uv1.Y)
         inv = m.Inverse()

         x = inv.XX * e0.X + inv.XY * e1.X
         y = inv.XX * e0.Y + inv.XY * e1.Y
         z = inv.XX * e0.Z + inv.XY * e1.Z

         ' The raw, un-normalized face tangent is added to each corner, so larger tangents weigh
         ' more in the average.
         tangents(indices(i)) += New Vector3d(x, y, z)
         tangents(indices(i + 1)) += New Vector3d(x, y, z)
         tangents(indices(i + 2)) += New Vector3d(x, y, z)
      Next

      ' normalize everything
      For i As Integer = 0 To vertices.Length - 1
         ' Normalizes each vertex's summed tangent.
         tangents(i) = tangents(i).Normalize()
      Next

      Return tangents
   End Function

End Class

End Namespace
