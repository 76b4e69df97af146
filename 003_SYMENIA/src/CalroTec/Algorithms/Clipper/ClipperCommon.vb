' Runs polygon set operations on integer-point paths through the Clipper engine. AddSubjectHelper
' loads copies of the subject paths into a fresh Clipper. SetOperationStandard feeds clip paths in
' groups, using each pass's result as the next pass's subjects, and reports progress.
' SetOperationTree does a single pass into a PolyTree. Both install ZFill before Execute so that
' vertices created at intersections get a marked Z.
Namespace CalroTec.Algorithms.Clipper

    Friend Class ClipperException
        Inherits Exception
        Public Sub New(ByVal description As String)
            MyBase.New(description)
        End Sub
    End Class

    '//------------------------------------------------------------------------------
    '// Miscellaneous functions
    '//------------------------------------------------------------------------------
    Public Class ClipperCommon

        Private _reAddMissingPoints As Boolean

        Protected Const INT_FACTOR As Double = 1000000000

        Public SubjectsAreLines As Boolean = False


        Public Sub New(reAddMissingPoints As Boolean)
            _reAddMissingPoints = reAddMissingPoints
        End Sub

        Protected ReadOnly Property ReAddMissingPoints As Boolean
            Get
                Return _reAddMissingPoints
            End Get
        End Property

        Protected Shared Sub AddSubjectHelper(clipper As Clipper, polys As List(Of List(Of IntPoint)), subjectsAreLines As Boolean)
            Dim solution As List(Of List(Of IntPoint)) = New List(Of List(Of IntPoint))()
            For Each path In polys
                ' Each path is rebuilt into a new list, so the engine's subjects are separate list
                ' objects from the caller's list, which Execute may later overwrite as the output.
                Dim newPath As List(Of IntPoint) = New List(Of IntPoint)()
                For Each ip As IntPoint In path
                    newPath.Add(New IntPoint(ip.X, ip.Y, ip.Z))
                Next
                solution.Add(newPath)
            Next
            ' Lines are added as open paths (closed = False); everything else is added as closed
            ' polygons.
            If subjectsAreLines Then
                clipper.AddPaths(solution, PolyType.ptSubject, False)
            Else
                clipper.AddPaths(solution, PolyType.ptSubject, True)
            End If
        End Sub

        ''' <summary>
        ''' The four segment endpoints are ignored. Every intersection vertex gets the bit pattern
        ''' of Double.NaN as its Z, which sets it apart from input vertices whose Z was copied
        ''' unchanged.
        ''' </summary>
        Protected Shared Sub ZFill(v1 As IntPoint, v2 As IntPoint, v3 As IntPoint, v4 As IntPoint, ByRef intersectPt As IntPoint)
            intersectPt.Z = BitConverter.DoubleToInt64Bits(Double.NaN)
        End Sub

        ''' <summary>
        ''' solution is both the subject input and the output, so it holds the running result after
        ''' each group.
        ''' </summary>
        Protected Shared Sub SetOperationStandard(ct As ClipType, solution As List(Of List(Of IntPoint)), clips As List(Of List(Of IntPoint)), subjPolyFillType As PolyFillType, clipPolyFillType As PolyFillType, ByRef progress As Integer, progressEndValue As Integer, ByRef abort As Boolean, groupSize As Integer)
            Dim startProgress = progress
            ' With no clips, one Execute runs on the subjects alone under subjPolyFillType.
            If clips.Count = 0 Then
                Dim clipper As Clipper = New Clipper(Nothing)
                AddSubjectHelper(clipper, solution, False)
                clipper.ZFillFunction = AddressOf ZFill
                clipper.Execute(ct, solution, subjPolyFillType, clipPolyFillType)
            Else
                Dim clipIndex As Integer = 0
                ' abort is checked only between groups, so solution keeps the last finished
                ' group's result.
                While clipIndex < clips.Count AndAlso Not abort
                    ' For 5 clips and groupSize 2, the groups are 0–1, 2–3 and 4. groupSize must
                    ' be positive or clipIndex never advances.
                    Dim groupEndIndex = Math.Min(clipIndex + groupSize, clips.Count)
                    Dim clipper As Clipper = New Clipper(Nothing)
                    AddSubjectHelper(clipper, solution, False)
                    For j As Integer = clipIndex To groupEndIndex - 1
                        clipper.AddPath(clips(j), PolyType.ptClip, True)
                    Next
                    clipper.ZFillFunction = AddressOf ZFill
                    clipper.Execute(ct, solution, subjPolyFillType, clipPolyFillType)
                    clipIndex = groupEndIndex
                    ' Multiplication comes before integer division. With start 10, end 50 and 5
                    ' clips, after clipIndex 2: 10 + 40*2\5 = 26.
                    progress = startProgress + (progressEndValue - startProgress) * clipIndex \ clips.Count
                End While
            End If
            ' Set to the end value even when the loop stopped early on abort.
            progress = progressEndValue
        End Sub

        ''' <summary>
        ''' Adds all clips in one pass and returns the nesting as a PolyTree. Subjects are added
        ''' directly, without copying.
        ''' </summary>
        Protected Shared Function SetOperationTree(ct As ClipType, subjects As List(Of List(Of IntPoint)), clips As List(Of List(Of IntPoint)), subjPolyFillType As PolyFillType, clipPolyFillType As PolyFillType, subjectsAreLines As Boolean) As PolyTree
            Dim clipper As Clipper = New Clipper(Nothing)
            If subjectsAreLines Then
                clipper.AddPaths(subjects, PolyType.ptSubject, False)
            Else
                clipper.AddPaths(subjects, PolyType.ptSubject, True)
            End If
            clipper.AddPaths(clips, PolyType.ptClip, True)
            Dim solution As PolyTree = New PolyTree()
            clipper.ZFillFunction = AddressOf ZFill
            clipper.Execute(ct, solution, subjPolyFillType, clipPolyFillType)
            Return solution
        End Function
    End Class
End Namespace
