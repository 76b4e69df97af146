' Holds the parameters of the shear-strength models of MaterialStrength as one flat, cloneable
' Shear_Strength class with nested reference-type groups, plus one serializable structure per
' strength model. Most structures seed their defaults through a constructor that takes an unused
' id, and several also take a unit type that picks between METRIC values and values for any other
' unit type. Shear_Strength is copied through Clone, which deep-clones each non-null nested group,
' and is zeroed through ResetToDefaults, which keeps the nested objects but clears their fields.
' Structures with vertex arrays offer CacheInterpolation, which checks the vertex count against
' the array, copies the points into coordinate lists and builds SplineInterpolation objects in
' XmlIgnore fields. Because those fields are not written by XmlSerializer, they come back Nothing
' after deserialization until CacheInterpolation runs again.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.EvneRa
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Extensions

Namespace SVSFEModels.EvneRa.Common
    Partial Public Class MaterialStrength
#Region "Enum"
#End Region
#Region "Structure"
#Region "Shear_Strength"
        ''' <summary>
        ''' Flat parameter set that carries the fields of every strength model side by side, with
        ''' nested groups for the Hoek-Brown, SHANSEP, anisotropic, curved Mohr-Coulomb and ALM
        ''' parameters. Being a class, it is shared by reference, so callers that need an
        ''' independent copy go through Clone.
        ''' </summary>
        <Serializable>
        Public Class Shear_Strength
            ''' <summary>
            ''' Only c, Phai, Suction_aev, Suction_r, CurvedMC, Alm12 and Alm34 are written by
            ''' XmlSerializer. Every field marked XmlIgnore, this one included, reads back as 0 or
            ''' Nothing after an XML round trip.
            ''' </summary>
            <XmlIgnore> Public Taof As Double
            ''' <summary>
            ''' Serialized: unlike most scalar fields here, c has no XmlIgnore, so its value
            ''' survives an XML round trip.
            ''' </summary>
            Public c As Double
            Public Phai As Double
            <XmlIgnore> Public PhaiB As Double
            <XmlIgnore> Public cBL As Double
            <XmlIgnore> Public Phi1 As Double
            <XmlIgnore> Public Phi2 As Double
            <XmlIgnore> Public SigmaN As Double
            <XmlIgnore> Public Cu As Double
            <XmlIgnore> Public cuTop As Double
            <XmlIgnore> Public RatioChange As Double
            <XmlIgnore> Public cuMax As Double
            <XmlIgnore> Public RatioVerticalStress As Double
            <XmlIgnore> Public VSR_Cmin As Double
            <XmlIgnore> Public H As Double
            <XmlIgnore> Public VWCS As Double
            <XmlIgnore> Public k As Double
            <XmlIgnore> Public VWCR As Double
            <XmlIgnore> Public Vilar_a As Double
            <XmlIgnore> Public Vilar_b As Double
            <XmlIgnore> Public PC1_a As Double
            <XmlIgnore> Public PC1_b As Double
            <XmlIgnore> Public PC2_a As Double
            <XmlIgnore> Public PC2_b As Double
            <XmlIgnore> Public PC2_d As Double
            <XmlIgnore> Public JCS As Double
            <XmlIgnore> Public JRC As Double
            <XmlIgnore> Public phir As Double
            ''' <summary>
            ''' Serialized together with Suction_r, so both suction values survive an XML round
            ''' trip, while the other unsaturated parameters such as VWCS, k and the Vilar and
            ''' power-curve coefficients do not.
            ''' </summary>
            Public Suction_aev As Double
            Public Suction_r As Double
            ''' <summary>
            ''' The HoekBrown, Shansep and Aniso groups are XmlIgnore, so after deserialization they
            ''' are Nothing, and code that reads their fields must check for Nothing first.
            ''' </summary>
            <XmlIgnore> Public HoekBrown As ShearStrength_HoekBrown
            <XmlIgnore> Public Shansep As ShearStrength_Shansep
            <XmlIgnore> Public Aniso As ShearStrength_Aniso
            ''' <summary>
            ''' CurvedMC, Alm12 and Alm34 are serialized as nested elements, and each stays Nothing
            ''' unless the caller assigns an instance; nothing in this class creates one.
            ''' </summary>
            Public CurvedMC As ShearStrength_CurvedMC
            Public Alm12 As ShearStrength_ALM12
            Public Alm34 As ShearStrength_ALM34

            ''' <summary>
            ''' Public parameterless constructor, which XmlSerializer needs in order to create
            ''' instances. It leaves all Doubles at 0 and all six nested groups Nothing.
            ''' </summary>
            Sub New()
            End Sub

            ''' <summary>
            ''' Returns a copy whose scalar fields are copied by value and whose non-null nested
            ''' groups are replaced by the results of CloneExtensions.DeepClone, so later edits to
            ''' those groups through the clone do not reach the original's objects.
            ''' </summary>
            Public Function Clone() As Shear_Strength
                ' MemberwiseClone copies every Double by value but copies the six nested
                ' references as they are, so right after this line the clone and the original
                ' point at the same group objects.
                Dim cloned As Shear_Strength = DirectCast(Me.MemberwiseClone(), Shear_Strength)

                ' A null group is skipped and stays Nothing in the clone. A non-null one is
                ' rebuilt from Me rather than from cloned, though both hold the same reference at
                ' this point. A group added to this class must get a matching block here, or it
                ' will stay shared between copies.
                If cloned.Alm12 IsNot Nothing Then
                    cloned.Alm12 = CloneExtensions.DeepClone(Me.Alm12, False)
                End If
                If cloned.Alm34 IsNot Nothing Then
                    cloned.Alm34 = CloneExtensions.DeepClone(Me.Alm34, False)
                End If
                If cloned.HoekBrown IsNot Nothing Then
                    cloned.HoekBrown = CloneExtensions.DeepClone(Me.HoekBrown, False)
                End If
                If cloned.Shansep IsNot Nothing Then
                    cloned.Shansep = CloneExtensions.DeepClone(Me.Shansep, False)
                End If
                If cloned.Aniso IsNot Nothing Then
                    cloned.Aniso = CloneExtensions.DeepClone(Me.Aniso, False)
                End If
                If cloned.CurvedMC IsNot Nothing Then
                    cloned.CurvedMC = CloneExtensions.DeepClone(Me.CurvedMC, False)
                End If
                ' At this point the clone holds its own scalar values and a DeepClone result for
                ' each of Alm12, Alm34, HoekBrown, Shansep, Aniso and CurvedMC that was set.
                Return cloned
            End Function


            ''' <summary>
            ''' Sets every Double field of this class to 0, then zeroes every field of each nested
            ''' group that exists. Nested objects are kept and changed in place rather than
            ''' replaced, and a group that is Nothing stays Nothing; this method never creates one.
            ''' A field added to this class or to a nested group is not cleared unless it is also
            ''' listed here.
            ''' </summary>
            Sub ResetToDefaults()
                Taof = 0
                c = 0
                Phai = 0        'MOHR_COULOMB_STRENGTH
                PhaiB = 0        'Power_Curve_1/ Power_Curve_2/Unsaturated Phib
                cBL = 0            'Bi_Linear
                Phi1 = 0            'Bi_Linear
                Phi2 = 0            'Bi_Linear
                SigmaN = 0
                Cu = 0
                cuTop = 0        'Depth_Dependent
                RatioChange = 0            'Depth_Dependent
                cuMax = 0            'Depth_Dependent
                RatioVerticalStress = 0    'Vertical_Stress_Ratio
                VSR_Cmin = 0
                H = 0
                VWCS = 0 'Vanapalli
                k = 0 'Vanapalli
                VWCR = 0            'Vanapalli

                Vilar_a = 0
                Vilar_b = 0

                PC1_a = 0
                PC1_b = 0
                PC2_a = 0
                PC2_b = 0
                PC2_d = 0
                JCS = 0
                JRC = 0
                phir = 0
                Suction_aev = 0
                Suction_r = 0

                ' The nested groups are reset one at a time behind their own null checks, because
                ' any of them may be absent, for example HoekBrown, Shansep and Aniso after an XML
                ' load.
                If HoekBrown IsNot Nothing Then
                    HoekBrown.UCSIntact = 0
                    HoekBrown.mb = 0
                    HoekBrown.s = 0
                    HoekBrown.a = 0        'Hoek_Brown_Generalized
                    HoekBrown.mi = 0
                    HoekBrown.GSI = 0
                End If


                If Shansep IsNot Nothing Then
                    Shansep.SHANSEP_Cmin = 0
                    Shansep.SHANSEP_m = 0
                    Shansep.SHANSEP_k = 0
                    Shansep.SHANSEP_OCR = 0
                    Shansep.SHANSEP_PrePressure = 0
                End If

                If Aniso IsNot Nothing Then
                    Aniso.ch = 0        'ANISOTROPIC_STRENGTH
                    Aniso.Phih = 0        'ANISOTROPIC_STRENGTH
                    Aniso.cv = 0        'ANISOTROPIC_STRENGTH
                    Aniso.Phiv = 0        'ANISOTROPIC_STRENGTH
                    Aniso.Theta = 0 'Anisotropic_Linear_Model1
                End If

                If CurvedMC IsNot Nothing Then
                    CurvedMC.Phi_Min = 0
                    CurvedMC.Tao_t = 0
                    CurvedMC.NetStress_t = 0
                    CurvedMC.Suction_u = 0
                    CurvedMC.cohesion_max = 0
                    CurvedMC.rate_suction = 0
                End If


                ' Alm12 carries the fields for two models at once (ALM1_ and ALM2_ prefixes), and
                ' all twelve are cleared together.
                If Alm12 IsNot Nothing Then
                    Alm12.ALM1_c1 = 0 'Anisotropic_Linear_Model1
                    Alm12.ALM1_c2 = 0 'Anisotropic_Linear_Model1
                    Alm12.ALM1_A = 0
                    Alm12.ALM1_B = 0
                    Alm12.ALM1_Phi1 = 0 'Anisotropic_Linear_Model1
                    Alm12.ALM1_Phi2 = 0 'Anisotropic_Linear_Model1
                    Alm12.ALM1_Angle = 0
                    Alm12.ALM2_A1 = 0
                    Alm12.ALM2_A2 = 0
                    Alm12.ALM2_B1 = 0
                    Alm12.ALM2_B2 = 0
                    Alm12.ALM2_Angle = 0
                End If

                If Alm34 IsNot Nothing Then
                    Alm34.ALM3_A1 = 0
                    Alm34.ALM3_A2 = 0
                    Alm34.ALM3_B1 = 0
                    Alm34.ALM3_B2 = 0
                    Alm34.ALM3_Angle = 0
                    Alm34.ALM3_C1 = 0
                    Alm34.ALM3_C2 = 0
                    Alm34.ALM3_C3 = 0
                    Alm34.ALM3_D = 0
                    Alm34.ALM3_lamda = 0
                    Alm34.ALM4_Angle = 0
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Reference-type group for the curved Mohr-Coulomb fields of Shear_Strength. It has no
        ''' constructor of its own, so a new instance starts with every field at 0, unlike the
        ''' defaults that the Curved_Mohr_Coulomb structure applies.
        ''' </summary>
        <Serializable>
        Public Class ShearStrength_CurvedMC
            Public Phi_Min As Double
            Public Tao_t As Double
            Public NetStress_t As Double
            Public Suction_u As Double
            Public cohesion_max As Double
            Public rate_suction As Double
        End Class
        ''' <summary>
        ''' Groups the ALM1_ and ALM2_ fields of Shear_Strength in one serializable object. Every
        ''' field starts at 0 because no constructor sets them.
        ''' </summary>
        <Serializable>
        Public Class ShearStrength_ALM12
            Public ALM1_c1 As Double
            Public ALM1_c2 As Double
            Public ALM1_A As Double
            Public ALM1_B As Double
            Public ALM1_Phi1 As Double
            Public ALM1_Phi2 As Double
            Public ALM1_Angle As Double
            Public ALM2_A1 As Double
            Public ALM2_A2 As Double
            Public ALM2_B1 As Double
            Public ALM2_B2 As Double
            Public ALM2_Angle As Double
        End Class
        ''' <summary>
        ''' Groups the ALM3_ fields and ALM4_Angle in one serializable object. Every field starts at
        ''' 0.
        ''' </summary>
        <Serializable>
        Public Class ShearStrength_ALM34
            Public ALM3_A1 As Double
            Public ALM3_A2 As Double
            Public ALM3_B1 As Double
            Public ALM3_B2 As Double
            Public ALM3_Angle As Double
            Public ALM3_C1 As Double
            Public ALM3_C2 As Double
            Public ALM3_C3 As Double
            Public ALM3_D As Double
            Public ALM3_lamda As Double
            Public ALM4_Angle As Double
        End Class
        ''' <summary>
        ''' Hoek-Brown group of Shear_Strength. It is created only by callers, and because it is
        ''' XmlIgnore at its use site it is not persisted through Shear_Strength.
        ''' </summary>
        <Serializable>
        Public Class ShearStrength_HoekBrown
            Public UCSIntact As Double
            Public mb As Double
            Public s As Double
            Public a As Double
            Public mi As Double
            Public GSI As Double
        End Class
        ''' <summary>
        ''' SHANSEP group of Shear_Strength. All five fields start at 0, and ResetToDefaults clears
        ''' them all.
        ''' </summary>
        <Serializable>
        Public Class ShearStrength_Shansep
            Public SHANSEP_Cmin As Double
            Public SHANSEP_m As Double
            Public SHANSEP_k As Double
            Public SHANSEP_OCR As Double
            Public SHANSEP_PrePressure As Double
        End Class
        ''' <summary>
        ''' Anisotropic group of Shear_Strength, holding separate horizontal and vertical c and Phi
        ''' values plus Theta. All fields start at 0.
        ''' </summary>
        <Serializable>
        Public Class ShearStrength_Aniso
            Public ch As Double
            Public Phih As Double
            Public cv As Double
            Public Phiv As Double
            Public Theta As Double
        End Class
#End Region


        ''' <summary>
        ''' Linear Mohr-Coulomb Failure Criteria
        ''' <para/> This structure is used for SVTime in SvSOLID
        ''' </summary>
        <Serializable>
        Public Structure Mohr_Coulomb_Strength
            ''' <summary>
            ''' Cohesion (N/length ^2)
            ''' </summary>
            Public c As Double
            ''' <summary>
            ''' Friction angle (degree)
            ''' </summary>
            Public Phai As Double
            ''' <summary>
            ''' False by default. When this constructor is used, cT and PhaiT start equal to c and
            ''' Phai, so they hold the same pair until something changes one side.
            ''' </summary>
            Public blnApplyRapidDD As Boolean
            Public cT As Double
            Public PhaiT As Double

            ''' <summary>
            ''' id is never read; it only lets callers run this defaults constructor, because a
            ''' Visual Basic structure cannot declare a parameterless one. A variable declared
            ''' without New gets c = 0 and Phai = 0 instead of 1 and 35.
            ''' </summary>
            Sub New(ByVal id As Integer)
                c = 1.0
                Phai = 35.0
                blnApplyRapidDD = False
                cT = 1.0
                PhaiT = 35.0 'ParameterView is Prepoluted in RapidDD
            End Sub

        End Structure

        <Serializable>
        Public Structure Bilinear_Strength
            ''' <summary>
            ''' Bilinear parameter set: c with two friction angles Phi1 and Phi2 and the normal
            ''' stress SigmaN that separates them.
            ''' </summary>
            Public c As Double
            Public Phi1 As Double
            Public Phi2 As Double
            Public SigmaN As Double

            ''' <summary>
            ''' Defaults: c = 1, Phi1 = 35, Phi2 = 20, SigmaN = 100. The id argument is unused.
            ''' </summary>
            Sub New(ByVal id As Integer)
                c = 1.0
                Phi1 = 35.0
                Phi2 = 20.0
                SigmaN = 100.0
            End Sub
        End Structure

        ''' <summary>
        ''' Anisotropic parameters with separate horizontal (ch, Phih) and vertical (cv, Phiv) pairs
        ''' plus an angle theta.
        ''' </summary>
        <Serializable>
        Public Structure Anisotropic_Strength
            Public ch As Double
            Public Phih As Double
            Public cv As Double
            Public Phiv As Double
            Public theta As Double

            ''' <summary>
            ''' Starts with equal horizontal and vertical values (3 and 20), so until theta or one
            ''' pair is changed the two directions give the same parameters.
            ''' </summary>
            Sub New(ByVal id As Integer)
                ch = 3.0
                Phih = 20.0
                cv = 3.0
                Phiv = 20.0
                theta = 0.0 'ParameterView is Prepoluted in RapidDD
            End Sub
        End Structure

        ''' <summary>
        ''' Unsaturated strength with a cohesion, friction angle Phi and PhiB.
        ''' </summary>
        <Serializable>
        Public Structure Unsaturated_Strength_Phib
            Public c As Double
            Public Phi As Double
            Public PhiB As Double

            ''' <summary>
            ''' Only c depends on unitType. Phi = 35 and PhiB = 10 are the same for every unit type.
            ''' </summary>
            Sub New(ByVal id As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE)
                ' Any unit type other than METRIC takes the Else branch. The F suffix makes 417.7F
                ' a Single literal that is widened to Double on assignment.
                If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    c = 20.0
                Else
                    c = 417.7F
                End If
                Phi = 35.0
                PhiB = 10.0
            End Sub
        End Structure

        ''' <summary>
        ''' Nonlinear unsaturated model. blnApplyMaxTotalCohesion switches MaxTotalCohesion on or
        ''' off as a separate flag.
        ''' </summary>
        <Serializable>
        Public Structure Unsaturated_Strength_NonLinear
            Public c As Double
            Public Phi As Double
            Public k As Double
            Public VWCS As Double
            Public a As Double
            Public b As Double
            Public blnApplyMaxTotalCohesion As Boolean
            Public MaxTotalCohesion As Double

            ''' <summary>
            ''' Sets only c, Phi and k. VWCS, a, b and MaxTotalCohesion stay 0 and
            ''' blnApplyMaxTotalCohesion stays False, so the cohesion cap starts switched off.
            ''' </summary>
            Sub New(ByVal id As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE)
                If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    c = 20.0
                Else
                    c = 417.7F
                End If
                Phi = 35.0
                k = 0.0
            End Sub
        End Structure

        ''' <summary>
        ''' Unsaturated model driven by VWCS and VWCR, with the same optional MaxTotalCohesion cap
        ''' as the other unsaturated structures.
        ''' </summary>
        <Serializable>
        Public Structure Unsaturated_Strength_Vanapalli
            Public c As Double
            Public Phi As Double
            Public VWCS As Double
            Public VWCR As Double
            Public blnApplyMaxTotalCohesion As Boolean
            Public MaxTotalCohesion As Double


            ''' <summary>
            ''' VWCS and MaxTotalCohesion are not assigned, so they start at 0 with the cap flag
            ''' False. VWCR is set to 0 explicitly.
            ''' </summary>
            Sub New(ByVal id As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE)
                If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    c = 20.0
                Else
                    c = 417.7F
                End If
                Phi = 35.0    'For Unsaturated tab
                VWCR = 0.0
            End Sub
        End Structure

        ''' <summary>
        ''' Unsaturated model with coefficients a and b and an optional total-cohesion cap.
        ''' </summary>
        <Serializable>
        Public Structure Unsaturated_Strength_Vilar
            Public c As Double
            Public Phi As Double
            Public a As Double
            Public b As Double
            Public blnApplyMaxTotalCohesion As Boolean
            Public MaxTotalCohesion As Double

            ''' <summary>
            ''' Unlike the Vanapalli and nonlinear structures, this one seeds MaxTotalCohesion for
            ''' both unit branches, though blnApplyMaxTotalCohesion still stays False. a and b stay
            ''' 0.
            ''' </summary>
            Sub New(ByVal id As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE)
                If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    c = 20.0
                    MaxTotalCohesion = 21.0
                Else
                    c = 417.7F
                    MaxTotalCohesion = 450.0
                End If
                Phi = 35.0
            End Sub
        End Structure


        ''' <summary>
        ''' Unsaturated model using aev and resSuc, with an optional total-cohesion cap.
        ''' </summary>
        <Serializable>
        Public Structure Unsaturated_Strength_Khalili
            Public c As Double
            Public Phi As Double
            Public aev As Double
            Public resSuc As Double
            Public blnApplyMaxTotalCohesion As Boolean
            Public MaxTotalCohesion As Double

            ''' <summary>
            ''' c, aev, resSuc and MaxTotalCohesion all depend on unitType, and each branch assigns
            ''' all four. Phi = 35 is common to both.
            ''' </summary>
            Sub New(ByVal id As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE)
                If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    c = 20.0
                    aev = 10.0
                    resSuc = 1000.0
                    MaxTotalCohesion = 32.0
                Else
                    c = 417.7F
                    aev = 208.85F
                    MaxTotalCohesion = 450.0
                    resSuc = 20885.0
                End If
                Phi = 35.0
            End Sub
        End Structure

        ''' <summary>
        ''' Same aev and resSuc inputs as the Khalili structure but without a cohesion cap.
        ''' </summary>
        <Serializable>
        Public Structure Unsaturated_Strength_Bao
            Public c As Double
            Public Phi As Double
            Public aev As Double
            Public resSuc As Double

            ''' <summary>
            ''' In the non-METRIC branch aev is written as a Double literal here, while the Khalili
            ''' constructor uses a Single literal with the same digits.
            ''' </summary>
            Sub New(ByVal id As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE)
                If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    c = 20.0
                    aev = 10.0
                    resSuc = 1000.0
                Else
                    c = 417.7F
                    aev = 208.85
                    resSuc = 20885.0
                End If
                Phi = 35.0
            End Sub
        End Structure

        ''' <summary>
        ''' User-defined unsaturated function given as vertices. The serialized pVertex array and
        ''' its count nVertex are the source, and the two XmlIgnore spline fields are caches derived
        ''' from them by CacheInterpolation.
        ''' </summary>
        <Serializable>
        Public Structure Unsaturated_User_Defined
            ''' <summary>
            ''' Total number of vertices, defining the profile from the left to the right side of the slope.
            ''' </summary>
            Public nVertex As Integer
            ''' <summary>
            ''' Array of horizontal offsets (pVertex_X) and elevations (pVertex_Y) of the user - Defined function
            ''' </summary>
            <XmlArray("pVertex")> <XmlArrayItem("POINT3D")>
            Public pVertex() As SIMPLE_3D_POINT_F
            ''' <summary>
            ''' Variable to store CacheInterpolation
            ''' </summary>
            <XmlIgnore> Public objSplineInterpolation As SYMENIA.SYMENIAUtilities.SplineInterpolation
            ''' <summary>
            ''' Built from the X and Z coordinates of the vertices, while objSplineInterpolation
            ''' uses X and Y. Both are Nothing until CacheInterpolation runs.
            ''' </summary>
            <XmlIgnore> Public objRPDSplineInter As SYMENIA.SYMENIAUtilities.SplineInterpolation
            Public c As Double
            Public mc As Double
            Public Phi As Double
            Public PhiB As Double
            Public SigN As Double

            ''' <summary>
            ''' Rebuilds both spline caches from the first nVertex points. Because this is a
            ''' structure, the call changes only the instance it runs on; calling it on a copy, such
            ''' as a value returned by a property, leaves the stored structure without caches.
            ''' </summary>
            Public Sub CacheInterpolation()
                If nVertex > 0 Then
                    ' Guard against a count that exceeds the array: nVertex = 4 with a 3-element
                    ' pVertex gives UBound = 2 < 3, so nVertex becomes 0 and both splines are
                    ' built empty. This rewrites the field itself, not just a local value. A zero
                    ' or negative nVertex skips the guard and is passed on as is.
                    If (pVertex Is Nothing OrElse UBound(pVertex) < nVertex - 1) Then
                        nVertex = 0
                    End If
                End If

                Dim pVertex_X As New List(Of Double)
                Dim pVertex_Y As New List(Of Double)
                Dim pVertex_Z As New List(Of Double)
                If nVertex > 0 Then
                    ' After the guard, pVertex holds at least nVertex points whenever this loop
                    ' runs, so Math.Min equals nVertex. With nVertex = 3 and 5 stored points, only
                    ' points 0 to 2 are used.
                    For i As Integer = 0 To Math.Min(nVertex, pVertex.Length) - 1
                        pVertex_X.Add(pVertex(i).X)
                        pVertex_Y.Add(pVertex(i).Y)
                        pVertex_Z.Add(pVertex(i).Z)
                    Next
                End If

                ' Both splines receive the same X list, so they share the horizontal axis and
                ' differ only in the Y or Z values, and each is given the count left by the guard.
                objSplineInterpolation = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex, pVertex_X, pVertex_Y)
                objRPDSplineInter = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex, pVertex_X, pVertex_Z)
            End Sub
        End Structure

        ''' <summary>
        ''' Combined frictional and undrained parameters. The constructor sets c = 1, Phi = 30 and
        ''' Cu = 10.
        ''' </summary>
        <Serializable>
        Public Structure Frictional_Undrained
            Public c As Double
            Public Phi As Double
            Public Cu As Double

            Sub New(ByVal id As Integer)
                c = 1.0
                Phi = 30.0
                Cu = 10.0
            End Sub
        End Structure

        ''' <summary>
        ''' Depth-dependent undrained strength, with a value at the top, a rate of change and a cap.
        ''' </summary>
        <Serializable>
        Public Structure Depth_Dependent_UndrainedStrength
            Public Topc As Double
            Public Ratio As Double
            Public MaxCu As Double
            ''' <summary>
            ''' False unless set by the caller. TopY and DatumY are not set by the constructor
            ''' either and start at 0.
            ''' </summary>
            Public FromTopofLayer As Boolean
            'rapiddd
            Public TopY As Double
            Public DatumY As Double
            ''' <summary>
            ''' With Ratio = 0 and Topc equal to MaxCu (both 3), the defaults describe no change of
            ''' strength with depth.
            ''' </summary>
            Sub New(ByVal id As Integer)
                Topc = 3.0
                Ratio = 0.0
                MaxCu = 3.0
            End Sub
        End Structure
#Region ""

#End Region

        ''' <summary>
        ''' Hoek-Brown parameters, including D.
        ''' </summary>
        <Serializable>
        Public Structure Hoek_Brown
            Public UCS As Double
            Public mb As Double
            Public s As Double
            Public mr As Double
            Public sr As Double
            Public mi As Double
            Public GSI As Double
            Public D As Double

            ''' <summary>
            ''' Sets only UCS = 90, s = 0.01 and mi = 2. mb, mr, sr, GSI and D stay 0.
            ''' </summary>
            Sub New(ByVal id As Integer)
                UCS = 90.0
                s = 0.01
                mi = 2.0
            End Sub
        End Structure

        ''' <summary>
        ''' Generalized Hoek-Brown, which adds the exponent a (and ar and md) to the Hoek_Brown
        ''' fields.
        ''' </summary>
        <Serializable>
        Public Structure Hoek_Brown_Gen
            Public UCS As Double
            Public mb As Double
            Public a As Double
            Public s As Double
            Public mr As Double
            Public ar As Double
            Public sr As Double
            Public mi As Double
            Public GSI As Double
            Public D As Double
            Public md As Double

            ''' <summary>
            ''' Same UCS, s and mi defaults as Hoek_Brown, plus a = 0.5. mb, mr, ar, sr, GSI, D and
            ''' md stay 0.
            ''' </summary>
            Sub New(ByVal id As Integer)
                UCS = 90.0
                s = 0.01
                mi = 2.0
                a = 0.5
            End Sub
        End Structure
        ''' <summary>
        ''' Barton-Bandis joint parameters phir, JRC and JCS.
        ''' </summary>
        <Serializable>
        Public Structure Barton_Bandis
            Public phir As Double
            Public JRC As Double
            Public JCS As Double

            ''' <summary>
            ''' Only JCS depends on unitType; phir = 30 and JRC = 10 are the same for every unit
            ''' type.
            ''' </summary>
            Sub New(ByVal id As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE)
                phir = 30.0
                JRC = 10.0
                If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    JCS = 100000.0
                Else
                    JCS = 2088540.0
                End If
            End Sub
        End Structure
        ''' <summary>
        ''' Anisotropic function described per vertex by an angle, with Mohr-Coulomb and
        ''' shear-normal entries in parallel arrays and strengthFunctionType selecting among them.
        ''' </summary>
        <Serializable>
        Public Structure Anisotropic_Function
            Public nVertex As Integer
            Public pAngle() As Double
            ''' <summary>
            ''' Elements of a newly allocated array of this structure start with every field 0 or
            ''' False; they do not receive the c = 1, Phai = 35 defaults of the
            ''' Mohr_Coulomb_Strength constructor.
            ''' </summary>
            Public pMC() As Mohr_Coulomb_Strength
            Public pShearNormal() As Shear_Normal_Function
            Public strengthFunctionType As Byte
            Public applySlopeDirection As Boolean

            ''' <summary>
            ''' Leaves every array Nothing and nVertex 0; callers must allocate pAngle, pMC and
            ''' pShearNormal themselves.
            ''' </summary>
            Sub New(ByVal id As Integer)
                'do nothing
            End Sub

        End Structure
        ''' <summary>
        ''' storing Data User Drawing for Anisotropic and Sarma Functions
        ''' </summary>
        <Serializable>
        Public Structure Shear_Normal_Function
            ''' <summary>
            ''' Total number of vertices, defining the profile from the left to the right side of the slope.
            ''' </summary>
            Public nVertex As Integer
            ''' <summary>
            ''' Array of horizontal offsets (pVertex_X) and elevations (pVertex_Y) of the user - Defined function
            ''' </summary>
            <XmlArray("pVertex")> <XmlArrayItem("POINT3D")>
            Public pVertex() As SIMPLE_3D_POINT_F
            ''' <summary>
            ''' Serialized flag beside the vertex data. The spline fields that follow are XmlIgnore
            ''' caches.
            ''' </summary>
            Public blnApplyRapidDD As Boolean
            ''' <summary>
            ''' Variable to store CacheInterpolation
            ''' </summary>
            <XmlIgnore> Public objSplineInterpolation As SYMENIAUtilities.SplineInterpolation
            <XmlIgnore> Public objRPDSplineInter As SYMENIAUtilities.SplineInterpolation
            ''' <summary>
            ''' Same procedure as Unsaturated_User_Defined.CacheInterpolation: clamp nVertex to 0
            ''' when the array is missing or too short, copy the first nVertex points with CDbl, and
            ''' rebuild the (X,Y) and (X,Z) splines. It changes only the structure instance it runs
            ''' on.
            ''' </summary>
            Public Sub CacheInterpolation()
                If nVertex > 0 Then
                    If (pVertex Is Nothing OrElse UBound(pVertex) < nVertex - 1) Then
                        nVertex = 0
                    End If
                End If
                Dim pVertex_X As New List(Of Double)
                Dim pVertex_Y As New List(Of Double)
                Dim pVertex_Z As New List(Of Double)
                If nVertex > 0 Then
                    For i As Integer = 0 To Math.Min(nVertex, pVertex.Length) - 1
                        pVertex_X.Add(CDbl(pVertex(i).X))
                        pVertex_Y.Add(CDbl(pVertex(i).Y))
                        pVertex_Z.Add(CDbl(pVertex(i).Z))
                    Next
                End If
                Me.objSplineInterpolation = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex, pVertex_X, pVertex_Y)
                Me.objRPDSplineInter = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex, pVertex_X, pVertex_Z)
            End Sub
        End Structure
        <Serializable>
        Public Structure Vertical_Stress_Ratio
            Public Ratio As Double
            Public sngMinStrength As Double
            ''' <summary>
            ''' Default ratio 0.4 with a minimum strength of 0.
            ''' </summary>
            Sub New(ByVal id As Integer)
                Ratio = 0.4
                sngMinStrength = 0.0
            End Sub
        End Structure

        ''' <summary>
        ''' SHANSEP parameters plus an optional vertex list. Unlike the other vertex structures,
        ''' this one holds SIMPLE_3D_POINT_D points.
        ''' </summary>
        <Serializable>
        Public Structure SHAN_SEP
            Public Ratio As Double
            Public sngMinStrength As Double
            Public sngOCR As Double
            Public dblPrePressure As Double
            Public m As Double
            Public blnRatio As Boolean
            Public blnPrePressure As Boolean
            Public nVertex As Integer
            <XmlArray("pVertex")> <XmlArrayItem("POINT3D")>
            Public pVertex() As SIMPLE_3D_POINT_D
            <XmlIgnore> Public objSplineInterpolation As SYMENIA.SYMENIAUtilities.SplineInterpolation
            Public optionTYPE As Byte
            ''' <summary>
            ''' Defaults: Ratio 0.4, OCR 1, m 0.8, blnRatio True, optionTYPE 0. dblPrePressure and
            ''' blnPrePressure stay 0 and False, nVertex is 0 and pVertex is Nothing.
            ''' </summary>
            Sub New(ByVal id As Integer)
                Ratio = 0.4
                sngMinStrength = 0.0
                sngOCR = 1.0
                m = 0.8
                blnRatio = True
                optionTYPE = 0
            End Sub

            ''' <summary>
            ''' Builds one spline from the X and Y values of the first nVertex points. A count that
            ''' does not fit the array is first reset to 0, and a null or empty list leaves a spline
            ''' built with a count of 0.
            ''' </summary>
            Public Sub CacheInterpolation()
                If nVertex > 0 Then
                    If (pVertex Is Nothing OrElse UBound(pVertex) < nVertex - 1) Then
                        nVertex = 0
                    End If
                End If
                Dim pVertex_X As New List(Of Double)
                Dim pVertex_Y As New List(Of Double)
                If nVertex > 0 Then
                    For i As Integer = 0 To Math.Min(nVertex, pVertex.Length) - 1
                        pVertex_X.Add(pVertex(i).X)
                        pVertex_Y.Add(pVertex(i).Y)
                    Next
                End If
                Me.objSplineInterpolation = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex, pVertex_X, pVertex_Y)
            End Sub
        End Structure
        ''' <summary>
        ''' Sarma parameters. The constructor sets only c = 1 and Phai = 35; h and u start at 0.
        ''' </summary>
        <Serializable>
        Public Structure Sarma_Parameter
            Public c As Double
            Public Phai As Double
            Public h As Double
            Public u As Double

            Sub New(ByVal id As Integer)
                Me.c = 1
                Me.Phai = 35
            End Sub
        End Structure

        ''' <summary>
        ''' Nonlinear Strength criterias
        ''' {a, b, c are the two parameters of Power Curve in the expression} with respect to the net normal stress
        ''' tao= a*(sn)^2 + b*sn + c
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable>
        Public Structure Power_Curve1
            ''' <summary>
            ''' Cohesion (N/length ^2)
            ''' </summary>
            Public c As Double

            Public a As Double
            Public b As Double

            ''' <summary>
            ''' With a = 0 and b = 0, the expression in the summary reduces to tao = c = 1 for any
            ''' normal stress.
            ''' </summary>
            Sub New(ByVal id As Integer)
                Me.c = 1.0
                a = 0.0
                b = 0.0
            End Sub
        End Structure
        <Serializable>
        Public Structure Power_Curve2
            ''' <summary>
            ''' Cohesion (N/length ^2)
            ''' </summary>
            Public c As Double

            ' {a, b, d are the two parameters of Power Curve in the expression} with respect to the net normal stress
            ' tao= c+(a*(sn)^b)/(1+(sn/d)^2)
            Public a As Double       'a<1
            Public b As Double       'b<2
            Public d As Double       '0<d
            ''' <summary>
            ''' Defaults: c = 1, a = 0.7, b = 1, d = 0.
            ''' </summary>
            Sub New(ByVal id As Integer)
                Me.c = 1.0
                a = 0.7
                b = 1.0
                d = 0.0
            End Sub
        End Structure
        '''<summary>
        ''' Nonlinear Strength criterias
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable>
        Public Structure Curved_Mohr_Coulomb
            Public Phi_Min As Double  'minimum internal angle
            Public Tao_t As Double
            Public NetStress_t As Double
            Public Suction_r As Double       'Residual Suction
            Public Suction_u As Double       'user input
            Public cohesion_max As Double
            Public rate_suction As Double  'default is 1
            ''' <summary>
            ''' The constructor does not set this field, so it starts at 0 in both unit branches.
            ''' </summary>
            Public Suction_aev As Double
            ''' <summary>
            ''' Phi_Min = 32 and rate_suction = 1 are the same for every unit type. The four
            ''' stress-like values come from the METRIC branch or the Else branch, and Suction_r and
            ''' cohesion_max are written there as Single literals.
            ''' </summary>
            Sub New(ByVal id As Integer, ByVal unitType As GeneralDEF.UNIT_TYPE)
                Me.Phi_Min = 32.0
                If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
                    Tao_t = 50.0
                    NetStress_t = 100.0
                    Suction_r = 120.0
                    Suction_u = 200.0
                    cohesion_max = 40.0
                Else
                    Tao_t = 1044.25
                    NetStress_t = 2088.5
                    Suction_r = 2506.2F
                    Suction_u = 4177.0
                    cohesion_max = 835.4F
                End If
                Me.rate_suction = 1.0
            End Sub
        End Structure
        ''' <summary>
        ''' Two c/Phai pairs together with theta, A and B. The constructor gives both pairs the same
        ''' values, c = 1 and Phai = 35.
        ''' </summary>
        <Serializable>
        Public Structure Anisotropic_Linear_Model1
            'Start File Compatibility
            Public c1 As Double
            Public Phai1 As Double
            Public c2 As Double
            Public Phai2 As Double
            'End File Compatibility

            Public theta As Double
            Public A As Double
            Public B As Double
            ''' <summary>
            ''' dipAngle and dipDirection are not set by the constructor and start at 0.
            ''' </summary>
            Public dipAngle As Double 'For SLIDE3D
            Public dipDirection As Double ' For SLIDE3D
            Sub New(ByVal id As Integer)

                c1 = 1.0
                Phai1 = 35.0
                c2 = 1.0
                Phai2 = 35.0
                theta = 0.0 'ParameterView is Prepoluted in RapidDD
                A = 5.0
                B = 30.0

            End Sub

        End Structure
        ''' <summary>
        ''' Linear anisotropic model with two sets of inputs, suffixed B and R. Each set is given
        ''' either as shear-normal vertices (S arrays) or as c/phi vertices (C arrays), chosen by
        ''' its strengthFunctionType byte.
        ''' </summary>
        <Serializable>
        Public Structure Anisotropic_Linear_Model2
            Public theta As Double
            Public A1 As Double
            Public B1 As Double
            Public A2 As Double
            Public B2 As Double
            Public dipAngle As Double 'For SLIDE3D
            Public dipDirection As Double ' For SLIDE3D
            ''' <summary>
            ''' Spline caches, all XmlIgnore and Nothing until CacheInterpolation runs. Each call
            ''' rebuilds only the caches of the branch that the current strengthFunctionType values
            ''' select.
            ''' </summary>
            <XmlIgnore> Public objSplineInterpolation_BS As SYMENIA.SYMENIAUtilities.SplineInterpolation
            <XmlIgnore> Public objSplineInterpolation_BC As SYMENIA.SYMENIAUtilities.SplineInterpolation
            <XmlIgnore> Public objSplineInterpolation_BPhai As SYMENIA.SYMENIAUtilities.SplineInterpolation
            <XmlIgnore> Public objSplineInterpolation_RS As SYMENIA.SYMENIAUtilities.SplineInterpolation
            <XmlIgnore> Public objSplineInterpolation_RC As SYMENIA.SYMENIAUtilities.SplineInterpolation
            <XmlIgnore> Public objSplineInterpolation_RPhai As SYMENIA.SYMENIAUtilities.SplineInterpolation

            ''' <summary>
            ''' CacheInterpolation treats values 0 and 2 as the S-array case and any other value as
            ''' the C-array case.
            ''' </summary>
            Public strengthFunctionType_B As Byte     '0: SVSOIL Function, 1: Direct Input Function, 2: Input SVSOIL Model Later
            Public LinkedSoilGUID_B As Guid
            Public nVertex_BS As Integer
            <XmlArray("VertexBS")> <XmlArrayItem("P")>
            Public pVertex_BS() As SIMPLE_2D_POINT_F
            Public nVertex_BC As Integer
            <XmlArray("VertexBC")> <XmlArrayItem("P")>
            Public pVertex_BC() As SIMPLE_3D_POINT_F
            Public strengthFunctionType_R As Byte     '0: SVSOIL Function, 1: Direct Input Function, 2: Input SVSOIL Model Later
            Public LinkedSoilGUID_R As Guid
            Public nVertex_RS As Integer
            <XmlArray("VertexRS")> <XmlArrayItem("P")>
            Public pVertex_RS() As SIMPLE_2D_POINT_F
            Public nVertex_RC As Integer
            <XmlArray("VertexRC")> <XmlArrayItem("P")>
            Public pVertex_RC() As SIMPLE_3D_POINT_F

            ''' <summary>
            ''' Both function-type bytes start at SHEAR_NORMAL_FUNCTION_TYPE.MOHR_COULOMB_STRENGTH,
            ''' so that enum value decides which CacheInterpolation branch a new instance takes. All
            ''' vertex counts start at 0 and all arrays at Nothing.
            ''' </summary>
            Sub New(ByVal id As Integer)
                theta = 0.0 'ParameterView is Prepoluted in RapidDD
                A1 = 5.0
                B1 = 30.0
                A2 = 5.0
                B2 = 30.0
                strengthFunctionType_B = SHEAR_NORMAL_FUNCTION_TYPE.MOHR_COULOMB_STRENGTH
                strengthFunctionType_R = SHEAR_NORMAL_FUNCTION_TYPE.MOHR_COULOMB_STRENGTH

            End Sub
            ''' <summary>
            ''' Rebuilds the B caches, then the R caches. For each side, it uses the 2D S vertices
            ''' when the type byte is 0 or 2 and otherwise the 3D C vertices. Example:
            ''' strengthFunctionType_B = 1 with four points in pVertex_BC builds BC from (X,Y) and
            ''' BPhai from (X,Z) and leaves objSplineInterpolation_BS as it was.
            ''' </summary>
            Public Sub CacheInterpolation()
                ' Same count guard as the other CacheInterpolation methods: a count larger than
                ' the array resets nVertex_BS to 0.
                If (strengthFunctionType_B = 0 OrElse strengthFunctionType_B = 2) Then
                    If nVertex_BS > 0 Then
                        If (pVertex_BS Is Nothing OrElse UBound(pVertex_BS) < nVertex_BS - 1) Then
                            nVertex_BS = 0
                        End If
                    End If
                    Dim pVertex_X As New List(Of Double)
                    Dim pVertex_Y As New List(Of Double)
                    ' The loop bound has no Math.Min; after the guard, nVertex_BS never exceeds
                    ' the array length when the count is positive.
                    For i As Integer = 0 To nVertex_BS - 1
                        pVertex_X.Add(CDbl(pVertex_BS(i).X))
                        pVertex_Y.Add(CDbl(pVertex_BS(i).Y))
                    Next
                    objSplineInterpolation_BS = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex_BS, pVertex_X, pVertex_Y)
                Else
                    ' C-array case for B: one vertex list feeds two splines, c from Y and phi from
                    ' Z, both over the same X values.
                    If nVertex_BC > 0 Then
                        If (pVertex_BC Is Nothing OrElse UBound(pVertex_BC) < nVertex_BC - 1) Then
                            nVertex_BC = 0
                        End If
                    End If
                    Dim pVertex_X As New List(Of Double)
                    Dim pVertex_Y As New List(Of Double)
                    Dim pVertex_Z As New List(Of Double)
                    For i As Integer = 0 To nVertex_BC - 1
                        pVertex_X.Add(CDbl(pVertex_BC(i).X))
                        pVertex_Y.Add(CDbl(pVertex_BC(i).Y))
                        pVertex_Z.Add(CDbl(pVertex_BC(i).Z))
                    Next
                    ' BC and BPhai are rebuilt together from the same count, so after this call
                    ' they always cover the same X points.
                    objSplineInterpolation_BC = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex_BC, pVertex_X, pVertex_Y)
                    objSplineInterpolation_BPhai = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex_BC, pVertex_X, pVertex_Z)
                End If

                ' The R side is processed independently of B, so B and R may use different vertex
                ' types in the same call.
                If (strengthFunctionType_R = 0 OrElse strengthFunctionType_R = 2) Then
                    If nVertex_RS > 0 Then
                        If (pVertex_RS Is Nothing OrElse UBound(pVertex_RS) < nVertex_RS - 1) Then
                            nVertex_RS = 0
                        End If
                    End If
                    Dim pVertex_X As New List(Of Double)
                    Dim pVertex_Y As New List(Of Double)
                    For i As Integer = 0 To nVertex_RS - 1
                        pVertex_X.Add(CDbl(pVertex_RS(i).X))
                        pVertex_Y.Add(CDbl(pVertex_RS(i).Y))
                    Next
                    objSplineInterpolation_RS = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex_RS, pVertex_X, pVertex_Y)
                Else
                    If nVertex_RC > 0 Then
                        If (pVertex_RC Is Nothing OrElse UBound(pVertex_RC) < nVertex_RC - 1) Then
                            nVertex_RC = 0
                        End If
                    End If
                    Dim pVertex_X As New List(Of Double)
                    Dim pVertex_Y As New List(Of Double)
                    Dim pVertex_Z As New List(Of Double)
                    For i As Integer = 0 To nVertex_RC - 1
                        pVertex_X.Add(CDbl(pVertex_RC(i).X))
                        pVertex_Y.Add(CDbl(pVertex_RC(i).Y))
                        pVertex_Z.Add(CDbl(pVertex_RC(i).Z))
                    Next
                    ' The R counterpart of BC and BPhai, built from pVertex_RC: Y values feed RC
                    ' and Z values feed RPhai.
                    objSplineInterpolation_RC = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex_RC, pVertex_X, pVertex_Y)
                    objSplineInterpolation_RPhai = New SYMENIA.SYMENIAUtilities.SplineInterpolation(nVertex_RC, pVertex_X, pVertex_Z)
                End If
            End Sub
        End Structure
#End Region

    End Class
End Namespace
