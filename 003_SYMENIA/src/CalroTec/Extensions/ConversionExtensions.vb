Namespace CalroTec.Extensions
Public Module ConversionExtensions

    ''' <summary>
    ''' Converts degrees to radians.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToRadiansFromDegrees(num As Single) As Single
        ' The arithmetic runs in Double because Math.PI is Double, then narrows to Single. 180
        ' gives about 3.141593.
        Return num * Math.PI / 180.0
    End Function
    ''' <summary>
    ''' Converts degrees to radians.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToRadiansFromDegrees(num As Double) As Double
        Return num * Math.PI / 180.0
    End Function

    ''' <summary>
    ''' Converts radians to degrees.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToDegreesFromRadians(num As Single) As Single
        ' Example: Math.PI gives 180, and 1 gives about 57.29578.
        Return num / Math.PI * 180.0
    End Function
    ''' <summary>
    ''' Converts radians to degrees.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToDegreesFromRadians(num As Double) As Double
        Return num / Math.PI * 180.0
    End Function

    ''' <summary>
    ''' Converts an array of singles to an array of doubles
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToDoubleArray(arr As Single()) As Double()
        ' An empty array gives a zero-length result. Passing Nothing throws.
        Dim d(0 To arr.Length - 1) As Double
        For i = 0 To arr.Count - 1
            d(i) = arr(i)
        Next
        Return d
    End Function

    ''' <summary>
    ''' Converts an array of doubles to an array of singles
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function ToSingleArray(arr As Double()) As Single()
        Dim d(0 To arr.Length - 1) As Single
        For i = 0 To arr.Count - 1
            ' Values outside Single range become Infinity rather than throwing, and precision
            ' drops to about 7 digits.
            d(i) = CType(arr(i), Single)
        Next
        Return d
    End Function

End Module

''' <summary>
''' Restores the culture captured at construction. Dispose on the same thread that created it, since
''' only that thread's culture was changed.
''' </summary>
Public Class CultureRunner
    Implements IDisposable

    Private _originalCulture As Globalization.CultureInfo

    Public Sub New(culture As Globalization.CultureInfo)
        _originalCulture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = culture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = _originalCulture
    End Sub
End Class
End Namespace
