' Two serializable value types hold the parameters of anisotropic linear strength models 3 and 4,
' nested in the partial MaterialStrength class. Each type stores scalar parameters, two
' orientation angles and vertex tables for three curve groups, B, R_UP and R_DWN; every table is
' kept as an array plus a count of used entries. The arrays and counts round-trip through
' XmlSerializer under fixed element names. The SplineInterpolation fields are XmlIgnore, so they
' are Nothing after deserialization until CacheInterpolation rebuilds them from the tables.
' Because these are structures, CacheInterpolation must be called on the stored instance, since
' calling it on a copy updates only that copy.
#Region "Imports"

Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities

#End Region

Namespace SVSFEModels.EvneRa.Common

    Partial Public Class MaterialStrength

#Region "STRUCTURES INHERITED FROM BASE MATERIAL"

#Region "Structure Anisotropic_Linear_Model3 : Inherited From MaterialStrength"


        ''' <summary>
        ''' Parameter set for model 3. For each of the B, R_UP and R_DWN groups it holds a 2D table
        ''' and a 3D table, and its strength function type byte selects which table
        ''' CacheInterpolation splines.
        ''' </summary>
        <Serializable()>
        Public Structure Anisotropic_Linear_Model3
            Public theta As Double
            Public A1 As Double
            Public B1 As Double
            Public A2 As Double
            Public B2 As Double
            Public C1 As Double
            Public C2 As Double
            Public C3 As Double
            Public D As Double
            Public lamda As Double
            ''' <summary>
            ''' The constructor does not assign dipAngle or dipDirection, so they start at zero
            ''' unless set later.
            ''' </summary>
            Public dipAngle As Double
            Public dipDirection As Double

            ''' <summary>
            ''' Dung trong ve cac bien nguoi dung nhap vao: cho de noi suy
            ''' </summary>
            <XmlIgnore()>
            Public objSplineInterpolation_BS As SplineInterpolation
            ''' <summary>
            ''' CacheInterpolation rebuilds only the splines of the branch chosen for each group.
            ''' Splines of the branch not chosen are not cleared and keep whatever an earlier call
            ''' left in them.
            ''' </summary>
            <XmlIgnore()>
            Public objSplineInterpolation_BC As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_BPhai As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RS_UP As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RC_UP As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RPhai_UP As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RS_DWN As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RC_DWN As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RPhai_DWN As SplineInterpolation

            ''' <summary>
            ''' CacheInterpolation uses the 2D table when this is 0 or 3 and the 3D table for any
            ''' other value, including 1.
            ''' </summary>
            Public strengthFunctionType_B As Byte  ' =0: pVertex_BS,  =1: pVertex_BC
            ''' <summary>
            ''' Count of entries of pVertex_BS actually used. The array may hold more. If the count
            ''' is positive but the array is Nothing or shorter, CacheInterpolation sets it to zero.
            ''' </summary>
            Public nVertex_BS As Integer
            <XmlArray("VertexBS")>
            <XmlArrayItem("P")>
            Public pVertex_BS() As SIMPLE_2D_POINT_F  '0<y<1
            Public nVertex_BC As Integer
            <XmlArray("VertexBC")>
            <XmlArrayItem("P")>
            Public pVertex_BC() As SIMPLE_3D_POINT_F  '1st: SIGM or SIGM/PA; 2nd: B(SIGM or SIGM/PA); 3rd: BPhai(SIGM or SIGM/PA)

            ''' <summary>
            ''' Selects the R_UP table the same way as the B group: 0 or 3 splines pVertex_RS_UP,
            ''' and other values spline pVertex_RC_UP into the RC_UP and RPhai_UP splines.
            ''' </summary>
            Public strengthFunctionType_R_UP As Byte  ' =0: pVertex_R_UP,    =1: pVertex_RC_UP
            Public nVertex_RS_UP As Integer
            <XmlArray("VertexRS_UP")>
            <XmlArrayItem("P")>
            Public pVertex_RS_UP() As SIMPLE_2D_POINT_F
            Public nVertex_RC_UP As Integer
            <XmlArray("VertexRC_UP")>
            <XmlArrayItem("P")>
            Public pVertex_RC_UP() As SIMPLE_3D_POINT_F

            ''' <summary>
            ''' Selects the R_DWN table with the same 0-or-3 rule as the other groups.
            ''' </summary>
            Public strengthFunctionType_R_DWN As Byte
            ' =0: pVertex_R_DWN,    =1: pVertex_RC_DWN
            Public nVertex_RS_DWN As Integer
            <XmlArray("VertexRS_DWN")>
            <XmlArrayItem("P")>
            Public pVertex_RS_DWN() As SIMPLE_2D_POINT_F
            Public nVertex_RC_DWN As Integer
            <XmlArray("VertexRC_DWN")>
            <XmlArrayItem("P")>
            Public pVertex_RC_DWN() As SIMPLE_3D_POINT_F

            ''' <summary>
            ''' Not assigned by the constructor, so each stays Guid.Empty until set.
            ''' </summary>
            Public LinkedSoilGUID_B As Guid
            Public LinkedSoilGUID_R_DWN As Guid
            Public LinkedSoilGUID_R_UP As Guid
            ''' <summary>
            ''' Fills the scalar parameters with fixed starting values and selects the 2D table for
            ''' all three groups. A structure created without this constructor has every parameter
            ''' at zero instead. Arrays stay Nothing and counts zero, so CacheInterpolation on a
            ''' fresh instance builds splines with no points.
            ''' </summary>
            Public Sub New(ByVal id As Integer)
                theta = 0
                A1 = 5
                B1 = 30
                A2 = 5
                B2 = 20
                C1 = 30
                C2 = 70
                C3 = 87
                D = 10
                lamda = 0.55
                strengthFunctionType_B = 0
                strengthFunctionType_R_UP = 0
                strengthFunctionType_R_DWN = 0
            End Sub

            ''' <summary>
            ''' Rebuilds the cached splines from the vertex tables, group by group: B, then R_DWN,
            ''' then R_UP. The groups do not depend on each other, so their order has no effect on
            ''' the result. Call it after loading or editing any table or function type, before
            ''' anything reads the spline fields.
            ''' </summary>
            Public Sub CacheInterpolation()
                If strengthFunctionType_B = 0 OrElse strengthFunctionType_B = 3 Then
                    ' Guards against a count larger than the array. For example, nVertex_BS = 5
                    ' with UBound = 3 (four points) resets the count to 0, and an empty spline is
                    ' built instead of the loop failing on index 4. The reset is written to the
                    ' field, so the count stays zero afterwards.
                    If nVertex_BS > 0 AndAlso (pVertex_BS Is Nothing OrElse (UBound(pVertex_BS) < nVertex_BS - 1)) Then
                        nVertex_BS = 0
                    End If
                    ' Fresh lists each call, so points from an earlier call never carry over. CDbl
                    ' converts each coordinate because the spline takes lists of Double.
                    Dim listX As List(Of Double) = New List(Of Double)
                    Dim listY As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_BS - 1
                        listX.Add(CDbl(pVertex_BS(i).X))
                        listY.Add(CDbl(pVertex_BS(i).Y))
                    Next
                    ' The spline receives the count together with the lists. A count of zero
                    ' passes two empty lists.
                    Me.objSplineInterpolation_BS = New SplineInterpolation(nVertex_BS, listX, listY)
                Else
                    ' Same count guard as the 2D case, applied to the 3D table.
                    If nVertex_BC > 0 AndAlso (pVertex_BC Is Nothing OrElse (UBound(pVertex_BC) < nVertex_BC - 1)) Then
                        nVertex_BC = 0
                    End If
                    Dim listSig As List(Of Double) = New List(Of Double)
                    Dim listB As List(Of Double) = New List(Of Double)
                    Dim listBPhai As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_BC - 1
                        listSig.Add(CDbl(pVertex_BC(i).X))
                        listB.Add(CDbl(pVertex_BC(i).Y))
                        listBPhai.Add(CDbl(pVertex_BC(i).Z))
                    Next
                    ' Both splines take listSig as their abscissae, so the Y and Z curves are
                    ' defined at the same X values.
                    Me.objSplineInterpolation_BC = New SplineInterpolation(nVertex_BC, listSig, listB)
                    Me.objSplineInterpolation_BPhai = New SplineInterpolation(nVertex_BC, listSig, listBPhai)
                End If
                ' R_DWN group, handled exactly as the B group but writing the RS_DWN, RC_DWN and
                ' RPhai_DWN splines.
                If strengthFunctionType_R_DWN = 0 OrElse strengthFunctionType_R_DWN = 3 Then
                    If nVertex_RS_DWN > 0 AndAlso (pVertex_RS_DWN Is Nothing OrElse (UBound(pVertex_RS_DWN) < nVertex_RS_DWN - 1)) Then
                        nVertex_RS_DWN = 0
                    End If
                    Dim listX As List(Of Double) = New List(Of Double)
                    Dim listY As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_RS_DWN - 1
                        listX.Add(CDbl(pVertex_RS_DWN(i).X))
                        listY.Add(CDbl(pVertex_RS_DWN(i).Y))
                    Next
                    Me.objSplineInterpolation_RS_DWN = New SplineInterpolation(nVertex_RS_DWN, listX, listY)
                Else
                    If nVertex_RC_DWN > 0 AndAlso (pVertex_RC_DWN Is Nothing OrElse (UBound(pVertex_RC_DWN) < nVertex_RC_DWN - 1)) Then
                        nVertex_RC_DWN = 0
                    End If
                    Dim listSig As List(Of Double) = New List(Of Double)
                    Dim listB As List(Of Double) = New List(Of Double)
                    Dim listBPhai As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_RC_DWN - 1
                        listSig.Add(CDbl(pVertex_RC_DWN(i).X))
                        listB.Add(CDbl(pVertex_RC_DWN(i).Y))
                        listBPhai.Add(CDbl(pVertex_RC_DWN(i).Z))
                    Next
                    Me.objSplineInterpolation_RC_DWN = New SplineInterpolation(nVertex_RC_DWN, listSig, listB)
                    Me.objSplineInterpolation_RPhai_DWN = New SplineInterpolation(nVertex_RC_DWN, listSig, listBPhai)
                End If
                ' R_UP group, handled the same way, writing the RS_UP, RC_UP and RPhai_UP splines.
                If strengthFunctionType_R_UP = 0 OrElse strengthFunctionType_R_UP = 3 Then
                    If nVertex_RS_UP > 0 AndAlso (pVertex_RS_UP Is Nothing OrElse (UBound(pVertex_RS_UP) < nVertex_RS_UP - 1)) Then
                        nVertex_RS_UP = 0
                    End If
                    Dim listX As List(Of Double) = New List(Of Double)
                    Dim listY As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_RS_UP - 1
                        listX.Add(CDbl(pVertex_RS_UP(i).X))
                        listY.Add(CDbl(pVertex_RS_UP(i).Y))
                    Next
                    Me.objSplineInterpolation_RS_UP = New SplineInterpolation(nVertex_RS_UP, listX, listY)
                Else
                    If nVertex_RC_UP > 0 AndAlso (pVertex_RC_UP Is Nothing OrElse (UBound(pVertex_RC_UP) < nVertex_RC_UP - 1)) Then
                        nVertex_RC_UP = 0
                    End If
                    Dim listSig As List(Of Double) = New List(Of Double)
                    Dim listB As List(Of Double) = New List(Of Double)
                    Dim listBPhai As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_RC_UP - 1
                        listSig.Add(CDbl(pVertex_RC_UP(i).X))
                        listB.Add(CDbl(pVertex_RC_UP(i).Y))
                        listBPhai.Add(CDbl(pVertex_RC_UP(i).Z))
                    Next
                    Me.objSplineInterpolation_RC_UP = New SplineInterpolation(nVertex_RC_UP, listSig, listB)
                    Me.objSplineInterpolation_RPhai_UP = New SplineInterpolation(nVertex_RC_UP, listSig, listBPhai)
                End If
            End Sub
        End Structure

        ''' <summary>
        ''' Parameter set for model 4. It has the same three curve groups as model 3 plus two extra
        ''' 2D tables, AoA_Up and AoA_DWN. It has no A1 to lamda scalars.
        ''' </summary>
        <Serializable()>
        Public Structure Anisotropic_Linear_Model4

            Public theta As Double

            ''' <summary>
            ''' Not assigned by the constructor, so both start at zero.
            ''' </summary>
            Public dipAngle As Double
            Public dipDirection As Double
            ''' <summary>
            ''' Dung trong ve cac bien nguoi dung nhap vao: cho de noi suy
            ''' </summary>
            <XmlIgnore()>
            Public objSplineInterpolation_BS As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_BC As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_BPhai As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RS_UP As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RC_UP As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RPhai_UP As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RS_DWN As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RC_DWN As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_RPhai_DWN As SplineInterpolation
            ''' <summary>
            ''' Built from pVertex_AoA_Up and pVertex_AoA_DWN on every CacheInterpolation call,
            ''' whatever the strength function types are.
            ''' </summary>
            <XmlIgnore()>
            Public objSplineInterpolation_AoA_Up As SplineInterpolation
            <XmlIgnore()>
            Public objSplineInterpolation_AoA_DWN As SplineInterpolation

            ''' <summary>
            ''' Unlike the other tables, this count has no guard in CacheInterpolation. It must not
            ''' exceed the number of elements in pVertex_AoA_Up, and the array must exist whenever
            ''' the count is positive, or the copy loop fails.
            ''' </summary>
            Public nVertex_AoA_Up As Integer
            <XmlArray("VertexAoAUp")>
            <XmlArrayItem("P")>
            Public pVertex_AoA_Up() As SIMPLE_2D_POINT_F

            ''' <summary>
            ''' Same rule as nVertex_AoA_Up: a positive count requires an array with at least that
            ''' many points.
            ''' </summary>
            Public nVertex_AoA_DWN As Integer
            <XmlArray("VertexAoADWN")>
            <XmlArrayItem("P")>
            Public pVertex_AoA_DWN() As SIMPLE_2D_POINT_F
            ''' <summary>
            ''' Although the comment lists values 2 and 4, CacheInterpolation treats only 0 and 3 as
            ''' the 2D table. Values 1, 2 and 4 all take the 3D-table branch.
            ''' </summary>
            Public strengthFunctionType_B As Byte  ' =0: pVertex_BS,  =1: pVertex_BC,  =2: offset, =3: offset both, =4: offset angle
            Public nVertex_BS As Integer
            <XmlArray("VertexBS")>
            <XmlArrayItem("P")>
            Public pVertex_BS() As SIMPLE_2D_POINT_F
            Public nVertex_BC As Integer
            <XmlArray("VertexBC")>
            <XmlArrayItem("P")>
            Public pVertex_BC() As SIMPLE_3D_POINT_F

            ''' <summary>
            ''' Same branching as strengthFunctionType_B: 0 or 3 splines pVertex_RS_UP, and any
            ''' other value splines pVertex_RC_UP.
            ''' </summary>
            Public strengthFunctionType_R_UP As Byte  ' =0: pVertex_R_UP,    =1: pVertex_RC_UP  '=2: offset, =3: offset both, =4: offset angle
            Public nVertex_RS_UP As Integer
            <XmlArray("VertexRS_UP")>
            <XmlArrayItem("P")>
            Public pVertex_RS_UP() As SIMPLE_2D_POINT_F

            Public nVertex_RC_UP As Integer
            <XmlArray("VertexRC_UP")>
            <XmlArrayItem("P")>
            Public pVertex_RC_UP() As SIMPLE_3D_POINT_F
            ''' <summary>
            ''' Same branching again, choosing between pVertex_RS_DWN and pVertex_RC_DWN.
            ''' </summary>
            Public strengthFunctionType_R_DWN As Byte   ' =0: pVertex_R_DWN,    =1: pVertex_RC_DWN'=2: offset, =3: offset both, =4: offset angle
            Public nVertex_RS_DWN As Integer
            <XmlArray("VertexRS_DWN")>
            <XmlArrayItem("P")>
            Public pVertex_RS_DWN() As SIMPLE_2D_POINT_F
            Public nVertex_RC_DWN As Integer
            <XmlArray("VertexRC_DWN")>
            <XmlArrayItem("P")>
            Public pVertex_RC_DWN() As SIMPLE_3D_POINT_F
            Public LinkedSoilGUID_B As Guid
            Public LinkedSoilGUID_R_DWN As Guid
            Public LinkedSoilGUID_R_UP As Guid

            ''' <summary>
            ''' Only theta and the three function types are assigned here. Every other field keeps
            ''' its zero, Nothing or Guid.Empty value, so all tables start empty.
            ''' </summary>
            Public Sub New(ByVal id As Integer)
                theta = 0

                strengthFunctionType_B = 0
                strengthFunctionType_R_UP = 0
                strengthFunctionType_R_DWN = 0
            End Sub

            ''' <summary>
            ''' Repeats model 3's rebuild for the B, R_DWN and R_UP groups, with the same count
            ''' guards and branch rule. It then always builds the two AoA splines from their 2D
            ''' tables.
            ''' </summary>
            Public Sub CacheInterpolation()
                If strengthFunctionType_B = 0 OrElse strengthFunctionType_B = 3 Then
                    If nVertex_BS > 0 AndAlso (pVertex_BS Is Nothing OrElse (UBound(pVertex_BS) < nVertex_BS - 1)) Then
                        nVertex_BS = 0
                    End If
                    Dim listX As List(Of Double) = New List(Of Double)
                    Dim listY As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_BS - 1
                        listX.Add(CDbl(pVertex_BS(i).X))
                        listY.Add(CDbl(pVertex_BS(i).Y))
                    Next
                    Me.objSplineInterpolation_BS = New SplineInterpolation(nVertex_BS, listX, listY)
                Else
                    If nVertex_BC > 0 AndAlso (pVertex_BC Is Nothing OrElse (UBound(pVertex_BC) < nVertex_BC - 1)) Then
                        nVertex_BC = 0
                    End If
                    Dim listSig As List(Of Double) = New List(Of Double)
                    Dim listB As List(Of Double) = New List(Of Double)
                    Dim listBPhai As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_BC - 1
                        listSig.Add(CDbl(pVertex_BC(i).X))
                        listB.Add(CDbl(pVertex_BC(i).Y))
                        listBPhai.Add(CDbl(pVertex_BC(i).Z))
                    Next
                    Me.objSplineInterpolation_BC = New SplineInterpolation(nVertex_BC, listSig, listB)
                    Me.objSplineInterpolation_BPhai = New SplineInterpolation(nVertex_BC, listSig, listBPhai)
                End If
                ' R_DWN group, same 0-or-3 rule. The guard resets nVertex_RS_DWN or nVertex_RC_DWN
                ' when the array is too short.
                If strengthFunctionType_R_DWN = 0 OrElse strengthFunctionType_R_DWN = 3 Then
                    If nVertex_RS_DWN > 0 AndAlso (pVertex_RS_DWN Is Nothing OrElse (UBound(pVertex_RS_DWN) < nVertex_RS_DWN - 1)) Then
                        nVertex_RS_DWN = 0
                    End If
                    Dim listX As List(Of Double) = New List(Of Double)
                    Dim listY As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_RS_DWN - 1
                        listX.Add(CDbl(pVertex_RS_DWN(i).X))
                        listY.Add(CDbl(pVertex_RS_DWN(i).Y))
                    Next
                    Me.objSplineInterpolation_RS_DWN = New SplineInterpolation(nVertex_RS_DWN, listX, listY)
                Else
                    If nVertex_RC_DWN > 0 AndAlso (pVertex_RC_DWN Is Nothing OrElse (UBound(pVertex_RC_DWN) < nVertex_RC_DWN - 1)) Then
                        nVertex_RC_DWN = 0
                    End If
                    Dim listSig As List(Of Double) = New List(Of Double)
                    Dim listB As List(Of Double) = New List(Of Double)
                    Dim listBPhai As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_RC_DWN - 1
                        listSig.Add(CDbl(pVertex_RC_DWN(i).X))
                        listB.Add(CDbl(pVertex_RC_DWN(i).Y))
                        listBPhai.Add(CDbl(pVertex_RC_DWN(i).Z))
                    Next
                    Me.objSplineInterpolation_RC_DWN = New SplineInterpolation(nVertex_RC_DWN, listSig, listB)
                    Me.objSplineInterpolation_RPhai_DWN = New SplineInterpolation(nVertex_RC_DWN, listSig, listBPhai)
                End If
                ' R_UP group, same 0-or-3 rule and guard.
                If strengthFunctionType_R_UP = 0 OrElse strengthFunctionType_R_UP = 3 Then
                    If nVertex_RS_UP > 0 AndAlso (pVertex_RS_UP Is Nothing OrElse (UBound(pVertex_RS_UP) < nVertex_RS_UP - 1)) Then
                        nVertex_RS_UP = 0
                    End If
                    Dim listX As List(Of Double) = New List(Of Double)
                    Dim listY As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_RS_UP - 1
                        listX.Add(CDbl(pVertex_RS_UP(i).X))
                        listY.Add(CDbl(pVertex_RS_UP(i).Y))
                    Next
                    Me.objSplineInterpolation_RS_UP = New SplineInterpolation(nVertex_RS_UP, listX, listY)
                Else
                    If nVertex_RC_UP > 0 AndAlso (pVertex_RC_UP Is Nothing OrElse (UBound(pVertex_RC_UP) < nVertex_RC_UP - 1)) Then
                        nVertex_RC_UP = 0
                    End If
                    Dim listSig As List(Of Double) = New List(Of Double)
                    Dim listB As List(Of Double) = New List(Of Double)
                    Dim listBPhai As List(Of Double) = New List(Of Double)
                    For i As Integer = 0 To nVertex_RC_UP - 1
                        listSig.Add(CDbl(pVertex_RC_UP(i).X))
                        listB.Add(CDbl(pVertex_RC_UP(i).Y))
                        listBPhai.Add(CDbl(pVertex_RC_UP(i).Z))
                    Next
                    Me.objSplineInterpolation_RC_UP = New SplineInterpolation(nVertex_RC_UP, listSig, listB)
                    Me.objSplineInterpolation_RPhai_UP = New SplineInterpolation(nVertex_RC_UP, listSig, listBPhai)
                End If

                ' The AoA lists are built directly from the count with no guard. The count must
                ' match the array, as noted on the count fields.
                Dim listX_AoA_DWN As List(Of Double) = New List(Of Double)
                Dim list_Y_AoA_DWN As List(Of Double) = New List(Of Double)

                For i As Integer = 0 To nVertex_AoA_DWN - 1
                    listX_AoA_DWN.Add(CDbl(pVertex_AoA_DWN(i).X))
                    list_Y_AoA_DWN.Add(CDbl(pVertex_AoA_DWN(i).Y))
                Next
                ' Built with the same X/Y layout as the other 2D tables. A count of zero gives a
                ' spline with no points.
                Me.objSplineInterpolation_AoA_DWN = New SplineInterpolation(nVertex_AoA_DWN, listX_AoA_DWN, list_Y_AoA_DWN)

                Dim listX_AoA_Up As List(Of Double) = New List(Of Double)
                Dim list_Y_AoA_Up As List(Of Double) = New List(Of Double)

                ' Up table, handled exactly as the down table.
                For i As Integer = 0 To nVertex_AoA_Up - 1
                    listX_AoA_Up.Add(CDbl(pVertex_AoA_Up(i).X))
                    list_Y_AoA_Up.Add(CDbl(pVertex_AoA_Up(i).Y))
                Next
                ' Last step, so a failure in the AoA_Up loop leaves every earlier spline already
                ' rebuilt and only this one unchanged.
                Me.objSplineInterpolation_AoA_Up = New SplineInterpolation(nVertex_AoA_Up, listX_AoA_Up, list_Y_AoA_Up)

            End Sub
        End Structure


#End Region

#End Region

    End Class

End Namespace
