' Algorithms for sorting and searching.

Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels

Namespace SYMENIAUtilities

''' <summary>
''' Shared helpers with no instance state: element-wise mapping, min/max and search over Single
''' data, many in-place sorts that reorder one key sequence while moving parallel arrays or lists in
''' step, partial and ordered insertion, grid interpolation, matrix inversion and determinants,
''' axis-label rounding, duplicate checks and culture-dependent expression cleanup.
''' </summary>
Public Class Algorithms

#Region " Map with an IList as input and returning a List "
    ''' <summary>
    ''' Signature used by Map: the function must return the same type it receives, so Map cannot
    ''' change the element type.
    ''' </summary>
    Public Delegate Function MapFunction(Of T)(ByVal x As T) As T

    ''' <summary>
    ''' Builds a new list by calling f once per element in input order; the input list itself is not
    ''' changed by Map, and an empty input gives an empty result. For example, [1, 2, 3] with f(x) =
    ''' x * 2 yields [2, 4, 6]. A Nothing input list fails as soon as the For Each starts.
    ''' </summary>
    Public Shared Function Map(Of T)(ByVal inputList As List(Of T), ByVal f As MapFunction(Of T)) As List(Of T)
        Dim returnList As New List(Of T)

        For Each x In inputList
            returnList.Add(f(x))
        Next x

        Return returnList
    End Function
#End Region

#Region "Binary Search"
    ''' <summary>
    ''' Delegates to the IList overload after ToGenericList, so a Nothing ArrayList throws
    ''' NullReferenceException there and every element must convert to Single.
    ''' </summary>
    Public Shared Function GetMinMax(ByVal dataValue As ArrayList) As Single()
        GetMinMax = GetMinMax(ToGenericList(dataValue))
    End Function

    ''' <summary>
    ''' One pass tracks both extremes; the result array holds the minimum at index 0 and the maximum
    ''' at index 1.
    ''' </summary>
    Public Shared Function GetMinMax(ByVal dataValues As IList(Of Single)) As Single()
        ' Seeding with the opposite extremes lets the first element replace both; with an empty
        ' input nothing replaces them, so the result is [Single.MaxValue, Single.MinValue], a
        ' minimum above the maximum that callers can test for.
        Dim minValue As Single = Single.MaxValue
        Dim maxValue As Single = Single.MinValue

        Dim currentValue As Single
        ' VB array declarations give the upper bound, so this creates three slots (0 to 2); only
        ' the first two are written and the third stays 0.
        Dim returnValue(2) As Single

        ' NaN fails both comparisons, so it never becomes the minimum or maximum. Example: {3, -1,
        ' 7} ends with minValue = -1 and maxValue = 7.
        For Each currentValue In dataValues

            If (currentValue < minValue) Then
                minValue = currentValue
            End If

            If (currentValue > maxValue) Then
                maxValue = currentValue
            End If
        Next

        returnValue(0) = minValue
        returnValue(1) = maxValue

        Return returnValue
    End Function

    ''' <summary>
    ''' Copies an ArrayList into a List(Of Single) in the same order, converting each element
    ''' through VB's implicit conversion to Single; an element that cannot convert throws during the
    ''' copy.
    ''' </summary>
    Public Shared Function ToGenericList(ByVal dataList As ArrayList) As List(Of Single)

        ' The null case is rejected with an explicit NullReferenceException carrying a message,
        ' rather than failing later on dataList.Count.
        If (dataList Is Nothing) Then
            Throw New NullReferenceException("The data list cannot be null to convert an arraylist to generic list")
        End If

        Dim genericList As New List(Of Single)

        For count As Integer = 0 To dataList.Count - 1
            genericList.Add(dataList(count))
        Next

        Return genericList

    End Function

    ''' <summary>
    ''' Searches a list that must already be in ascending order and hold boxed Single values;
    ''' DirectCast only unboxes an exact Single, so a boxed Double or Integer throws
    ''' InvalidCastException. An exact match returns its index; otherwise the loop stops when the
    ''' range collapses and returns lowIndex, a position near where theValue would sit. Examples on
    ''' [1, 3, 5, 7]: 5 returns 2; 4 returns 2 (the first element greater); 8 returns 3.
    ''' </summary>
    Public Shared Function BinarySearch(ByVal aSortedArrayList As ArrayList, ByVal theValue As Single) As Integer
        Dim lowIndex As Integer = 0
        ' With an empty list highIndex is -1, the first middle index is still 0, and reading it
        ' throws.
        Dim highIndex As Integer = aSortedArrayList.Count - 1

        While True
            ' Taking the midpoint as low plus half the distance keeps the sum from overflowing
            ' Integer for very large indexes; integer division truncates, so the midpoint leans
            ' left.
            Dim middleIndex As Integer = lowIndex + (highIndex - lowIndex) \ 2

            If theValue = DirectCast(aSortedArrayList(middleIndex), Single) Then
                Return middleIndex
            End If

            ' Moving highIndex below middleIndex discards the middle and everything above it; once
            ' lowIndex reaches highIndex no further narrowing is possible, so lowIndex is returned
            ' without reading that element.
            If theValue < DirectCast(aSortedArrayList(middleIndex), Single) Then
                highIndex = middleIndex - 1
                If lowIndex >= highIndex Then
                    Return lowIndex
                End If
            ElseIf theValue > DirectCast(aSortedArrayList(middleIndex), Single) Then
                ' Values above the middle move lowIndex past it; when that closes the range the
                ' loop exits and lowIndex, just past the last element known to be smaller, is
                ' returned.
                lowIndex = middleIndex + 1
                If lowIndex >= highIndex Then
                    Exit While
                End If
            End If
        End While

        Return lowIndex
    End Function

#End Region

#Region " General Synchronised Sort on ArrayLists of singles and integers "

#Region " Comparers  "

    ''' <summary>
    ''' Orders pairs by Key only; the Value is ignored, so two pairs with equal keys compare equal
    ''' whatever their values.
    ''' </summary>
    Public Class IntegerIntegerPairComparer
        Implements IComparer(Of System.Collections.Generic.KeyValuePair(Of Integer, Integer))

        Public Function Compare(ByVal x As System.Collections.Generic.KeyValuePair(Of Integer, Integer), ByVal y As System.Collections.Generic.KeyValuePair(Of Integer, Integer)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.KeyValuePair(Of Integer, Integer)).Compare
            Return x.Key.CompareTo(y.Key)
        End Function
    End Class

    ''' <summary>
    ''' Key-only comparer used by the Single PartialSort with List.BinarySearch, so the search
    ''' position depends on the key alone.
    ''' </summary>
    Public Class SingleIntegerPairComparer
        Implements IComparer(Of System.Collections.Generic.KeyValuePair(Of Single, Integer))

        Public Function Compare(ByVal x As System.Collections.Generic.KeyValuePair(Of Single, Integer), ByVal y As System.Collections.Generic.KeyValuePair(Of Single, Integer)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.KeyValuePair(Of Single, Integer)).Compare
            Return x.Key.CompareTo(y.Key)
        End Function
    End Class

    ''' <summary>
    ''' Key-only comparer used by the Double PartialSort; pairs differing only in Value count as
    ''' equal.
    ''' </summary>
    Public Class DoubleIntegerPairComparer
        Implements IComparer(Of System.Collections.Generic.KeyValuePair(Of Double, Integer))

        Public Function Compare(ByVal x As System.Collections.Generic.KeyValuePair(Of Double, Integer), ByVal y As System.Collections.Generic.KeyValuePair(Of Double, Integer)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.KeyValuePair(Of Double, Integer)).Compare
            Return x.Key.CompareTo(y.Key)
        End Function
    End Class

    ''' <summary>
    ''' Compares the Integer keys; the Single value plays no part in the ordering.
    ''' </summary>
    Public Class IntegerSinglePairComparer

        Implements IComparer(Of System.Collections.Generic.KeyValuePair(Of Integer, Single))

        Public Function Compare(ByVal x As System.Collections.Generic.KeyValuePair(Of Integer, Single), ByVal y As System.Collections.Generic.KeyValuePair(Of Integer, Single)) As Integer Implements System.Collections.Generic.IComparer(Of System.Collections.Generic.KeyValuePair(Of Integer, Single)).Compare
            Return x.Key.CompareTo(y.Key)
        End Function
    End Class

#End Region

#Region " ArrayList x, y sorts "
    ''' <summary>
    ''' Sorts vArray1 ascending between the inclusive indexes L and R and applies every swap to
    ''' vArray2 at the same indexes, so each companion stays with its key. For a full sort pass L =
    ''' 0 and R = last index; vArray2 must have at least R + 1 entries. Trace: keys [3, 1, 2] with
    ''' companions [a, b, c] end as [1, 2, 3] with [b, c, a]. Equal keys are not kept in their input
    ''' order.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing(ByVal vArray1() As Integer, ByVal vArray2() As Integer, ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        ' The / operator divides as Double and Convert.ToInt32 rounds halves to even, so (0 + 3) /
        ' 2 = 1.5 gives 2 and (0 + 1) / 2 = 0.5 gives 0; the pivot index stays inside L..R.
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        ' The pivot value is copied rather than its position, because swaps may move the pivot
        ' element during partitioning.
        Dim X As Integer = vArray1(P)
        Dim Temp1 As Integer
        Dim Temp2 As Integer

        ' Each round advances LL past keys smaller than the pivot and RR past keys larger than it,
        ' then swaps the two out-of-place entries; the loop ends once RR has crossed LL, leaving
        ' L..RR no greater than the pivot and LL..R no smaller.
        While (LL <= RR)
            While (vArray1(LL) < X)
                ' The bound check stops the scan at R; the scan also halts on any key equal to the
                ' pivot, so equal keys get swapped and split between both sides, which keeps
                ' partitions balanced when many keys repeat.
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                ' Mirror of the left scan: stops at L so RR never leaves the range.
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            ' Skipping the swap once the indexes have crossed keeps an already partitioned pair
            ' from being exchanged back.
            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                ' The companion array receives exactly the same exchange as the keys; without it
                ' values would be detached from their keys.
                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                ' Both indexes step past the swapped pair, so two equal keys cannot be swapped
                ' back and forth forever.
                LL += 1
                RR -= 1
            End If
        End While

        ' Recursion runs only on sub-ranges of two or more entries; a range of one or none is
        ' already sorted, which ends the recursion.
        If (L < RR) Then
            QuickSortIncreasing(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Same partition scheme for ArrayLists, whose entries are compared late-bound against a Single
    ''' pivot. An entry leaving position LL passes through a Single temporary, so it is stored at RR
    ''' as a boxed Single in both lists, while the entry moved from RR to LL keeps its original
    ''' boxed type; companions must therefore convert to Single.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing(ByVal vArray1 As ArrayList, ByVal vArray2 As ArrayList, ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        ' The element at the pivot position is converted to Single here, so keys are compared at
        ' Single precision.
        Dim X As Single = vArray1(P)
        Dim Temp1 As Single
        Dim Temp2 As Single

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Same as the Single ArrayList overload, but the pivot and temporaries are Double, so keys
    ''' keep Double precision and swapped entries are written back as boxed Doubles.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_ForDoubleArray(ByVal vArray1 As ArrayList, ByVal vArray2 As ArrayList,
                                                         ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray1(P)
        Dim Temp1 As Double
        Dim Temp2 As Double

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing_ForDoubleArray(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing_ForDoubleArray(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Sorts a List(Of Double) ascending between L and R, moving a second Double list in step; it
    ''' behaves like the two-list Double overload of QuickSortIncreasing and is the base for
    ''' QuickSortDecreasing_ForDoubleList.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_ForDoubleList(ByVal vArray1 As List(Of Double), ByVal vArray2 As List(Of Double),
                                                         ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = System.Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray1(P)
        Dim Temp1 As Double
        Dim Temp2 As Double

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing_ForDoubleList(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing_ForDoubleList(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Behaves like the ArrayList overload of QuickSortIncreasing: Single pivot, Single
    ''' temporaries, and companions converted to Single when they pass through Temp2.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_ForSingleArray(ByVal vArray1 As ArrayList, ByVal vArray2 As ArrayList,
                                                         ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Single = vArray1(P)
        Dim Temp1 As Single
        Dim Temp2 As Single

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing_ForSingleArray(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing_ForSingleArray(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Typed Single lists, so no conversion happens during swaps; both lists must hold at least R +
    ''' 1 entries.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing(ByVal vArray1 As List(Of Single), ByVal vArray2 As List(Of Single),
                                          ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Single = vArray1(P)
        Dim Temp1 As Single
        Dim Temp2 As Single

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Keys in vArray1 are sorted ascending and each swap is repeated on vArray2 and vArray3, so a
    ''' row spread across the three lists stays aligned.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing(ByVal vArray1 As List(Of Double), ByVal vArray2 As List(Of Double),
                                          ByVal vArray3 As List(Of Double), ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray1(P)
        Dim Temp1 As Double
        Dim Temp2 As Double

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                ' Temp2 can be reused for the third list because it only holds a value for the
                ' duration of one exchange.
                Temp2 = vArray3(LL)
                vArray3(LL) = vArray3(RR)
                vArray3(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing(vArray1, vArray2, vArray3, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing(vArray1, vArray2, vArray3, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Two Double lists keyed on the first; same pivot-index rounding and partition steps as the
    ''' other overloads.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing(ByVal vArray1 As List(Of Double), ByVal vArray2 As List(Of Double),
                                          ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray1(P)
        Dim Temp1 As Double
        Dim Temp2 As Double

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Integer lists; keys compare exactly, so precision plays no part.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing(ByVal vArray1 As List(Of Integer), ByVal vArray2 As List(Of Integer),
                                          ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Integer = vArray1(P)
        Dim Temp1 As Integer
        Dim Temp2 As Integer

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Sorts Double keys ascending while moving SIMPLE_2D_POINT_F entries in step. Every key is
    ''' narrowed with CSng before comparing, so keys that differ only beyond Single precision
    ''' compare as equal; for example 1.0 and 1.0000000001 both become 1.0.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_Distance(ByVal vArray1 As List(Of Double), ByVal vArray2 As List(Of SIMPLE_2D_POINT_F),
                                                   ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = CSng(vArray1(P))
        Dim Temp1 As Double
        Dim Temp2 As SIMPLE_2D_POINT_F

        While (LL <= RR)
            While (CSng(vArray1(LL)) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (CSng(vArray1(RR)) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                ' The key moved into position RR has gone through CSng, so it is stored back with
                ' only Single precision; the key moved into LL keeps its full Double value.
                Temp1 = CSng(vArray1(LL))
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                ' The point is moved whole alongside its key.
                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing_Distance(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing_Distance(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Sorts elements by ElementTime through the ArrayList overload of QuickSortIncreasing. Time
    ''' and value are copied into two parallel lists, sorted together, and the original list is
    ''' cleared and refilled with freshly created DATA_T objects carrying only those two fields; any
    ''' other state of the original elements is not copied. Lists with fewer than two entries are
    ''' left untouched. The list object is changed in place; the ByRef reference itself is never
    ''' replaced.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_ArrayList(Of DATA_T As {ClimateBC.Climate.ClimateTimeSeriesElementBasic, New})(ByRef actualData As ArrayList)
        Dim anElement As DATA_T = Nothing
        Dim count As Integer
        Dim timeList As New ArrayList
        Dim valueList As New ArrayList

        If actualData.Count >= 2 Then
            For count = 0 To actualData.Count - 1
                ' Each entry must be a DATA_T; CType throws InvalidCastException otherwise.
                anElement = CType(actualData(count), DATA_T)
                timeList.Add(anElement.ElementTime)
                valueList.Add(anElement.ElementValue)
            Next

            ' Times are compared as Single, so two times equal at Single precision may end up in
            ' either order.
            QuickSortIncreasing(timeList, valueList, 0, timeList.Count - 1)

            ' Clearing happens only after copying and sorting have finished, so an exception in
            ' either leaves the original list intact.
            actualData.Clear()

            For count = 0 To timeList.Count - 1
                ' The New constraint is what allows fresh elements to be created here; values come
                ' back through CSng.
                anElement = New DATA_T
                anElement.ElementTime = CSng(timeList(count))
                anElement.ElementValue = CSng(valueList(count))
                actualData.Add(anElement)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same rebuild pattern for elements holding a time and two values, sorted through
    ''' QuickSortIncreasingDoubleList_3; lists of fewer than two entries stay unchanged, and rebuilt
    ''' elements hold only ElementTime, ElementValue1 and ElementValue2.
    ''' </summary>
    Public Shared Sub QuickSortIncreasingMAXMIN_ArrayList(Of DATA_T As {ClimateBC.Climate.ClimateTimeSeriesElement_2Data, New})(ByRef actualData As ArrayList)
        Dim anElement As DATA_T = Nothing
        Dim count As Integer
        Dim timeList As New List(Of Double)
        Dim value1List As New List(Of Double)
        Dim value2List As New List(Of Double)

        If actualData.Count >= 2 Then
            For count = 0 To actualData.Count - 1
                anElement = CType(actualData(count), DATA_T)
                timeList.Add(anElement.ElementTime)
                value1List.Add(anElement.ElementValue1)
                value2List.Add(anElement.ElementValue2)
            Next

            ' This sort compares at Single precision, so collecting into Double lists does not
            ' give Double-precision ordering.
            QuickSortIncreasingDoubleList_3(timeList, value1List, value2List, 0, timeList.Count - 1)

            actualData.Clear()

            For count = 0 To timeList.Count - 1
                anElement = New DATA_T
                anElement.ElementTime = CSng(timeList(count))
                anElement.ElementValue1 = CSng(value1List(count))
                anElement.ElementValue2 = CSng(value2List(count))
                actualData.Add(anElement)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sorts three Double lists on the first, with a Single pivot and Single comparisons. Because
    ''' the temporaries are Single, a value carried out of position LL in any of the three lists is
    ''' rounded to Single precision before being written to RR, while the value moving the other way
    ''' is copied unchanged.
    ''' </summary>
    Public Shared Sub QuickSortIncreasingDoubleList_3(ByVal vArray1 As List(Of Double), ByVal vArray2 As List(Of Double),
                                                      ByVal vArray3 As List(Of Double), ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Single = CSng(vArray1(P))
        Dim Temp1 As Single
        Dim Temp2 As Single

        While (LL <= RR)
            While (CSng(vArray1(LL)) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (CSng(vArray1(RR)) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = CSng(vArray1(LL))
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = CSng(vArray2(LL))
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                Temp2 = CSng(vArray3(LL))
                vArray3(LL) = vArray3(RR)
                vArray3(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasingDoubleList_3(vArray1, vArray2, vArray3, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasingDoubleList_3(vArray1, vArray2, vArray3, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Three ArrayLists keyed on the first; values pass through Single temporaries on each swap, so
    ''' every list must hold entries convertible to Single.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_3(ByVal vArray1 As ArrayList, ByVal vArray2 As ArrayList,
                                            ByVal vArray3 As ArrayList, ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Single = vArray1(P)
        Dim Temp1 As Single
        Dim Temp2 As Single

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                Temp2 = vArray3(LL)
                vArray3(LL) = vArray3(RR)
                vArray3(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing_3(vArray1, vArray2, vArray3, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing_3(vArray1, vArray2, vArray3, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Four ArrayLists keyed on the first; each swap repeats the exchange on the other three, with
    ''' the same Single conversion of moved entries.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_4(ByVal vArray1 As ArrayList, ByVal vArray2 As ArrayList,
                                            ByVal vArray3 As ArrayList, ByVal vArray4 As ArrayList,
                                            ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Single = vArray1(P)
        Dim Temp1 As Single
        Dim Temp2 As Single

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                Temp2 = vArray3(LL)
                vArray3(LL) = vArray3(RR)
                vArray3(RR) = Temp2

                Temp2 = vArray4(LL)
                vArray4(LL) = vArray4(RR)
                vArray4(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing_4(vArray1, vArray2, vArray3, vArray4, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing_4(vArray1, vArray2, vArray3, vArray4, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Sorts five lists keyed on the Double list vArray1, with a String list among the companions.
    ''' The guard makes the call do nothing when any list is Nothing or empty, and it is checked
    ''' again on every recursive call. Non-empty lists still need at least R + 1 entries each. The
    ''' lists are ByRef but never reassigned, so the caller's references stay the same.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_5(ByRef vArray1 As List(Of Double), ByRef vArray2 As List(Of String),
                                            ByRef vArray3 As List(Of Double), ByRef vArray4 As List(Of Double),
                                            ByRef vArray5 As List(Of Double), ByVal L As Integer, ByVal R As Integer)
        If vArray1 IsNot Nothing AndAlso vArray2 IsNot Nothing AndAlso vArray3 IsNot Nothing AndAlso
           vArray4 IsNot Nothing AndAlso vArray5 IsNot Nothing AndAlso
           vArray1.Count > 0 AndAlso vArray2.Count > 0 AndAlso vArray3.Count > 0 AndAlso
           vArray4.Count > 0 AndAlso vArray5.Count > 0 Then

            Dim LL As Integer = L
            Dim RR As Integer = R
            Dim P As Integer = Convert.ToInt32((L + R) / 2)
            Dim X As Double = vArray1(P)
            Dim Temp1 As Double
            Dim TempText As String
            Dim Temp2 As Double

            While (LL <= RR)
                While (vArray1(LL) < X)
                    If (LL >= R) Then Exit While
                    LL += 1
                End While

                While (vArray1(RR) > X)
                    If (RR <= L) Then Exit While
                    RR -= 1
                End While

                If LL <= RR Then
                    Temp1 = vArray1(LL)
                    vArray1(LL) = vArray1(RR)
                    vArray1(RR) = Temp1

                    ' The String companion needs its own temporary because the Double temporaries
                    ' cannot hold text.
                    TempText = vArray2(LL)
                    vArray2(LL) = vArray2(RR)
                    vArray2(RR) = TempText

                    Temp2 = vArray3(LL)
                    vArray3(LL) = vArray3(RR)
                    vArray3(RR) = Temp2

                    Temp2 = vArray4(LL)
                    vArray4(LL) = vArray4(RR)
                    vArray4(RR) = Temp2

                    Temp2 = vArray5(LL)
                    vArray5(LL) = vArray5(RR)
                    vArray5(RR) = Temp2

                    LL += 1
                    RR -= 1
                End If
            End While

            If (L < RR) Then
                QuickSortIncreasing_5(vArray1, vArray2, vArray3, vArray4, vArray5, L, RR)
            End If
            If (LL < R) Then
                QuickSortIncreasing_5(vArray1, vArray2, vArray3, vArray4, vArray5, LL, R)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Single key array with Integer companions; Temp2 is Integer, so companions keep their exact
    ''' values.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing(ByVal vArray1() As Single, ByVal vArray2() As Integer, ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Single = vArray1(P)
        Dim Temp1 As Single
        Dim Temp2 As Integer

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing(vArray1, vArray2, LL, R)
        End If

    End Sub

    ''' <summary>
    ''' Double keys with Integer companions; partitioning is otherwise the same.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing(ByVal vArray1() As Double, ByVal vArray2() As Integer, ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray1(P)
        Dim Temp1 As Double
        Dim Temp2 As Integer

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSortIncreasing(vArray1, vArray2, L, RR)
        End If
        If (LL < R) Then
            QuickSortIncreasing(vArray1, vArray2, LL, R)
        End If

    End Sub
#End Region

#Region " Increasing, List (X) vs list of associated (multiple) properties "
    ' This is used for 1D mesh generation, Nov 1, 2017
    Public Shared Sub QuickSort_1DModel(ByRef pVertex() As OneRegionPoint, ByVal L As Integer, ByVal R As Integer, ByVal total As Integer, ByVal blnH As Boolean)
        ' Sorts OneRegionPoint entries between L and R by X when blnH is True, or by Y otherwise.
        ' Each swap of positions LL and RR is followed by a swap of their mirror positions counted
        ' from the end of an array of length total, so entries at the back of the array move
        ' together with the front range.
        Dim LL As Integer = L
        Dim RR As Integer = R
        ' Assigning the Double quotient to an Integer rounds halves to even, like Convert.ToInt32
        ' in the other sorts.
        Dim P As Integer = (L + R) / 2
        Dim X As Double
        If blnH Then
            X = pVertex(P).X
        Else
            X = pVertex(P).Y
        End If

        Dim temp_Val As OneRegionPoint
        While LL <= RR
            If blnH Then
                While pVertex(LL).X < X
                    If LL >= R Then Exit While
                    LL += 1
                End While

                While X < pVertex(RR).X
                    If RR <= L Then Exit While
                    RR -= 1
                End While
            Else
                While pVertex(LL).Y < X
                    If LL >= R Then Exit While
                    LL += 1
                End While

                While X < pVertex(RR).Y
                    If RR <= L Then Exit While
                    RR -= 1
                End While
            End If

            If LL <= RR Then
                temp_Val = pVertex(LL)
                pVertex(LL) = pVertex(RR)
                pVertex(RR) = temp_Val

                ' Mirror indexes are total - LL - 1 and total - RR - 1; with total = 6, swapping
                ' positions 0 and 2 also swaps positions 5 and 3. When LL + RR = total - 1 the
                ' mirrored pair is the same pair, so this second exchange undoes the first.
                temp_Val = pVertex(total - LL - 1)
                pVertex(total - LL - 1) = pVertex(total - RR - 1)
                pVertex(total - RR - 1) = temp_Val

                LL += 1
                RR -= 1
            End If
        End While
        If L < RR Then QuickSort_1DModel(pVertex, L, RR, total, blnH)
        If LL < R Then QuickSort_1DModel(pVertex, LL, R, total, blnH)
    End Sub

#End Region

#End Region

#Region " General Synchronised Sort on arrays single followed by integer "

    ' This routine is not recursive.
    Public Shared Sub PartialSort(ByVal vArray1() As Single, ByVal vArray2() As Integer, ByVal K As Integer)

        ' Holds at most K pairs in ascending key order; when full, its last entry is the largest
        ' of the K smallest keys seen so far.
        Dim sortedPairList As New List(Of KeyValuePair(Of Single, Integer))

        ' Trace with keys [5, 2, 9, 1] and K = 2: 5 gives [5]; 2 gives [2, 5]; 9 is not below 5
        ' and is skipped; 1 is below 5, so 5 is dropped and 1 inserted, giving [1, 2].
        For count As Integer = 0 To vArray1.Length - 1

            ' A full list admits a new key only if it is strictly smaller than the current
            ' largest, which is removed first; a key equal to the largest is rejected.
            If sortedPairList.Count = K Then
                If (sortedPairList(K - 1).Key > vArray1(count)) Then
                    sortedPairList.RemoveAt(K - 1)
                End If
            End If

            If sortedPairList.Count < K Then
                Dim aPair As New KeyValuePair(Of Single, Integer)(vArray1(count), vArray2(count))
                ' List.BinarySearch returns the index of a match, or the bitwise complement of the
                ' insertion point when there is none.
                Dim index As Integer = sortedPairList.BinarySearch(aPair, New SingleIntegerPairComparer)

                If index < 0 Then
                    ' Xor with -1 flips every bit, the same as Not, and recovers the insertion
                    ' point: -3 becomes 2.
                    index = index Xor -1
                End If

                sortedPairList.Insert(index, aPair)

            End If

        Next

        ' Only the first K slots of both arrays are overwritten with the K smallest pairs in
        ' ascending order; slots from K onward keep their old contents, so in the trace above the
        ' key array ends as [1, 2, 9, 1]. K must be at least 1 and no larger than the array
        ' length, otherwise an index outside the list is read.
        For count As Integer = 0 To K - 1
            vArray1(count) = sortedPairList(count).Key
            vArray2(count) = sortedPairList(count).Value
        Next

    End Sub

    ''' <summary>
    ''' Double-key version of PartialSort using DoubleIntegerPairComparer; selection, strict-less
    ''' admission and the final copy into the first K slots work the same way.
    ''' </summary>
    Public Shared Sub PartialSort(ByVal vArray1() As Double, ByVal vArray2() As Integer, ByVal K As Integer)

        Dim sortedPairList As New List(Of KeyValuePair(Of Double, Integer))

        For count As Integer = 0 To vArray1.Length - 1

            If sortedPairList.Count = K Then
                If (sortedPairList(K - 1).Key > vArray1(count)) Then
                    sortedPairList.RemoveAt(K - 1)
                End If
            End If

            If sortedPairList.Count < K Then
                Dim aPair As New KeyValuePair(Of Double, Integer)(vArray1(count), vArray2(count))
                Dim index As Integer = sortedPairList.BinarySearch(aPair, New DoubleIntegerPairComparer)

                If index < 0 Then
                    index = index Xor -1
                End If

                sortedPairList.Insert(index, aPair)

            End If

        Next

        For count As Integer = 0 To K - 1
            vArray1(count) = sortedPairList(count).Key
            vArray2(count) = sortedPairList(count).Value
        Next

    End Sub

#End Region

#Region " General Synchronised Sort on a list of 1  Region Points "

    ' This routine is not recursive.
    Public Shared Sub InsertOnePointOrdered_increasing(ByVal aPoint As OneRegionPoint, ByVal pointList As List(Of OneRegionPoint))

        ' Inserts aPoint into a list kept in ascending X order without breaking the order: before
        ' the first element if smaller, between the first neighbour pair that brackets it, or at
        ' the end when it exceeds all. Example with X values [1, 3, 5]: 4 goes between 3 and 5; 0
        ' goes first; 6 is appended; 3 counts as already present and is not inserted.
        Dim insertionHappened As Boolean = False

        If pointList Is Nothing Then
            pointList = New List(Of OneRegionPoint)
        End If

        ' An empty list simply receives the point.
        If pointList.Count = 0 Then
            pointList.Add(aPoint)
            Exit Sub
        End If

        For count As Integer = 0 To pointList.Count - 1

            ' Single.Epsilon is the smallest positive Single, so for ordinary values this is an
            ' exact equality test on X; a matching X means the new point is dropped rather than
            ' added.
            If Math.Abs(aPoint.X - pointList(count).X) <= Single.Epsilon Then

                insertionHappened = True
                Exit For

            ElseIf count = 0 Then
                If (aPoint.X < pointList(count).X) Then
                    pointList.Insert(count, aPoint)
                    insertionHappened = True
                    Exit For
                End If
            Else
                ' Both bounds are checked, so the point lands only between a neighbour below and
                ' one above; if the list is not already ascending no gap may match and the point
                ' ends up appended.
                If aPoint.X < pointList(count).X And aPoint.X > pointList(count - 1).X Then

                    pointList.Insert(count, aPoint)
                    insertionHappened = True
                    Exit For

                End If
            End If

        Next

        ' Reaching here without an insertion means the point's X is above every existing X.
        If insertionHappened = False Then
            pointList.Add(aPoint)
        End If

    End Sub

    ''' <summary>
    ''' Descending counterpart: keeps a list ordered by decreasing X, inserting before the first
    ''' element if larger, between a larger and a smaller neighbour, or at the end; an equal X is
    ''' dropped in the same way.
    ''' </summary>
    Public Shared Sub InsertOnePointOrdered_decreasing(ByVal aPoint As OneRegionPoint, ByVal pointList As List(Of OneRegionPoint))

        Dim insertionHappened As Boolean = False

        If pointList Is Nothing Then
            pointList = New List(Of OneRegionPoint)
        End If

        If pointList.Count = 0 Then
            pointList.Add(aPoint)
            Exit Sub
        End If

        For count As Integer = 0 To pointList.Count - 1

            If Math.Abs(aPoint.X - pointList(count).X) <= Single.Epsilon Then

                insertionHappened = True
                Exit For

            ElseIf count = 0 Then
                If (aPoint.X > pointList(count).X) Then
                    pointList.Insert(count, aPoint)
                    insertionHappened = True
                    Exit For
                End If
            Else
                If aPoint.X > pointList(count).X And aPoint.X < pointList(count - 1).X Then

                    pointList.Insert(count, aPoint)
                    insertionHappened = True
                    Exit For

                End If
            End If

        Next

        If insertionHappened = False Then
            pointList.Add(aPoint)
        End If

    End Sub

#End Region

#Region " General Synchronised Sort on soil column profile generation "
    ''' <summary>
    ''' Sorts a Single key array in decreasing order between L and R with Integer companions; the
    ''' scans are reversed, so LL skips keys larger than the pivot and RR skips keys smaller than
    ''' it. Example: keys [1, 3, 2] end as [3, 2, 1].
    ''' </summary>
    Public Shared Sub QuickSortDecreasing(ByVal vArray1() As Single, ByVal vArray2() As Integer, ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Single = vArray1(P)
        Dim Temp1 As Single
        Dim Temp2 As Integer

        While (LL <= RR)
            While (vArray1(LL) > X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) < X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then QuickSortDecreasing(vArray1, vArray2, L, RR)
        If (LL < R) Then QuickSortDecreasing(vArray1, vArray2, LL, R)

    End Sub

    ''' <summary>
    ''' Sorts ascending, then reverses. List.Reverse acts on the whole list, so entries outside L..R
    ''' also change position; with L = 0 and R = Count - 1 the result is both lists in decreasing
    ''' key order.
    ''' </summary>
    Public Shared Sub QuickSortDecreasing_ForDoubleList(ByVal vArray1 As List(Of Double), ByVal vArray2 As List(Of Double), ByVal L As Integer, ByVal R As Integer)
        QuickSortIncreasing_ForDoubleList(vArray1, vArray2, L, R)
        vArray1.Reverse()
        vArray2.Reverse()
    End Sub

#End Region

#Region " Sorts Integers on an Integer key  "

    Public Shared Sub QuickSort(ByVal vArray() As Integer, ByVal Size As Integer)
        Dim I As Integer, J As Integer
        Dim bin_sorted As Boolean
        Dim temp_key As Integer

        For I = 0 To Size - 2

            ' INITIALIZE FLAG TO "SORTED"
            bin_sorted = 1

            For J = 1 To Size - 1 - I
                ' CHECK ORDER OF ARRAY
                If (vArray(J - 1) > vArray(J)) Then
                    'SWITCH LOCATIONS
                    temp_key = vArray(J)
                    vArray(J) = vArray(J - 1)
                    vArray(J - 1) = temp_key
                    ' SET FLAG TO "UNSORTED"
                    bin_sorted = 0
                End If
            Next J

            ' CHECK FLAG IF SUCESSFUL INTERCHANGES...
            If (bin_sorted) Then
                ' bin_sorted was set from the integer 1, which converts to True, and any swap set
                ' it to 0 (False); a pass with no swap means the prefix is sorted.
                Exit For
            End If

        Next I

    End Sub

    ''' <summary>
    ''' Sorts ascending by vArray2, the Single array, not by vArray1; each Integer in vArray1
    ''' follows its Single. Bubble passes with early exit over the first Size entries. Example:
    ''' vArray1 [7, 8] with vArray2 [2.5, 1.5] becomes [8, 7] with [1.5, 2.5].
    ''' </summary>
    Public Shared Sub QuickSort(ByVal vArray1() As Integer, ByVal vArray2() As Single, ByVal Size As Integer)
        Dim I As Integer, J As Integer, bin_sorted As Boolean
        Dim temp_key1 As Single
        Dim temp_key2 As Integer

        For I = 0 To Size - 2

            ' INITIALIZE FLAG TO "SORTED"
            bin_sorted = 1

            For J = 1 To Size - 1 - I
                ' CHECK ORDER OF ARRAY
                If (vArray2(J - 1) > vArray2(J)) Then
                    'SWITCH LOCATIONS
                    temp_key1 = vArray2(J)
                    vArray2(J) = vArray2(J - 1)
                    vArray2(J - 1) = temp_key1
                    ' temp_key2 holds the Integer from vArray1 that accompanies the swapped
                    ' Single.
                    temp_key2 = vArray1(J)

                    vArray1(J) = vArray1(J - 1)
                    vArray1(J - 1) = temp_key2
                    ' SET FLAG TO "UNSORTED"
                    bin_sorted = 0
                End If

            Next J

            ' CHECK FLAG IF SUCESSFUL INTERCHANGES...
            If (bin_sorted) Then
                Exit For
            End If

        Next I
    End Sub
#End Region

#Region " Decreasing, X vs Y XYData"
    ''' <summary>
    ''' Orders OneRegionPoint entries by decreasing X in place between L and R; points are moved
    ''' whole.
    ''' </summary>
    Public Shared Sub QuickSortDecreasing_Vertex(ByRef pVertex() As OneRegionPoint,
                                                 ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = pVertex(P).X
        Dim temp_Val As OneRegionPoint

        While LL <= RR
            While pVertex(LL).X > X
                If LL >= R Then Exit While
                LL += 1
            End While

            While X > pVertex(RR).X
                If RR <= L Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                temp_Val = pVertex(LL)
                pVertex(LL) = pVertex(RR)
                pVertex(RR) = temp_Val
                LL += 1
                RR -= 1
            End If
        End While

        If L < RR Then QuickSortDecreasing_Vertex(pVertex, L, RR)
        If LL < R Then QuickSortDecreasing_Vertex(pVertex, LL, R)
    End Sub


    ''' <summary>
    ''' Tells whether X is non-increasing over L..R. An empty list counts as sorted. A first value
    ''' smaller than the last rejects at once; otherwise every pair i &lt;= j is compared, so the
    ''' check costs quadratic time. Example: X [5, 5, 3] gives True, [5, 3, 4] gives False at the
    ''' pair (3, 4). Equal neighbours are allowed.
    ''' </summary>
    Public Shared Function IsAlreadyDecreasingSorted_Point2D(ByVal vArray As List(Of SIMPLE_2D_POINT_D),
                                                     ByVal L As Integer, ByVal R As Integer) As Boolean
        If vArray.Count <= 0 Then
            Return True
        End If
        Dim i As Integer
        Dim j As Integer
        ' L and R must lie within the list; the empty case has already returned, so these reads
        ' only happen with data present.
        Dim d1 As Double = vArray(L).X
        Dim d2 As Double = vArray(R).X

        If (d1 < d2) Then
            Return False
        End If

        For i = L To R
            d1 = vArray(i).X
            For j = i To R
                d2 = vArray(j).X
                If (d1 < d2) Then
                    Return False
                End If
            Next
        Next

        Return True

    End Function

    ''' <summary>
    ''' Increasing counterpart: True when X never decreases over L..R; [1, 1, 2] passes and [1, 3,
    ''' 2] fails.
    ''' </summary>
    Public Shared Function IsAlreadyIncreasingSorted_Point2D(ByVal vArray As List(Of SIMPLE_2D_POINT_D),
                                                     ByVal L As Integer, ByVal R As Integer) As Boolean
        If vArray.Count <= 0 Then
            Return True
        End If
        Dim i As Integer
        Dim j As Integer
        Dim d1 As Double
        Dim d2 As Double

        d1 = vArray(L).X
        d2 = vArray(R).X

        If (d1 > d2) Then
            Return False
        End If

        For i = L To R
            d1 = vArray(i).X
            For j = i To R
                d2 = vArray(j).X
                If (d1 > d2) Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Sorts SIMPLE_2D_POINT_D entries by decreasing X between L and R; an empty list returns at
    ''' once, including on recursive calls.
    ''' </summary>
    Public Shared Sub QuickSortDecreasing_Point2D(ByVal vArray As List(Of SIMPLE_2D_POINT_D),
                                                 ByVal L As Integer, ByVal R As Integer)
        If vArray.Count <= 0 Then
            Return
        End If

        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray(P).X
        Dim temp_Val As SIMPLE_2D_POINT_D

        While LL <= RR
            While vArray(LL).X > X
                If LL >= R Then Exit While
                LL += 1
            End While

            While X > vArray(RR).X
                If RR <= L Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                ' Assigning through the List indexer replaces whole entries, so the other
                ' coordinates move with X.
                temp_Val = vArray(LL)
                vArray(LL) = vArray(RR)
                vArray(RR) = temp_Val
                LL += 1
                RR -= 1
            End If
        End While

        If L < RR Then QuickSortDecreasing_Point2D(vArray, L, RR)
        If LL < R Then QuickSortDecreasing_Point2D(vArray, LL, R)
    End Sub

    ''' <summary>
    ''' Increasing-X version of QuickSortDecreasing_Point2D, with the same empty-list guard.
    ''' </summary>
    Public Shared Sub QuickSortIncreasing_Point2D(ByVal vArray As List(Of SIMPLE_2D_POINT_D),
                                                 ByVal L As Integer, ByVal R As Integer)
        If vArray.Count <= 0 Then
            Return
        End If
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray(P).X
        Dim temp_Val As SIMPLE_2D_POINT_D

        While LL <= RR
            While vArray(LL).X < X
                If LL >= R Then Exit While
                LL += 1
            End While

            While X < vArray(RR).X
                If RR <= L Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                temp_Val = vArray(LL)
                vArray(LL) = vArray(RR)
                vArray(RR) = temp_Val
                LL += 1
                RR -= 1
            End If
        End While

        If L < RR Then QuickSortIncreasing_Point2D(vArray, L, RR)
        If LL < R Then QuickSortIncreasing_Point2D(vArray, LL, R)
    End Sub

    ''' <summary>
    ''' Increasing-X sort of a point list; a Nothing list returns at once. The parameter is ByRef
    ''' but only read, so the caller's list is sorted in place.
    ''' </summary>
    Public Shared Sub QuickSortIncr_for_Point2DList(ByRef vArray1 As List(Of SIMPLE_2D_POINT_D),
                                                ByVal L As Integer, ByVal R As Integer)

        If vArray1 Is Nothing Then
            Return
        End If

        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray1(P).X
        Dim Temp As SIMPLE_2D_POINT_D
        While LL <= RR
            While vArray1(LL).X < X
                If LL >= R Then Exit While
                LL += 1
            End While

            While X < vArray1(RR).X
                If RR <= L Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp
                LL += 1
                RR -= 1
            End If
        End While

        If L < RR Then QuickSortIncr_for_Point2DList(vArray1, L, RR)
        If LL < R Then QuickSortIncr_for_Point2DList(vArray1, LL, R)
    End Sub

    ''' <summary>
    ''' Same increasing-X partitioning for OneRegionPoint lists, guarded only against Nothing.
    ''' </summary>
    Public Shared Sub QuickSortIncr_for_RegionPointList(ByRef vArray1 As List(Of OneRegionPoint),
                                                        ByVal L As Integer, ByVal R As Integer)

        If vArray1 Is Nothing Then
            Return
        End If

        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = vArray1(P).X
        Dim Temp As OneRegionPoint
        While LL <= RR
            While vArray1(LL).X < X
                If LL >= R Then Exit While
                LL += 1
            End While

            While X < vArray1(RR).X
                If RR <= L Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp
                LL += 1
                RR -= 1
            End If
        End While

        If L < RR Then QuickSortIncr_for_RegionPointList(vArray1, L, RR)
        If LL < R Then QuickSortIncr_for_RegionPointList(vArray1, LL, R)
    End Sub

    ''' <summary>
    ''' Increasing-X sort on a point array between L and R; the array is modified in place.
    ''' </summary>
    Public Shared Sub QuickSortIncr_for_Point2DpVertex(ByRef pVertex() As SIMPLE_2D_POINT_D,
                                                 ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Double = pVertex(P).X
        Dim temp_Val As SIMPLE_2D_POINT_D

        While LL <= RR
            While pVertex(LL).X < X
                If LL >= R Then Exit While
                LL += 1
            End While

            While X < pVertex(RR).X
                If RR <= L Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                temp_Val = pVertex(LL)
                pVertex(LL) = pVertex(RR)
                pVertex(RR) = temp_Val
                LL += 1
                RR -= 1
            End If
        End While

        If L < RR Then QuickSortIncr_for_Point2DpVertex(pVertex, L, RR)
        If LL < R Then QuickSortIncr_for_Point2DpVertex(pVertex, LL, R)
    End Sub

#End Region

#Region " Increasing, 3GPR"

    ''' <summary>
    ''' Sorts five Integer arrays ascending on vArray1, applying each exchange to all five so rows
    ''' stay aligned. Example: keys [2, 1] with a second array [10, 20] become [1, 2] and [20, 10].
    ''' </summary>
    Public Shared Sub QuickSort3DIncreasing(ByVal vArray1() As Integer, ByVal vArray2() As Integer,
                                            ByVal vArray3() As Integer, ByVal vArray4() As Integer,
                                            ByVal vArray5() As Integer, ByVal L As Integer, ByVal R As Integer)
        Dim LL As Integer = L
        Dim RR As Integer = R
        Dim P As Integer = Convert.ToInt32((L + R) / 2)
        Dim X As Integer = vArray1(P)
        Dim Temp1 As Integer
        Dim Temp2 As Integer
        Dim Temp3 As Integer
        Dim Temp4 As Integer
        Dim Temp5 As Integer

        While (LL <= RR)
            While (vArray1(LL) < X)
                If (LL >= R) Then Exit While
                LL += 1
            End While

            While (vArray1(RR) > X)
                If (RR <= L) Then Exit While
                RR -= 1
            End While

            If LL <= RR Then
                Temp1 = vArray1(LL)
                vArray1(LL) = vArray1(RR)
                vArray1(RR) = Temp1

                Temp2 = vArray2(LL)
                vArray2(LL) = vArray2(RR)
                vArray2(RR) = Temp2

                Temp3 = vArray3(LL)
                vArray3(LL) = vArray3(RR)
                vArray3(RR) = Temp3

                Temp4 = vArray4(LL)
                vArray4(LL) = vArray4(RR)
                vArray4(RR) = Temp4

                Temp5 = vArray5(LL)
                vArray5(LL) = vArray5(RR)
                vArray5(RR) = Temp5

                LL += 1
                RR -= 1
            End If
        End While

        If (L < RR) Then
            QuickSort3DIncreasing(vArray1, vArray2, vArray3, vArray4, vArray5, L, RR)
        End If

        If (LL < R) Then
            QuickSort3DIncreasing(vArray1, vArray2, vArray3, vArray4, vArray5, LL, R)
        End If

    End Sub

#End Region

#Region " Interpolation kriging "
    ''' <summary>
    ''' Fills a grid over the rectangle starting at (x0, y0) with width w and height h: each node
    ''' gets evenly spaced x and y, and its value is an inverse-distance-squared weighted average of
    ''' the nk known points. knownPoints rows hold x, y and value in columns 0, 1 and 2; gridPoints
    ''' receives x, y and value at third index 0, 1 and 2.
    ''' </summary>
    Public Shared Sub GetGroundSurfaceGrid(ByVal x0 As Single, ByVal y0 As Single, ByVal w As Single, ByVal h As Single,
                                           ByVal knownPoints(,) As Single, ByVal gridPoints(,,) As Single,
                                           ByVal nw As Integer, ByVal nh As Integer, ByVal nk As Integer)
        Dim Temp As Double, SumWeight As Double, I As Integer, J As Integer, K As Integer
        Dim Dis() As Single = New Single(nk - 1) {}
        Dim sx As Single, sy As Single

        ' Spacing divides by nw - 1 and nh - 1, so column nw - 1 lands on x0 + w and row nh - 1 on
        ' y0 + h.
        sx = w / (nw - 1)
        sy = h / (nh - 1)

        ' The loops run to nh and nw inclusive, so gridPoints needs upper bounds of at least nh
        ' and nw in its first two dimensions; the extra row and column lie one step beyond the
        ' rectangle.
        For I = 0 To nh
            For J = 0 To nw
                gridPoints(I, J, 0) = x0 + sx * J
                gridPoints(I, J, 1) = y0 + sy * I
            Next J
        Next I

        For I = 0 To nh
            For J = 0 To nw
                SumWeight = 0.0
                ' Each known point is weighted by 1 / d². Example: distances 1 and 2 with values
                ' 10 and 20 give weights 1 and 0.25, sum 1.25, so the node gets 10 × 1 / 1.25 + 20
                ' × 0.25 / 1.25 = 8 + 4 = 12.
                For K = 0 To nk - 1
                    Temp = (knownPoints(K, 0) - gridPoints(I, J, 0)) * (knownPoints(K, 0) - gridPoints(I, J, 0))
                    Temp = Temp + (knownPoints(K, 1) - gridPoints(I, J, 1)) * (knownPoints(K, 1) - gridPoints(I, J, 1))
                    Dis(K) = Math.Sqrt(Temp)
                    ' A distance of zero makes this floating-point division infinite rather than
                    ' throwing, so SumWeight becomes infinite for that node.
                    SumWeight = SumWeight + 1.0F / (Dis(K) * Dis(K))
                Next K
                gridPoints(I, J, 2) = 0.0

                For K = 0 To nk - 1
                    ' A node lying exactly on a known point takes that point's value and stops;
                    ' terms added before it were divided by the infinite SumWeight and were
                    ' already zero.
                    If (Dis(K) = 0.0) Then
                        gridPoints(I, J, 2) = knownPoints(K, 2)
                        Exit For
                    Else
                        gridPoints(I, J, 2) = gridPoints(I, J, 2) + CSng(knownPoints(K, 2) / (Dis(K) * Dis(K)) / SumWeight)
                    End If
                Next K

            Next J
        Next I

    End Sub
#End Region

#Region " Map vertex "
    'This function is a bubble sort. It will sort points after over lap remove
    'It can get different sort way. If X then blnX = true, if Y then blnY = true
    'or blnY=false. The default sort way is Y then X
    ' blnAscending = true Ascending, =false, descending.
    ' blnX true, sort by X. blnY is ignored; blnX false, sort by Y; blnY is ignored.
    Public Shared Function BubbleSort(ByRef pVertex() As SIMPLE_3D_POINT_D, ByVal blnAscending As Boolean,
                                      ByVal blnX As Boolean, ByVal blnY As Boolean) As Boolean

        ' Copies the array into a list, lets Geometry.Bubble_Sort_Points order it, and replaces
        ' the caller's array variable with a new array; other references to the old array keep the
        ' old order. Returns False without changes for Nothing or an empty array, True otherwise.
        BubbleSort = False
        If pVertex Is Nothing Then
            Exit Function
        End If
        If pVertex.Length = 0 Then
            Exit Function
        End If

        Dim pts As List(Of SIMPLE_3D_POINT_D) = New List(Of SIMPLE_3D_POINT_D)(pVertex)
        ' The Y flag passed on is always the opposite of blnX.
        Geometry.Bubble_Sort_Points(pts, blnAscending, blnX, Not blnX)
        pVertex = pts.ToArray()
        BubbleSort = True

    End Function

    'This function is a bubble sort. It will sort points after over lap remove
    'It can get different sort way. If X then blnX = true, if Y then blnY = true
    'or blnY=false. The default sort way is Y then X
    ' blnAscending = true Ascending, =false, descending.
    ' blnX true, sort by X. blnY is ignored; blnX false, sort by Y; blnY is ignored.
    Public Shared Function BubbleSort(ByRef pVertex() As SIMPLE_3D_POINT_F, ByVal blnAscending As Boolean,
                                      ByVal blnX As Boolean, ByVal blnY As Boolean) As Boolean

        ' Same copy, delegate and replace pattern for SIMPLE_3D_POINT_F arrays, returning False
        ' for Nothing or empty input.
        BubbleSort = False
        If pVertex Is Nothing Then
            Exit Function
        End If
        If pVertex.Length = 0 Then
            Exit Function
        End If

        Dim pts As List(Of SIMPLE_3D_POINT_F) = New List(Of SIMPLE_3D_POINT_F)(pVertex)
        Geometry.Bubble_Sort_Points(pts, blnAscending, blnX, Not blnX)
        pVertex = pts.ToArray()
        BubbleSort = True

    End Function

    'This function is a bubble sort. It will sort points after over lap remove
    'It can get different sort way. If X then blnX = true, if Y then blnY = true
    'or blnY=false. The default sort way is Y then X
    ' blnAscending = true Ascending, =false, descending.
    ' blnX true, sort by X. blnY is ignored; blnX false, sort by Y; blnY is ignored.
    Public Shared Function BubbleSort(ByRef pVertex() As SIMPLE_2D_POINT_F, ByVal blnAscending As Boolean,
                                      ByVal blnX As Boolean, ByVal blnY As Boolean) As Boolean

        ' Same copy, delegate and replace pattern for SIMPLE_2D_POINT_F arrays; the list is only
        ' created once the input is known to be non-empty.
        Dim pts As List(Of SIMPLE_2D_POINT_F)

        BubbleSort = False
        If pVertex Is Nothing Then
            Exit Function
        End If
        If pVertex.Length = 0 Then
            Exit Function
        End If

        pts = New List(Of SIMPLE_2D_POINT_F)(pVertex)
        Geometry.Bubble_Sort_Points(pts, blnAscending, blnX, Not blnX)
        pVertex = pts.ToArray()
        BubbleSort = True
    End Function

#End Region

#Region " Bubble sorts X values "
    ' Bubble sort X values from first position to where ever pass in. The
    ' sort is increasing, Y value is not used
    Public Shared Function BubbleSort(ByVal nNumValues As Integer, ByVal x_values() As Double) As Boolean

        ' Each outer pass moves the largest of entries 0..I into position I; there is no early
        ' exit, so n values always take n(n - 1) / 2 comparisons. nNumValues must not exceed the
        ' array length, and the result is always True. Example: [3, 1, 2] becomes [1, 2, 3] in the
        ' first pass.
        Dim I As Integer, J As Integer, temp As Double

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (x_values(J) > x_values(J + 1)) Then
                    temp = x_values(J)
                    x_values(J) = x_values(J + 1)
                    x_values(J + 1) = temp
                End If
            Next J
        Next I

        Return True

    End Function

    ''' <summary>
    ''' ArrayList version; entries are compared late-bound, and the one moved through temp is stored
    ''' back as a boxed Single, so Double entries lose precision when shifted right.
    ''' </summary>
    Public Shared Function BubbleSort(ByVal nNumValues As Integer, ByVal x_values As ArrayList) As Boolean

        Dim I As Integer, J As Integer, temp As Single

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (x_values(J) > x_values(J + 1)) Then
                    temp = x_values(J)
                    x_values(J) = x_values(J + 1)
                    x_values(J + 1) = temp
                End If
            Next J
        Next I

        Return True

    End Function


#End Region

#Region " Bubble sorting on X dependent on y "

#Region "ArrayList key consists of Single Values"

    ''' <summary>
    ''' Bubble sort over the first nNumValues pairs, ordered by decreasing y with each x following
    ''' its y. The strict comparison leaves equal y values in their original order. Always returns
    ''' True. Example: y [1, 3, 2] with x [a, b, c] becomes y [3, 2, 1] with x [b, c, a].
    ''' </summary>
    Public Shared Function Bubble_Sort_Descending_ForSingleArray(ByVal nNumValues As Integer,
                                                                  ByVal x_values As ArrayList,
                                                                  ByVal y_values As ArrayList) As Boolean

        ' temp1 and temp2 are Single, so ArrayList entries moved through them are stored back as
        ' boxed Singles.
        Dim I As Integer, J As Integer, temp1 As Single, temp2 As Single
        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (y_values(J) < y_values(J + 1)) Then
                    temp1 = x_values(J)
                    temp2 = y_values(J)
                    x_values(J) = x_values(J + 1)
                    y_values(J) = y_values(J + 1)
                    x_values(J + 1) = temp1
                    y_values(J + 1) = temp2
                End If
            Next J
        Next I

        Return True

    End Function

    ''' <summary>
    ''' Descending-by-y version whose temporaries are Double, so moved entries keep Double
    ''' precision.
    ''' </summary>
    Public Shared Function Bubble_Sort_Descending_ForDoubleArray(ByVal nNumValues As Integer,
                                                                 ByVal x_values As ArrayList,
                                                                 ByVal y_values As ArrayList) As Boolean

        Dim I As Integer, J As Integer, temp1 As Double, temp2 As Double

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (y_values(J) < y_values(J + 1)) Then
                    temp1 = x_values(J)
                    temp2 = y_values(J)
                    x_values(J) = x_values(J + 1)
                    y_values(J) = y_values(J + 1)
                    x_values(J + 1) = temp1
                    y_values(J + 1) = temp2
                End If
            Next J
        Next I

        Return True

    End Function

    ''' <summary>
    ''' Typed Double lists sorted by decreasing y with x carried along; equal y values keep their
    ''' original order.
    ''' </summary>
    Public Shared Function Bubble_Sort_Descending_ForDoubleList(ByVal nNumValues As Integer,
                                                                ByVal x_values As List(Of Double),
                                                                ByVal y_values As List(Of Double)) As Boolean

        Dim I As Integer, J As Integer, temp1 As Double, temp2 As Double

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (y_values(J) < y_values(J + 1)) Then
                    temp1 = x_values(J)
                    temp2 = y_values(J)
                    x_values(J) = x_values(J + 1)
                    y_values(J) = y_values(J + 1)
                    x_values(J + 1) = temp1
                    y_values(J + 1) = temp2
                End If
            Next J
        Next I

        Return True

    End Function


    ''' <summary>
    ''' Bubble sort over the first nNumValues pairs, ascending by y and, for equal y, ascending by
    ''' x. Example: (x, y) pairs (5, 1), (2, 1), (0, 0) end as (0, 0), (2, 1), (5, 1).
    ''' </summary>
    Public Shared Function Bubble_Sort_Ascending_ForSingleArray(ByVal nNumValues As Integer,
                                                                ByVal x_values As ArrayList,
                                                                ByVal y_values As ArrayList) As Boolean

        Dim I As Integer, J As Integer, temp1 As Single, temp2 As Single

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (y_values(J) > y_values(J + 1)) Then
                    temp2 = y_values(J)
                    temp1 = x_values(J)
                    y_values(J) = y_values(J + 1)
                    x_values(J) = x_values(J + 1)
                    y_values(J + 1) = temp2
                    x_values(J + 1) = temp1
                ElseIf (y_values(J) = y_values(J + 1)) AndAlso
                       (x_values(J) > x_values(J + 1)) Then
                    ' Putting the points in a consistent order.
                    ' to avoid problem with the overlap elimination
                    ' in the cross section generation.
                    temp2 = y_values(J)
                    temp1 = x_values(J)
                    y_values(J) = y_values(J + 1)
                    x_values(J) = x_values(J + 1)
                    y_values(J + 1) = temp2
                    x_values(J + 1) = temp1
                End If
            Next J
        Next I

        Return True

    End Function

    ''' <summary>
    ''' Same two-level y-then-x order for ArrayLists, with Double temporaries so Double entries keep
    ''' their precision.
    ''' </summary>
    Public Shared Function Bubble_Sort_Ascending_ForDoubleArray(ByVal nNumValues As Integer,
                                                                ByVal x_values As ArrayList,
                                                                ByVal y_values As ArrayList) As Boolean

        Dim I As Integer, J As Integer, temp1 As Double, temp2 As Double

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (y_values(J) > y_values(J + 1)) Then
                    temp2 = y_values(J)
                    temp1 = x_values(J)
                    y_values(J) = y_values(J + 1)
                    x_values(J) = x_values(J + 1)
                    y_values(J + 1) = temp2
                    x_values(J + 1) = temp1
                ElseIf (y_values(J) = y_values(J + 1)) AndAlso
                       (x_values(J) > x_values(J + 1)) Then
                    ' Putting the points in a consistent order.
                    ' to avoid problem with the overlap elimination
                    ' in the cross section generation.
                    temp2 = y_values(J)
                    temp1 = x_values(J)
                    y_values(J) = y_values(J + 1)
                    x_values(J) = x_values(J + 1)
                    y_values(J + 1) = temp2
                    x_values(J + 1) = temp1
                End If
            Next J
        Next I

        Return True

    End Function

    ''' <summary>
    ''' Typed Double lists with the same y-then-x ascending order.
    ''' </summary>
    Public Shared Function Bubble_Sort_Ascending_ForDoubleList(ByVal nNumValues As Integer,
                                                               ByVal x_values As List(Of Double),
                                                               ByVal y_values As List(Of Double)) As Boolean

        Dim I As Integer, J As Integer, temp1 As Double, temp2 As Double

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (y_values(J) > y_values(J + 1)) Then
                    temp2 = y_values(J)
                    temp1 = x_values(J)
                    y_values(J) = y_values(J + 1)
                    x_values(J) = x_values(J + 1)
                    y_values(J + 1) = temp2
                    x_values(J + 1) = temp1
                ElseIf (y_values(J) = y_values(J + 1)) AndAlso
                       (x_values(J) > x_values(J + 1)) Then
                    ' Putting the points in a consistent order.
                    ' to avoid problem with the overlap elimination
                    ' in the cross section generation.
                    temp2 = y_values(J)
                    temp1 = x_values(J)
                    y_values(J) = y_values(J + 1)
                    x_values(J) = x_values(J + 1)
                    y_values(J + 1) = temp2
                    x_values(J + 1) = temp1
                End If
            Next J
        Next I

        Return True

    End Function

    ' Bubble sort given Y values from first position to where ever pass in.
    ' The sort is decreasing.
    Public Shared Function Bubble_Sort_Descending_ForIntegerList(ByVal nNumValues As Integer,
                                                                 ByVal x_values As List(Of Integer),
                                                                 ByVal y_values As List(Of Integer)) As Boolean

        ' Integer lists sorted by decreasing y with x carried along; ties in y keep their order,
        ' and x is never used as a secondary key here. Always returns True.
        Dim I As Integer, J As Integer, temp1 As Integer, temp2 As Integer

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (y_values(J) < y_values(J + 1)) Then
                    temp1 = x_values(J)
                    temp2 = y_values(J)
                    x_values(J) = x_values(J + 1)
                    y_values(J) = y_values(J + 1)
                    x_values(J + 1) = temp1
                    y_values(J + 1) = temp2
                End If
            Next J
        Next I

        Return True

    End Function


    ' Bubble sort given Y values from first position to where ever pass in.
    ' The sort is increasing.
    Public Shared Function Bubble_Sort_Ascending_ForIntegerList(ByVal nNumValues As Integer,
                                                                ByVal x_values As List(Of Integer),
                                                                ByVal y_values As List(Of Integer)) As Boolean

        ' Integer lists sorted ascending by y, then by x for equal y, using the same adjacent
        ' swaps as the Double versions.
        Dim I As Integer, J As Integer, temp1 As Integer, temp2 As Integer

        For I = nNumValues - 1 To 0 Step -1
            For J = 0 To I - 1
                If (y_values(J) > y_values(J + 1)) Then
                    temp2 = y_values(J)
                    temp1 = x_values(J)
                    y_values(J) = y_values(J + 1)
                    x_values(J) = x_values(J + 1)
                    y_values(J + 1) = temp2
                    x_values(J + 1) = temp1
                ElseIf (y_values(J) = y_values(J + 1)) AndAlso
                       (x_values(J) > x_values(J + 1)) Then
                    ' Putting the points in a consistent order.
                    ' to avoid problem with the overlap elimination
                    ' in the cross section generation.
                    temp2 = y_values(J)
                    temp1 = x_values(J)
                    y_values(J) = y_values(J + 1)
                    x_values(J) = x_values(J + 1)
                    y_values(J + 1) = temp2
                    x_values(J + 1) = temp1
                End If
            Next J
        Next I

        Return True

    End Function

#End Region

#End Region

#Region " Removing duplicates in an ArrayList "
    ''' <summary>
    ''' Turns a duplicate element into the text used in the report built by SortAndRemoveDuplicates.
    ''' </summary>
    Public Interface IFormatter
        Function Format(ByVal obj As Object) As String
    End Interface

    ''' <summary>
    ''' Sorts the ArrayList in place with the given comparer, removes every element that compares
    ''' equal to its right-hand neighbour, and returns how many were removed. Equality is decided by
    ''' the comparer alone, never by Equals. Example: [b, a, b, b] sorts to [a, b, b, b]; two b
    ''' entries are removed, leaving [a, b], and 2 is returned.
    ''' </summary>
    Public Shared Function SortAndRemoveDuplicates(ByVal a As ArrayList,
                                    ByVal comparer As IComparer,
                                    ByVal duplicateFormatter As IFormatter,
                                    ByRef duplicateList As String) As Integer

        Dim I As Integer, duplicatesFound As Integer

        ' Check parameters.
        If (comparer Is Nothing) Then
            ' A Nothing comparer is rejected before the list is touched; a Nothing list still
            ' fails at Sort.
            Throw New ArgumentException()
        End If
        ' Sort the ArrayList.
        a.Sort(comparer)

        ' Figure out if we're creating a duplicate list.
        Dim returnDuplicateList As Boolean = ((Not (duplicateFormatter Is Nothing)) _
         AndAlso (Not (duplicateList Is Nothing)))
        ' The report is built only when a formatter is given and duplicateList is not Nothing on
        ' entry, so a caller opts in by passing an initialized string. The flag named first
        ' becomes True after the first entry is appended, so ", " is written only between entries.
        Dim first As Boolean = False
        Dim dupList As New StringBuilder()

        ' Loop through the sorted list. In general, we want to find the *last*
        ' object that doesn't match the current object we're looking at. That'll
        ' be the first duplicate. As we find duplicates, delete them.
        duplicatesFound = 0
        For I = a.Count - 2 To 0 Step -1
            If (comparer.Compare(a(I), a(I + 1)) = 0) Then
                ' Found a duplicate.
                If (returnDuplicateList) Then
                    ' Format this duplicate and store it in the list.
                    If (first) Then
                        dupList.Append(", ")
                    End If

                    ' One entry is reported per removed element, in reverse sorted order, so an
                    ' element occurring three times appears twice.
                    dupList.Append(duplicateFormatter.Format(a(I)))
                    first = True
                End If
                ' Increase the duplicate counter.
                duplicatesFound = duplicatesFound + 1
                ' Delete this object from the list while duplicates remain. Note
                ' that we have to do it this way, rather than calling Remove, because
                ' remove uses Equals rather than IComparer.Compare.
                a.RemoveAt(I)
            End If 'comparer.Compare(a(i), a(i + 1)) == 0
        Next I


        ' Store the duplicate list, if the user asked for it.
        If (returnDuplicateList) Then
            ' duplicateList is overwritten only when the report was requested; otherwise the
            ' caller's value is left as it was.
            duplicateList = dupList.ToString()
        End If

        Return duplicatesFound

    End Function
#End Region

#Region "Inverse matrix"

    ' This is the original algorithm
    Public Shared Function Inv(ByVal Mat(,) As Single, ByRef MatReturn(,) As Single, ByVal Rows As Integer) As Boolean
        ' Inverts a square matrix by Gauss-Jordan elimination using column operations: the same
        ' operations applied to a working copy and to an identity matrix turn the copy into the
        ' identity and the identity into the inverse. Rows is the upper bound, not the size, so a
        ' 3 × 3 matrix has Rows = 2. Returns True with MatReturn set on success; returns False,
        ' leaving MatReturn untouched, when a pivot stays exactly zero or any exception occurs.
        Dim i As Integer, j As Integer, k As Integer
        Dim Ratio As Single, a As Single
        Dim ExtMat(,) As Single
        Dim RMat(,) As Single

        Try
            Dim N As Integer = Rows
            ' Working on a clone keeps the caller's Mat unchanged; Clone of a value-type array
            ' copies the values themselves.
            ExtMat = Mat.Clone()
            ' ReDim with upper bounds N gives an (N + 1) × (N + 1) array, which the loop then
            ' fills as the identity.
            ReDim RMat(N, N)

            For i = 0 To N
                For j = 0 To N
                    RMat(j, i) = 0.0
                Next j
                RMat(i, i) = 1.0
            Next i

            For i = 0 To N
                ' A pivot whose magnitude is below the tolerance is repaired by adding the first
                ' later column j whose row-i entry exceeds it; because RMat receives the same
                ' addition, the final inverse is unaffected.
                If (Math.Abs(ExtMat(i, i)) < 0.0000000001) Then
                    For j = i + 1 To N
                        If Math.Abs(ExtMat(i, j)) > 0.0000000001 Then
                            For k = 0 To N
                                ExtMat(k, i) += ExtMat(k, j)
                                RMat(k, i) += RMat(k, j)
                            Next k
                            Exit For
                        End If
                    Next j
                End If
                ' Only an exactly zero pivot is rejected here; a tiny nonzero one that could not
                ' be repaired is still used.
                If ExtMat(i, i) = 0.0 Then
                    Return False
                Else
                    ' Scaling column i by the reciprocal makes the pivot 1. Example: the diagonal
                    ' matrix [[2, 0], [0, 4]] has its columns scaled by 0.5 and 0.25, and RMat
                    ' ends as [[0.5, 0], [0, 0.25]].
                    Ratio = 1.0F / ExtMat(i, i)
                End If
                For j = 0 To N
                    ExtMat(j, i) = Ratio * ExtMat(j, i)
                    RMat(j, i) = Ratio * RMat(j, i)
                Next j

                ' Subtracting a multiple of column i from every other column clears row i off the
                ' diagonal, so after all i the working copy is the identity.
                For j = 0 To N
                    If j <> i Then
                        a = ExtMat(i, j)
                        For k = 0 To N
                            ExtMat(k, j) = ExtMat(k, j) - a * ExtMat(k, i)
                            RMat(k, j) = RMat(k, j) - a * RMat(k, i)
                        Next k

                    End If

                Next j

            Next i

            MatReturn = RMat

            Return True

        Catch ex As System.Exception
            ' Any exception, for example from Rows exceeding the bounds of Mat, is shown in a
            ' modal message box with text from GlobalSettings.Language.Translate before False is
            ' returned, so the call waits on the user in that case.
            MessageBox.Show(GlobalSettings.Language.Translate("MatrixInverseErrorPleaseTryToSetDifferentKrigingParameters",
                    Nothing, Nothing, Nothing, Nothing, Nothing),
                    GlobalSettings.Language.Translate("TR_Kriging",
                    Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Double-precision version of Inv with the same column operations, tolerance, identity setup
    ''' and error handling.
    ''' </summary>
    Public Shared Function Inv(ByVal Mat(,) As Double, ByRef MatReturn(,) As Double, ByVal Rows As Integer) As Boolean
        Dim i As Integer, j As Integer, k As Integer
        Dim Ratio As Double, a As Double
        Dim ExtMat(,) As Double
        Dim RMat(,) As Double

        Try
            Dim N As Integer = Rows
            ExtMat = Mat.Clone()
            ReDim RMat(N, N)

            For i = 0 To N
                For j = 0 To N
                    RMat(j, i) = 0.0
                Next j
                RMat(i, i) = 1.0
            Next i

            For i = 0 To N
                If (Math.Abs(ExtMat(i, i)) < 0.0000000001) Then
                    For j = i + 1 To N
                        If Math.Abs(ExtMat(i, j)) > 0.0000000001 Then
                            For k = 0 To N
                                ExtMat(k, i) += ExtMat(k, j)
                                RMat(k, i) += RMat(k, j)
                            Next k
                            Exit For
                        End If
                    Next j
                End If
                If ExtMat(i, i) = 0.0 Then
                    Return False
                Else
                    Ratio = 1.0 / ExtMat(i, i)
                End If
                For j = 0 To N
                    ExtMat(j, i) = Ratio * ExtMat(j, i)
                    RMat(j, i) = Ratio * RMat(j, i)
                Next j

                For j = 0 To N
                    If j <> i Then
                        a = ExtMat(i, j)
                        For k = 0 To N
                            ExtMat(k, j) = ExtMat(k, j) - a * ExtMat(k, i)
                            RMat(k, j) = RMat(k, j) - a * RMat(k, i)
                        Next k

                    End If

                Next j

            Next i

            MatReturn = RMat

            Return True

        Catch ex As System.Exception
            MessageBox.Show(GlobalSettings.Language.Translate("MatrixInverseErrorPleaseTryToSetDifferentKrigingParameters",
                    Nothing, Nothing, Nothing, Nothing, Nothing),
                    GlobalSettings.Language.Translate("TR_Kriging",
                    Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Computes the determinant by Gaussian elimination: the product of the pivots, with the sign
    ''' flipped for each column exchange. A non-square matrix shows an error message and returns 0.
    ''' Example: [[1, 2], [3, 4]] gives pivots 1 and 4 − 3 × 2 = −2, so the result is −2.
    ''' </summary>
    Public Shared Function Det(ByVal Mat(,) As Double) As Double
        Dim Row As Integer, Col As Integer   'Temp variables along Row and Column
        Dim i As Integer, j As Integer  'Temp variables along Row and Column
        Dim k As Integer, D_value As Double = 1.000#
        Dim ecti(,) As Double, Factor As Double, m As Integer

        ' Find_R_C returns upper bounds, so m is the last index rather than the size.
        Find_R_C(Mat, Row, Col)

        If Not (Row = Col) Then
            MessageBox.Show(GlobalSettings.Language.Translate("MatrixShouldBeASquareMatrix",
                                               Nothing, Nothing, Nothing, Nothing, Nothing),
                            GlobalSettings.Language.Translate("InverseMatrix",
                                               Nothing, Nothing, Nothing, Nothing, Nothing),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Det = 0.0#

        Else
            m = Row
            ' Elimination runs on a clone so the caller's matrix is unchanged.
            ecti = Mat.Clone()
            For i = 0 To m
                ' A zero pivot is replaced by exchanging column i with the first later column
                ' whose row-i entry is nonzero; the search stops at the last column even if that
                ' entry is zero.
                If ecti(i, i) = 0 Then
                    j = i
                    While j < m And ecti(i, j) = 0
                        j += 1
                    End While

                    ' If row i has no nonzero entry from the pivot onward the determinant is zero;
                    ' the jump skips the final assignment, so the function returns its default
                    ' value 0.
                    If ecti(i, j) = 0 Then
                        D_value = 0.0#
                        GoTo L1
                    End If

                    ' The exchange covers rows i to m only; rows above i are never read again, so
                    ' their columns need not be swapped.
                    For k = i To m
                        Factor = ecti(k, j)
                        ecti(k, j) = ecti(k, i)
                        ecti(k, i) = Factor
                    Next k

                    ' Each column exchange reverses the determinant's sign.
                    D_value = -D_value
                End If

                Factor = ecti(i, i)
                D_value = D_value * Factor

                If i < m Then
                    For j = i + 1 To m
                        For k = i + 1 To m
                            ' Subtracts the scaled pivot row from each row below it; only entries
                            ' right of column i are updated because column i itself is not read
                            ' again.
                            ecti(j, k) = ecti(j, k) - ecti(j, i) * (ecti(i, k) / Factor)
                        Next
                    Next
                End If
            Next
            Det = D_value
        End If


L1:
    End Function

    ''' <summary>
    ''' LU-decomposes a in place with partial pivoting on implicitly scaled rows; n is the last
    ''' index. On return a holds both factors (the lower one with an implied unit diagonal), indx(j)
    ''' records which row was swapped into position j, and d is +1 or −1 by the parity of the row
    ''' exchanges, which times the product of the diagonal gives the determinant.
    ''' </summary>
    <Obsolete()>
    Public Shared Sub ludcmp(ByRef a(,) As Double, ByVal n As Integer, ByVal indx() As Integer, ByRef d As Double)
        Const TINY As Double = 1.0E-20
        Dim vv(n) As Double
        Dim i As Integer, imax As Integer, j As Integer, k As Integer
        Dim big As Double, dum As Double, sum_Double As Double, temp As Double

        d = 1.0
        ' vv(i) ends up as the reciprocal of each row's largest magnitude, so pivot choice
        ' compares entries relative to their own row's scale.
        For i = 0 To n
            big = 0.0
            For j = 0 To n
                temp = Math.Abs(a(i, j))
                If (temp > big) Then
                    big = temp
                End If
            Next j
            vv(i) = 1.0 / big
        Next i

        ' Column by column: entries above the diagonal become the upper factor, and entries on and
        ' below it are reduced, with the largest scaled one choosing the pivot row.
        For j = 0 To n
            For i = 0 To j - 1
                sum_Double = a(i, j)
                For k = 0 To i - 1
                    sum_Double = sum_Double - a(i, k) * a(k, j)
                Next k
                a(i, j) = sum_Double
            Next i

            big = 0.0

            For i = j To n
                sum_Double = a(i, j)
                For k = 0 To j - 1
                    sum_Double = sum_Double - a(i, k) * a(k, j)
                Next k
                a(i, j) = sum_Double
                dum = vv(i) * Math.Abs(sum_Double)
                If dum >= big Then
                    big = dum
                    imax = i
                End If
            Next i

            ' Rows are exchanged in full, and the scale factor of the row displaced to imax moves
            ' with it, keeping vv aligned with the rows.
            If j <> imax Then
                For k = 0 To n
                    dum = a(imax, k)
                    a(imax, k) = a(j, k)
                    a(j, k) = dum
                Next k
                d = -d
                vv(imax) = vv(j)
            End If

            indx(j) = imax

            ' A zero pivot is replaced by the tiny constant so the following division cannot
            ' divide by zero; the factorization then carries on for a singular matrix.
            If a(j, j) = 0.0 Then
                a(j, j) = TINY
            End If

            ' Entries below the pivot are divided by it, giving the lower factor's column; the
            ' last column has nothing below it.
            If j <> n Then
                dum = 1.0 / a(j, j)
                For i = j + 1 To n
                    a(i, j) = a(i, j) * dum
                Next i
            End If
        Next j

        vv = Nothing

    End Sub

    ''' <summary>
    ''' Solves a x = b in place using the factors and indx from ludcmp: forward substitution with
    ''' the lower factor applies the recorded row exchanges as it goes, then back substitution with
    ''' the upper factor leaves the solution in b. a and indx are only read, so one factorization
    ''' can serve several right-hand sides.
    ''' </summary>
    <Obsolete()>
    Public Shared Sub lubksb(ByVal a(,) As Double, ByVal n As Integer, ByVal indx() As Integer, ByRef b() As Double)
        Dim i As Integer, ii As Integer = 0, ip As Integer, j As Integer
        Dim sum_Double As Double

        For i = 0 To n
            ' The recorded pivot row supplies this step's value while b(i) moves into its slot,
            ' undoing the exchanges one at a time.
            ip = indx(i)
            sum_Double = b(ip)
            b(ip) = b(i)
            If ii + 1 Then
                For j = ii To i - 1
                    sum_Double = sum_Double - a(i, j) * b(j)
                Next j
            ElseIf sum_Double Then
                ii = i
            End If
            b(i) = sum_Double
        Next i

        ' Back substitution from the last row upward: each unknown subtracts the already solved
        ' ones to its right and divides by the diagonal.
        For i = n To 0 Step -1
            sum_Double = b(i)
            For j = i + 1 To n
                sum_Double = sum_Double - a(i, j) * b(j)
            Next j
            b(i) = sum_Double / a(i, i)
        Next i

    End Sub

    ' Find the dimensions of the Matrix
    Private Shared Sub Find_R_C(ByVal Mat(,) As Double, ByRef Row As Integer, ByRef Col As Integer)
        ' GetUpperBound returns the last index, so a 3 × 3 matrix yields Row = 2 and Col = 2.
        Row = Mat.GetUpperBound(0)
        Col = Mat.GetUpperBound(1)
    End Sub

#End Region

#Region "Rounder"

    ''' <summary>
    ''' Shifts the entries after theIndex one place left within the first n entries; the array keeps
    ''' its length and slot n − 1 keeps its old value, so that value appears twice. Example: [a, b,
    ''' c, d] with n = 4 and theIndex = 1 becomes [a, c, d, d]. The array reference is passed by
    ''' value but its elements are shared, so the caller sees the shift.
    ''' </summary>
    Public Shared Sub DeleteOneRowInAnArray(ByVal theArray() As Object, ByVal n As Integer, ByVal theIndex As Integer)
        For I As Integer = theIndex To n - 2
            theArray(I) = theArray(I + 1)
        Next
    End Sub

    ''' <summary>
    ''' Returns a number of the form 1, 2, 5 or 10 times a power of ten near x. The exponent is
    ''' floor(log10 x) and f = x / 10^exp lies in [1, 10). With round True, f goes to 1, 2, 5 or 10
    ''' using cut-offs 1.5, 3 and 7; otherwise the smallest of them not below f is taken. Examples:
    ''' x = 37 gives 50 either way; x = 0.23 gives 0.2 when rounding and 0.5 otherwise. Zero,
    ''' infinity and NaN return 1.
    ''' </summary>
    Public Shared Function nicenum(ByVal x As Single, Optional ByVal round As Boolean = False) As Single
        If (x = 0) OrElse (Single.IsInfinity(x)) OrElse (Single.IsNaN(x)) Then
            Return 1
        End If

        ' Math.Floor already yields a whole number, so storing it in an Integer loses nothing.
        Dim exp As Integer = Math.Floor(Math.Log10(CType(x, Double)))
        Dim f As Single = x / CType(Math.Pow(10, exp), Single)
        Dim nf As Single

        If round Then
            If f < 1.5 Then
                nf = 1
            ElseIf f < 3 Then
                nf = 2
            ElseIf f < 7 Then
                nf = 5
            Else
                nf = 10
            End If
        Else
            If f <= 1 Then
                nf = 1
            ElseIf f <= 2 Then
                nf = 2
            ElseIf f <= 5 Then
                nf = 5
            Else
                nf = 10
            End If
        End If
        Return nf * CType(Math.Pow(10, CType(exp, Double)), Single)
    End Function

    ''' <summary>
    ''' Double version of nicenum with the same cut-offs and the same return of 1 for zero, infinity
    ''' and NaN.
    ''' </summary>
    Public Shared Function nicenum(ByVal x As Double, Optional ByVal round As Boolean = False) As Double
        If (x = 0) OrElse (Double.IsInfinity(x)) OrElse (Double.IsNaN(x)) Then
            Return 1
        End If

        Dim exp As Integer = Math.Floor(Math.Log10(x))
        Dim f As Double = x / Math.Pow(10, CType(exp, Double))
        Dim nf As Double

        If round Then
            If f < 1.5 Then
                nf = 1
            ElseIf f < 3 Then
                nf = 2
            ElseIf f < 7 Then
                nf = 5
            Else
                nf = 10
            End If
        Else
            If f <= 1 Then
                nf = 1
            ElseIf f <= 2 Then
                nf = 2
            ElseIf f <= 5 Then
                nf = 5
            Else
                nf = 10
            End If
        End If
        Return nf * Math.Pow(10, CType(exp, Double))
    End Function

    ''' <summary>
    ''' Chooses axis limits and a tick spacing covering min..max with about nTicks ticks on round
    ''' values. The span is optionally passed through nicenum, divided into nTicks − 1 steps, the
    ''' step rounded with nicenum, and the limits widened to multiples of it. Example: min 3, max
    ''' 97, nTicks 5: span 94 becomes 100, step 25 becomes 20, limits 0 and 100, and no fraction
    ''' digits.
    ''' </summary>
    Public Shared Sub loose_label(ByVal min As Single, ByVal max As Single, ByVal nTicks As Integer,
                                            ByRef graphMin As Single, ByRef graphMax As Single,
                                            ByRef increment As Single, ByRef nFracDigits As Integer,
                                            Optional ByVal niceRange As Boolean = True)
        Dim range As Single
        If niceRange Then
            range = nicenum(max - min)
        Else
            range = max - min
        End If
        ' nTicks of 1 divides by zero, giving infinity or NaN, which nicenum turns into an
        ' increment of 1.
        increment = nicenum(range / (nTicks - 1), True)
        ' Floor and Ceiling push the limits outward to multiples of the increment, so min and max
        ' fall between them before the rounding below.
        graphMin = CSng(Math.Floor(min / increment)) * increment
        graphMax = CSng(Math.Ceiling(max / increment)) * increment
        ' Counts the decimals needed to show the step: a step of 0.05 gives floor(log10 0.05) =
        ' −2, so 2 digits; steps of 1 or more give 0.
        nFracDigits = Math.Max(-Math.Floor(Math.Log10(increment)), 0)
        ' Math.Round accepts 0 to 15 fraction digits and throws outside that range, so rounding is
        ' skipped for finer steps; rounding strips floating-point residue such as 0.30000001.
        If nFracDigits >= 0 And nFracDigits <= 15 Then
            graphMin = Math.Round(graphMin, nFracDigits)
        End If
        If nFracDigits >= 0 And nFracDigits <= 15 Then
            graphMax = Math.Round(graphMax, nFracDigits)
        End If
        If nFracDigits >= 0 And nFracDigits <= 15 Then
            increment = Math.Round(increment, nFracDigits)
        End If
    End Sub

    ''' <summary>
    ''' Double version of loose_label; the floor and ceiling multipliers pass through CSng before
    ''' scaling, and equal limits are separated at the end.
    ''' </summary>
    Public Shared Sub loose_label(ByVal min As Double, ByVal max As Double, ByVal nTicks As Integer,
                                            ByRef graphMin As Double, ByRef graphMax As Double,
                                            ByRef increment As Double, ByRef nFracDigits As Integer,
                                            Optional ByVal niceRange As Boolean = True)
        Dim range As Double
        If niceRange Then
            range = nicenum(max - min)
        Else
            range = max - min
        End If

        increment = nicenum(range / (nTicks - 1), True)
        ' CSng narrows the multiplier to Single; whole numbers up to 2^24 stay exact.
        graphMin = CSng(Math.Floor(min / increment)) * increment
        graphMax = CSng(Math.Ceiling(max / increment)) * increment
        nFracDigits = Math.Max(-Math.Floor(Math.Log10(increment)), 0)
        If nFracDigits >= 0 And nFracDigits <= 15 Then
            graphMin = Math.Round(graphMin, nFracDigits)
        End If

        If nFracDigits >= 0 And nFracDigits <= 15 Then
            graphMax = Math.Round(graphMax, nFracDigits)
        End If

        If nFracDigits >= 0 And nFracDigits <= 15 Then
            increment = Math.Round(increment, nFracDigits)
        End If

        ' If both limits round to the same value, graphMax is raised by 0.5 so the axis range is
        ' not empty.
        If graphMax = graphMin Then
            graphMax = graphMax + 0.5
        End If

    End Sub

#End Region

#Region "Check if duplicates present in a list "

    ' This utility is created to verify if data from the Tables displayed has any duplicate values in the
    ' the first column. If there are, then the point transfer will exit with an instruction to remove duplicate points.

    Public Shared Function DuplicatePresent(ByVal theDoubleList As List(Of Double)) As Boolean

        ' Sorts the caller's list in place, a visible side effect, so equal values become
        ' neighbours; one comparison per adjacent pair then finds any repeat. Equality is exact
        ' and NaN never equals anything. Example: [3, 1, 3] becomes [1, 3, 3] and returns True.
        ' Empty or one-element lists return False.
        theDoubleList.Sort()

        For count As Integer = 0 To theDoubleList.Count - 2
            If theDoubleList(count) = theDoubleList(count + 1) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Single version of DuplicatePresent, which also reorders the caller's list.
    ''' </summary>
    Public Shared Function DuplicatePresent(ByVal theSingleList As List(Of Single)) As Boolean
        theSingleList.Sort()

        For count As Integer = 0 To theSingleList.Count - 2
            If theSingleList(count) = theSingleList(count + 1) Then
                Return True
            End If
        Next

        Return False

    End Function

#End Region

#Region " Check the expression correctness for input "
    ''' <summary>
    ''' Checks and normalizes an expression string, writing the cleaned text back through the ByRef
    ''' parameter. It returns False for Nothing or when the counts of '(' and ')' differ; only the
    ''' counts are compared, so ')(' passes. Otherwise carriage returns, line feeds and tabs become
    ''' spaces, one leading '=' is removed, decimal separators are converted by
    ''' convertExpressionDecimalPoint, and True is returned.
    ''' </summary>
    Public Shared Function isExpressionsCorrect(ByRef inputExpression As String) As Boolean

        If Not inputExpression Is Nothing Then
            Dim testStr As String = CType(inputExpression.Clone, String)
            ' Splitting on a character yields one more piece than there are occurrences, so Length
            ' − 1 counts them: 'f((x))' gives 2 of each.
            Dim indexLedt As Integer = (testStr.Split("("c)).Length - 1
            Dim indexRight As Integer = (testStr.Split(")"c)).Length - 1
            If indexLedt <> indexRight Then
                Return False
            End If
        Else
            Return False
        End If

        ' VB: Translate some characters into a single space.
        Dim newstr As String = Nothing
        Dim i As Integer
        For i = 0 To inputExpression.Length - 1
            ' Characters are copied one at a time so only CR, LF and Tab are replaced; newstr
            ' starts as Nothing and concatenation treats it as empty.
            If inputExpression(i).Equals(ControlChars.Cr) OrElse inputExpression(i).Equals(ControlChars.Lf) OrElse inputExpression(i).Equals(ControlChars.Tab) Then
                newstr = newstr & " "
            Else
                newstr = newstr & inputExpression(i)
            End If
        Next

        ' Trim is used only for the test; the removal below works on the untrimmed text, where the
        ' first '=' follows only leading whitespace.
        If Trim(newstr).StartsWith("=") Then
            Dim pos As Integer = newstr.IndexOf("=")

            If pos = 0 Then
                newstr = newstr.Substring(pos + 1)
            Else
                ' With leading whitespace, the '=' and the one character before it are removed;
                ' that character is whitespace because the trimmed text starts with '='.
                newstr = newstr.Substring(0, pos - 1) + newstr.Substring(pos + 1)
            End If
        End If

        inputExpression = convertExpressionDecimalPoint(newstr)

        Return True
    End Function

    ''' <summary>
    ''' Rewrites numbers written with the current culture's decimal separator so they use '.'. The
    ''' input comes back unchanged when the culture already uses '.' or when no number containing
    ''' the separator is found. Example with ',' as separator: '1,5*x' becomes '1.5*x'. After at
    ''' least one match, every separator left in the result gets a space after it.
    ''' </summary>
    Public Shared Function convertExpressionDecimalPoint(ByVal inputExpression As String) As String
        Dim newExpression As String = Nothing

        Dim prefix As String
        Dim target As String
        Dim suffix As String
        Dim strArray() As String

        Dim inputStr As String = CType(inputExpression, String)

        Dim expressionFormat As String = inputStr

        If Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator.Equals(".") Then
            Return inputExpression
        End If

        ' The pattern matches an optional sign, digits, an optional exponent part, the separator,
        ' and a second signed, optionally exponent-bearing number; the separator is inserted into
        ' the pattern as it stands.
        Dim NumberRep As New Regex("-?\d+[eE]?[+-]?\d*" + Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator + "-?\d+[eE]?[+-]?\d*")

        Dim mat As Match = NumberRep.Match(expressionFormat)
        If mat.Success = True Then
            ' Each round splits the text into the part before the match, the match and the rest,
            ' appends the converted piece to newExpression and searches again in what remains.
            While mat.Success = True
                prefix = expressionFormat.Substring(0, mat.Index)
                target = expressionFormat.Substring(mat.Index, mat.Length)
                suffix = expressionFormat.Substring(mat.Length + mat.Index)
                ' Converting the separator string to Char keeps its first character.
                strArray = target.Split(CType(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator, Char))


                ' A match whose first part contains an exponent marker, or whose second part
                ' starts with '-', is treated as two items: only the first part is emitted and the
                ' search resumes at the separator.
                If UCase(strArray(0)).Contains("E") OrElse strArray(1).Chars(0).Equals("-"c) Then
                    newExpression = newExpression & prefix & strArray(0)
                    expressionFormat = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator & strArray(1) & suffix
                Else
                    ' An ordinary number has its separator replaced by '.' and scanning continues
                    ' after it.
                    newExpression = newExpression & prefix & target.Replace(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator, ".")
                    expressionFormat = suffix
                End If

                mat = NumberRep.Match(expressionFormat)
            End While
            ' Import existing text.
            newExpression = newExpression & expressionFormat

            ' Unmatched trailing text has just been appended; any separator still present, such as
            ' one between arguments, is now followed by a space, so 'a,b' becomes 'a, b'.
            Return newExpression.Replace(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator,
                                         Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator + " ")
        Else
            Return inputExpression
        End If
    End Function

    'This Function requires a item which has been checked by IsExpressionsCprrect
    ' A . followed by +- or digits is regarded as proper expression for a number.
    Public Shared Function isNumberPatternCorrect(ByVal inputExpression As String) As Boolean

        ' Returns False when the text holds a decimal separator, an optional '-', digits and then
        ' another separator, as in '1.2.3' under a '.' culture; otherwise True. Both separators
        ' are escaped, so a '.' matches only itself.
        Dim NumberDecimalRep1 As New Regex(Regex.Escape(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator) +
                                           "-?\d+" + Regex.Escape(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator))

        ' The second pattern covers numbers with an exponent between the two separators, such as
        ' '.2e5.'.
        Dim NumberDecimalRep2 As New Regex(Regex.Escape(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator) +
                                          "-?\d+[eE]?[+-]?\d+" + Regex.Escape(Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator))

        If Not NumberDecimalRep1.IsMatch(inputExpression) AndAlso Not NumberDecimalRep2.IsMatch(inputExpression) Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region

End Class

End Namespace
