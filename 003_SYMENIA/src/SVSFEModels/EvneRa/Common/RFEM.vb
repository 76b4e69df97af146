Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.Materials

Namespace SVSFEModels.EvneRa.Common
''' <summary>
''' Random finite element method (RFEM) spatial variability: the grid settings, the random field
''' of each soil property and the generation of the fields.
''' </summary>
Public Class RFEM

    ''' <summary>
    ''' Covariance function of the random field (correlation distance from SPATIAL_VARIABILITY.Distance)
    ''' dlavx2: isotropic Markov, dlsep2: separable Markov, dlspx2: Gaussian,
    ''' dlafr2: isotropic fractal, dlsfr2: separable fractal
    ''' </summary>
    Public Enum CONVARIANCE_FUNCTION_TYPE
        dlavx2
        dlsep2
        dlspx2
        dlafr2
        dlsfr2
    End Enum

    ''' <summary>
    ''' Normal fields are mean + SDeviation * z. LogNormal fields are exp(muLn + sdLn * z) when the
    ''' mean is positive.
    ''' </summary>
    Public Enum DISTRIBUTION_METHOD_RFEM
        Normal
        LogNormal
    End Enum

    <Serializable()> Public Class RandomField_Settings
        ''' <summary>
        ''' The grid counts set the size of the correlation factor that Generate_Random_Fields
        ''' builds: (nGridX * nGridY) squared values.
        ''' </summary>
        Public nGridX As Integer = 20
        Public nGridY As Integer = 20
        Public dx As Double
        Public dy As Double
        Public xMin As Double
        Public yMin As Double
        Public method As DISTRIBUTION_METHOD_RFEM = DISTRIBUTION_METHOD_RFEM.Normal
        Public ShowContour As Boolean = False
        Public currentSoilIndex As Integer = -1
        Public currentParameterIndex As Integer = -1
        Public ContourTemplateKey As Integer = 400
        Public ContourLevels As Double()
        ' minValue greater than maxValue marks values never initialised
        Public minValue As Double = Double.MaxValue
        Public maxValue As Double = Double.MinValue

        ''' <summary>
        ''' Min and max over the generated fields (Parafld) of all soils, and the contour levels between them
        ''' </summary>
        Public Sub InitializeMinMaxValues(ds As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, template As SYMENIA.View.ContourTemplate)
            ' Reset first, so a call that finds no generated values leaves min above max.
            minValue = Double.MaxValue : maxValue = Double.MinValue
            For Each aSoil As OneSoil In ds.SoilInfoList
                If aSoil.ProbStatData Is Nothing OrElse aSoil.ProbStatData.RandomFieldParameters Is Nothing Then Continue For
                For Each aRFP As RandomField_Parameters In aSoil.ProbStatData.RandomFieldParameters
                    If aRFP Is Nothing OrElse aRFP.Parafld Is Nothing Then Continue For
                    For Each v As Double In aRFP.Parafld
                        minValue = Math.Min(minValue, v) : maxValue = Math.Max(maxValue, v)
                    Next
                Next
            Next
            ' With no values, ContourLevels keeps its previous contents.
            If minValue > maxValue Then Return
            ' Equal min and max give a single level. Otherwise the step is a tenth of the range;
            ' values from 2 to 12 give step 1.
            ContourLevels = If(maxValue > minValue, SVCommon.Algorithms.LevelCalculations.GenerateLevels(minValue, maxValue, (maxValue - minValue) / 10).ToArray(), {minValue})
        End Sub
    End Class

    <Serializable()> Public Class RandomField_Parameters
        Public method As DISTRIBUTION_METHOD_RFEM = DISTRIBUTION_METHOD_RFEM.Normal
        Public mean As Double
        Public SDeviation As Double
        ''' <summary>
        ''' Filled from the shared settings by Calculate_MinXY_dxdy.
        ''' </summary>
        Public nGridX As Integer
        Public nGridY As Integer
        Public dx As Double
        Public dy As Double
        Public xMin As Double
        Public yMin As Double
        ''' <summary>
        ''' Field values indexed (x, y); generated, not serialized
        ''' </summary>
        <XmlIgnore()>
        Public Parafld(,) As Double
    End Class

    <Serializable()> Public Class UserSpecifiedField_Parameters
        Inherits RandomField_Parameters
        Public LegacySY As List(Of Double)
        Public LegacySZ As List(Of Double)
    End Class

    ''' <summary>
    ''' True when at least one soil has a random field property checked with its parameters defined
    ''' </summary>
    Public Shared Function HasValidFieldProperties(soils As List(Of OneSoil)) As Boolean
        ' Returns True at the first match. RandomFieldParameters is indexed by the same n, so it
        ' must be at least as long as the checked flags.
        If soils Is Nothing Then Return False
        For Each aSoil As OneSoil In soils
            If aSoil.ProbStatData Is Nothing OrElse aSoil.ProbStatData.blnRandomFieldPropertyChecked Is Nothing Then Continue For
            For n As Integer = 0 To aSoil.ProbStatData.blnRandomFieldPropertyChecked.Length - 1
                If aSoil.ProbStatData.blnRandomFieldPropertyChecked(n) AndAlso aSoil.ProbStatData.RandomFieldParameters(n) IsNot Nothing Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Grid origin and cell size from the bounding box of all regions, copied into every checked field
    ''' </summary>
    Public Shared Sub Calculate_MinXY_dxdy(regions As ArrayList, settings As RandomField_Settings, soils As List(Of OneSoil))
        ' Starting inverted lets an empty region list leave xMax below xMin, which the check below
        ' catches.
        Dim xMin As Double = Double.MaxValue, xMax As Double = Double.MinValue
        Dim yMin As Double = Double.MaxValue, yMax As Double = Double.MinValue
        For Each aRegion As OneRegion In regions
            For p As Integer = 0 To aRegion.GetPolygonCount() - 1
                Dim x0, x1, y0, y1 As Double
                aRegion.GetOnePolygon(p).GetBoundingBox(x0, x1, y0, y1)
                xMin = Math.Min(xMin, x0) : xMax = Math.Max(xMax, x1)
                yMin = Math.Min(yMin, y0) : yMax = Math.Max(yMax, y1)
            Next
        Next
        ' No polygons means nothing is changed, neither the settings nor the fields.
        If xMax < xMin Then Return
        settings.xMin = xMin
        settings.yMin = yMin
        ' The width is split into nGridX cells, and Math.Max keeps a zero count from dividing by
        ' zero. x from 0 to 50 with 20 cells gives dx = 2.5.
        settings.dx = (xMax - xMin) / Math.Max(1, settings.nGridX)
        settings.dy = (yMax - yMin) / Math.Max(1, settings.nGridY)
        If soils Is Nothing Then Return
        For Each aSoil As OneSoil In soils
            If aSoil.ProbStatData Is Nothing OrElse aSoil.ProbStatData.RandomFieldParameters Is Nothing Then Continue For
            For Each aRFP As RandomField_Parameters In aSoil.ProbStatData.RandomFieldParameters
                If aRFP Is Nothing Then Continue For
                ' Every non-null parameter entry gets the grid, checked or not, so each field
                ' carries its own geometry.
                aRFP.nGridX = settings.nGridX : aRFP.nGridY = settings.nGridY
                aRFP.xMin = settings.xMin : aRFP.yMin = settings.yMin
                aRFP.dx = settings.dx : aRFP.dy = settings.dy
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills Parafld of every checked field with a correlated random field (seeded) of the
    ''' field's mean and standard deviation
    ''' </summary>
    Public Shared Function Generate_Random_Fields(iSeed As Integer, soils As List(Of OneSoil), variability As Slope_DEF.SPATIAL_VARIABILITY, settings As RandomField_Settings) As Boolean
        ' Nothing is written when either grid count is below 1. n = nGridX * nGridY, so the 20 by
        ' 20 default gives n = 400 and a 400 by 400 factor.
        Dim nx As Integer = settings.nGridX, ny As Integer = settings.nGridY
        If nx < 1 OrElse ny < 1 Then Return False
        ' One factor serves every field because all fields share the grid and the correlation
        ' settings. Build it once, before the loop.
        Dim L(,) As Double = CholeskyOfCorrelation(nx, ny, settings.dx, settings.dy, variability.Distance, variability.ConvarianceFunctionType)
        If L Is Nothing Then Return False
        ' The same seed gives the same fields. Numbers are drawn in soil order, then property
        ' order, so reordering soils or properties changes which numbers each field receives.
        Dim rnd As New Random(iSeed)
        Dim n As Integer = nx * ny
        Dim generated As Boolean = False
        For Each aSoil As OneSoil In soils
            If aSoil.ProbStatData Is Nothing OrElse aSoil.ProbStatData.blnRandomFieldPropertyChecked Is Nothing Then Continue For
            For k As Integer = 0 To aSoil.ProbStatData.blnRandomFieldPropertyChecked.Length - 1
                Dim aRFP As RandomField_Parameters = aSoil.ProbStatData.RandomFieldParameters(k)
                If Not aSoil.ProbStatData.blnRandomFieldPropertyChecked(k) OrElse aRFP Is Nothing Then Continue For
                ' Each field draws its own independent normals, so different fields are not
                ' correlated with each other.
                Dim g(n - 1) As Double
                For i As Integer = 0 To n - 1
                    ' Box-Muller standard normal
                    g(i) = Math.Sqrt(-2.0 * Math.Log(1.0 - rnd.NextDouble())) * Math.Cos(2.0 * Math.PI * rnd.NextDouble())
                Next
                Dim muLn As Double = 0, sdLn As Double = 0
                ' A lognormal field needs a positive mean; otherwise it falls through to the
                ' normal formula at the else branch below.
                If aRFP.method = DISTRIBUTION_METHOD_RFEM.LogNormal AndAlso aRFP.mean > 0 Then
                    ' Matches the lognormal to the field's mean and deviation. For mean 10 and
                    ' deviation 2, sdLn = sqrt(ln 1.04) ≈ 0.198 and muLn = ln 10 − 0.0196 ≈ 2.283.
                    sdLn = Math.Sqrt(Math.Log(1.0 + (aRFP.SDeviation / aRFP.mean) ^ 2))
                    muLn = Math.Log(aRFP.mean) - sdLn * sdLn / 2.0
                End If
                ' ReDim allocates a fresh array sized (nx, ny), dropping any earlier values.
                ReDim aRFP.Parafld(nx - 1, ny - 1)
                For i As Integer = 0 To n - 1
                    Dim z As Double = 0
                    ' L is lower triangular, so only j ≤ i contributes. z is row i of L times g,
                    ' which gives cells i and j the correlation that Correlation assigns them.
                    For j As Integer = 0 To i
                        z += L(i, j) * g(j)
                    Next
                    If aRFP.method = DISTRIBUTION_METHOD_RFEM.LogNormal AndAlso aRFP.mean > 0 Then
                        ' The flat index maps to x = i Mod nx and y = i \ nx, the same mapping
                        ' CholeskyOfCorrelation uses. With nx 20, i = 45 is cell (5, 2).
                        aRFP.Parafld(i Mod nx, i \ nx) = Math.Exp(muLn + sdLn * z)
                    Else
                        aRFP.Parafld(i Mod nx, i \ nx) = aRFP.mean + aRFP.SDeviation * z
                    End If
                Next
                generated = True
            Next
        Next
        ' Returns False when no soil has a checked property with defined parameters.
        Return generated
    End Function

    Private Shared Function Correlation(tx As Double, ty As Double, theta As Double, funcType As CONVARIANCE_FUNCTION_TYPE) As Double
        ' With a non-positive distance, cells are uncorrelated: the matrix becomes the identity
        ' and the field is independent noise per cell.
        If theta <= 0 Then Return If(tx = 0 AndAlso ty = 0, 1.0, 0.0)
        ' tau is the straight-line separation. The separable cases use tx and ty on their own.
        Dim tau As Double = Math.Sqrt(tx * tx + ty * ty)
        Select Case funcType
            Case CONVARIANCE_FUNCTION_TYPE.dlsep2
                ' The product of two one-dimensional Markov terms, one per axis.
                Return Math.Exp(-2.0 * (Math.Abs(tx) + Math.Abs(ty)) / theta)
            Case CONVARIANCE_FUNCTION_TYPE.dlspx2
                Return Math.Exp(-Math.PI * (tau / theta) ^ 2)
            Case CONVARIANCE_FUNCTION_TYPE.dlafr2
                Return FractalCorrelation(tau, theta)
            Case CONVARIANCE_FUNCTION_TYPE.dlsfr2
                Return FractalCorrelation(Math.Abs(tx), theta) * FractalCorrelation(Math.Abs(ty), theta)
            Case Else
                ' Reached for dlavx2 and for any other value. Example: tau = theta / 2 gives
                ' exp(−1) ≈ 0.368.
                Return Math.Exp(-2.0 * tau / theta)
        End Select
    End Function

    ''' <summary>
    ''' Fractional Gaussian noise correlation with Hurst exponent 0.95 over a step equal to theta
    ''' </summary>
    Private Shared Function FractalCorrelation(tau As Double, delta As Double) As Double
        ' H2 is twice the Hurst exponent.
        Const H2 As Double = 1.9
        Dim r As Double = tau / delta
        ' r = 0 gives 1. r = 1 gives 0.5 * (2^1.9 − 2) ≈ 0.866.
        Return 0.5 * (Math.Abs(r + 1) ^ H2 - 2 * Math.Abs(r) ^ H2 + Math.Abs(r - 1) ^ H2)
    End Function

    ''' <summary>
    ''' Builds a row-by-row Cholesky factor of the n by n cell correlation matrix. Time grows as n
    ''' cubed and memory as n squared in the cell count.
    ''' </summary>
    Private Shared Function CholeskyOfCorrelation(nx As Integer, ny As Integer, dx As Double, dy As Double, theta As Double, funcType As CONVARIANCE_FUNCTION_TYPE) As Double(,)
        Dim n As Integer = nx * ny
        Dim L(n - 1, n - 1) As Double
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To i
                ' Separation between cells i and j in model units, from their grid columns and
                ' rows times the cell size.
                Dim s As Double = Correlation(((i Mod nx) - (j Mod nx)) * dx, ((i \ nx) - (j \ nx)) * dy, theta, funcType)
                ' Removes the part already explained by earlier columns; rows i and j are both
                ' complete up to column j − 1.
                For k As Integer = 0 To j - 1
                    s -= L(i, k) * L(j, k)
                Next
                If i = j Then
                    ' a pivot that is not positive (correlation not positive definite) gives a zero column
                    L(i, i) = If(s > 0.000000001, Math.Sqrt(s), 0.0)
                ElseIf L(j, j) > 0 Then
                    L(i, j) = s / L(j, j)
                End If
            Next
        Next
        Return L
    End Function

End Class
End Namespace
