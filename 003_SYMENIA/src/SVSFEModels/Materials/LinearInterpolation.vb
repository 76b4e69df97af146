' Piecewise linear interpolation over points sorted by ascending x, holding the end values outside
' the range; linear does the two-point step for both lookup functions.
Imports System
Imports System.Collections.Generic
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
    Public Class LinearInterpolation
        ''' <summary>
        ''' Finds the first point whose KeyValue is at least x; between two points it interpolates
        ''' MaxValue and MinValue, otherwise it returns the first or last element as it stands. The
        ''' list must not be empty, since index Math.Min(0, -1) would then be read.
        ''' </summary>
        Public Shared Function LinearInterListTimeSerialData(ByVal x As Double, ByVal timeSerialData As IList(Of TimeSerialData)) As TimeSerialData
            Dim linearData As New TimeSerialData()

            If timeSerialData Is Nothing Then
                Return Nothing
            End If
            Dim i As Integer = 0
            Do While i <= timeSerialData.Count - 1
                If x <= timeSerialData(i).KeyValue Then
                    Exit Do
                End If
                i += 1
            Loop
            If i > 0 AndAlso i < timeSerialData.Count Then
                linearData.KeyValue = x
                linearData.MaxValue = linear(x, timeSerialData(i - 1).KeyValue, timeSerialData(i).KeyValue, timeSerialData(i - 1).MaxValue, timeSerialData(i).MaxValue)
                linearData.MinValue = linear(x, timeSerialData(i - 1).KeyValue, timeSerialData(i).KeyValue, timeSerialData(i - 1).MinValue, timeSerialData(i).MinValue)
            Else
                linearData = timeSerialData(Math.Min(i, timeSerialData.Count - 1))
            End If
            Return linearData
        End Function
        ''' <summary>
        ''' Returns NaN for an invalid x or empty lists. With xvalues {0,4} and yvalues {0,8}, x=2
        ''' gives 4, x=-1 gives 0 and x=9 gives 8.
        ''' </summary>
        Public Shared Function LinearFit(ByVal x As Double, ByVal xvalues As List(Of Double), ByVal yvalues As List(Of Double)) As Double
            If Not Validator.IsValidDouble(x) Then
                Return Double.NaN
            End If
            If xvalues Is Nothing OrElse xvalues.Count = 0 Then
                Return Double.NaN
            End If
            If yvalues Is Nothing OrElse yvalues.Count = 0 Then
                Return Double.NaN
            End If

            Dim i As Integer = -1

            i = 0
            Do While i <= xvalues.Count - 1
                If x <= xvalues(i) Then
                    Exit Do
                End If
                i += 1
            Loop

            ' The end checks come after the scan, so the else branch always has 0 < i and a point
            ' on each side of x.
            If x <= xvalues(0) Then
                Return yvalues(0)
            ElseIf x >= xvalues(xvalues.Count - 1) Then
                Return yvalues(yvalues.Count - 1)
            Else
                Return linear(x, xvalues(i - 1), xvalues(i), yvalues(i - 1), yvalues(i))
            End If
        End Function

        Public Shared Function linear(ByVal x As Double, ByVal x0 As Double, ByVal x1 As Double, ByVal y0 As Double, ByVal y1 As Double) As Double
            ' Two points with the same x have no slope, so their y values are averaged.
            If x1 - x0 = 0 Then
                Return (y0 + y1) / 2.0
            Else
                Return y0 + (x - x0) * (y1 - y0) / (x1 - x0)
            End If
        End Function
    End Class
End Namespace
