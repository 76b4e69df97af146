' Holds which permeability reduction method a material uses, along with settings objects for the
' Jame and SWCC-based approaches and a positive transition width. The two approach getters create
' their object on first read, so callers, including Validate, never receive Nothing from them.
' Validate passes the material name to whichever approach matches the selected method.
Namespace SVSFEModels.Materials.SVHeat

    <Serializable>
    Public Class PermReductionProperties
        Public Const VAR_HYDRO_K_REDUCED_FACTOR As String = "hydroK_ReducedFactor"
        Private permMethod As PERM_REDUCTION_METHOD
        Private jameApproach As JamePermReduction
        Private swccBasedPermAppoach As SWCCBasedPermReduction
        Private _TransitionWidth As Double
        Public Const DefaultPermReductionTransitionWidth As Double = 0.001

        ''' <summary>
        ''' Values not greater than zero, or NaN, fall back to DefaultPermReductionTransitionWidth,
        ''' so the width stays positive.
        ''' </summary>
        Public Property TransitionWidth As Double
            Get
                Return _TransitionWidth
            End Get
            Set(value As Double)
                _TransitionWidth = value
                If Not IsTransitionWidthValid() Then
                    _TransitionWidth = DefaultPermReductionTransitionWidth
                End If
            End Set
        End Property

        Public Function IsTransitionWidthValid() As Boolean
            Return TransitionWidth > 0
        End Function

        Public Sub New()
            permMethod = PERM_REDUCTION_METHOD.JameMethod
            _TransitionWidth = DefaultPermReductionTransitionWidth
        End Sub

        Public Property PermReductionMethod As PERM_REDUCTION_METHOD
            Get
                Return permMethod
            End Get
            Set(value As PERM_REDUCTION_METHOD)
                permMethod = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing is allowed; the next read then builds a fresh default
        ''' JamePermReduction, so any earlier settings are gone.
        ''' </summary>
        Public Property PermReductionJameApproach As JamePermReduction
            Get
                If jameApproach Is Nothing Then
                    jameApproach = New JamePermReduction()
                End If
                Return jameApproach
            End Get
            Set(value As JamePermReduction)
                jameApproach = value
            End Set
        End Property

        ''' <summary>
        ''' Behaves like the Jame property: it is created on first read and rebuilt after Nothing is
        ''' assigned.
        ''' </summary>
        Public Property PermReductionSwccAppoach As SWCCBasedPermReduction
            Get
                If swccBasedPermAppoach Is Nothing Then
                    swccBasedPermAppoach = New SWCCBasedPermReduction()
                End If
                Return swccBasedPermAppoach
            End Get
            Set(value As SWCCBasedPermReduction)
                swccBasedPermAppoach = value
            End Set
        End Property

        ''' <summary>
        ''' Only the selected approach is checked, so invalid settings in the other one do not fail
        ''' this call; any other method value counts as valid.
        ''' </summary>
        Public Function Validate(materialName As String) As Boolean
            Dim result As Boolean
            If permMethod = PERM_REDUCTION_METHOD.JameMethod Then
                result = PermReductionJameApproach.Validate(materialName)
            ElseIf permMethod = PERM_REDUCTION_METHOD.swccMethod Then
                result = PermReductionSwccAppoach.Validate(materialName)
            Else
                result = True
            End If
            Return result
        End Function
    End Class

End Namespace
