' Keeps two time series, frost depths and thaw depths, each as a TimeSerialDataList that its
' property getter creates on first read, so counts and Add calls never meet Nothing. The Clear
' methods go to the fields directly and leave a list that was never created uncreated. ToDataList
' merges both series into one pair of parallel time and value lists for callers that need a single
' sequence.
Imports SYMENIA.SYMENIAUtilities
Namespace SVSFEModels.SVHeat
    <System.Serializable()>
    Public Class FrostDepthData
        Private _frostDepthData As TimeSerialDataList
        Private _thawDepthData As TimeSerialDataList

        ''' <summary>
        ''' Exposes the frost-depth series; the other members of this class read and write frost
        ''' data through it rather than through the field.
        ''' </summary>
        Public Property clb() As TimeSerialDataList
            Get
                If _frostDepthData Is Nothing Then
                    _frostDepthData = New TimeSerialDataList()
                End If
                Return _frostDepthData
            End Get
            Set(ByVal value As TimeSerialDataList)
                _frostDepthData = (value)
            End Set
        End Property
        Public Property ThawDepthData() As TimeSerialDataList
            Get
                If _thawDepthData Is Nothing Then
                    _thawDepthData = New TimeSerialDataList()
                End If
                Return _thawDepthData
            End Get
            Set(ByVal value As TimeSerialDataList)
                _thawDepthData = (value)
            End Set
        End Property
        Public Function GetFrostDepthDataCount() As Integer
            Return clb.Count
        End Function
        Public Function GetThawDepthDataCount() As Integer
            Return ThawDepthData.Count
        End Function

        Public Sub AddFrostDepth(ByVal time As Double, ByVal frostDepth As Double)
            clb.Add(time, frostDepth)
        End Sub

        Public Sub AddThawDepth(ByVal time As Double, ByVal thawDepth As Double)
            ThawDepthData.Add(time, thawDepth)
        End Sub

        Public Sub ClearFrostDepthData()
            If _frostDepthData IsNot Nothing Then
                _frostDepthData.Clear()
            End If
        End Sub
        Public Sub ClearThawDepthData()
            If _thawDepthData IsNot Nothing Then
                _thawDepthData.Clear()
            End If
        End Sub

        Public Function ToDataList(ByVal timeList As List(Of Double), ByVal dataList As List(Of Double)) As Boolean
            ' A Nothing argument is swapped for a local list so the fill still runs, but then only
            ' the Boolean reaches the caller.
            If timeList Is Nothing Then
                timeList = New List(Of Double)
            End If
            If dataList Is Nothing Then
                dataList = New List(Of Double)
            End If
            clb.TosDataAsList(timeList, dataList)
            Dim thawTimeList As New System.Collections.Generic.List(Of Double), thawDataList As New System.Collections.Generic.List(Of Double)
            ThawDepthData.TosDataAsList(thawTimeList, thawDataList)
            ' Thaw points are appended in reverse of the order TosDataAsList gives them: frost
            ' entries a,b and thaw entries c,d yield a,b,d,c, so the sequence runs forward through
            ' frost data and back through thaw data.
            For j As Integer = thawTimeList.Count - 1 To 0 Step -1
                timeList.Add(thawTimeList(j))
                dataList.Add(thawDataList(j))
            Next
            ' True only with at least two points overall, for example one frost point and one thaw
            ' point; a single point or none gives False.
            If timeList.Count > 1 Then Return True Else Return False
        End Function

    End Class

End Namespace
