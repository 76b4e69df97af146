Namespace SYMENIAUtilities
    <Serializable()>
    Public Class SVSDEF

        Public Const WM_KEYDOWN As Integer = &H100        'Keyboard messages
        Public Const WM_KEYUP As Integer = &H101

        Public Const SMALL As Double = 1.0E-20          'Small value

        Public Const MAX_POINTS As Integer = 500 + 1      'Maximum number of points per curve
        Public Const STANDARD_POINTS As Integer = 50      'Standard number of points per curve
        Public Const MORE_POINTS As Integer = 120         'Larger number of points per curve
        Public Const MAX_ITERATIONS As Integer = 400       'Maximum number of shepherds iterations
        Public Const MAX_CURVES As Integer = 50
        Public Const MAX_SETS As Integer = 350
        Public Const STANDARD_SETS As Integer = 4
        Public Const MAX_GRAPH_OPTIONS As Integer = 15
        Public Const STATPOINTS As Integer = 1000
        Public Const MIN_SWCCPTS As Integer = 3         'Minimum number of points required for SWCC function use.
        Public Const MIN_SWCCSMALLPTS As Integer = 2
        Public Const MIN_COMPPTS As Integer = 4

        Public Const GRAPH_MIN As Double = 0.001    'Minimum graphical value for display
        Public Const GRAPH_MIN_IMPERIAL As Double = 0.020885F   'Minimum graph value for display IP 0.001 kPa


    End Class

End Namespace
