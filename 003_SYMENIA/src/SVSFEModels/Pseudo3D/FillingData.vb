' Holds one stage of a filling schedule: its start time, duration, rate and action type, plus keys
' to a soil and a surface. It derives the end time, total volume and stage-type tests from those
' fields. Copies are made field by field through MemberCopy, which both Clone and DeepCopy use.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions.CloneExtensions

Namespace SVSFEModels.Pseudo3D

	<Serializable()> Public Class FillingData
        Implements IDeepCopy

        Public Sub New()

        End Sub

        ''' <summary>
        ''' surface_slope and deposition_points_key are not set by this constructor and keep their
        ''' defaults of 0 and -1.
        ''' </summary>
        Public Sub New(n As String, t As Double, d As Double, v As Double, a As Pseudo3DModelSettings.StageActionType,
                       surfaceID As Integer, soilID As Integer, surfKey As Integer)

            fdname = n
            time = t
            duration = d
            vol = v

            actionType = a
            soilKey = soilID
            surfaceKey = surfKey

        End Sub

        Public fdname As String = Nothing
        Public time As Double = 0
        Public duration As Double = 0
        Public vol As Double = 0
        Public actionType As Pseudo3DModelSettings.StageActionType
        Public surface_slope As Double = 0
        Public deposition_points_key As Integer = -1
        Public soilKey As Integer = -1
        Public surfaceKey As Integer = -1

        Public ReadOnly Property EndTime() As Double
            Get
                Return time + duration
            End Get
        End Property

        ''' <summary>
        ''' vol is multiplied by duration, so it acts as a rate per unit time; vol 10 over duration
        ''' 3 gives 30.
        ''' </summary>
        Public ReadOnly Property Volume() As Double
            Get
                Return vol * duration
            End Get
        End Property

        Public ReadOnly Property isConstructionStage As Boolean
            Get
                Return actionType = Pseudo3DModelSettings.StageActionType.FILLING
            End Get
        End Property

        Public ReadOnly Property isSurfaceFilling As Boolean
            Get
                ' A negative surfaceKey (default -1) makes this False even for a filling stage.
                Return (actionType = Pseudo3DModelSettings.StageActionType.FILLING) AndAlso (surfaceKey >= 0)
            End Get
        End Property

#Region " Implements IDeepCopy"

        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Return Me.Clone()
        End Function

        Public Function Clone() As FillingData

            Dim newEntity As New FillingData()
            newEntity.MemberCopy(Me)
            Return newEntity

        End Function

        ''' <summary>
        ''' Copies every field declared above. A field added to the class must also be added here,
        ''' or copies will carry its default value.
        ''' </summary>
        Public Sub MemberCopy(ByVal entity As FillingData)

            With entity
                Me.fdname = .fdname
                Me.time = .time
                Me.duration = .duration
                Me.vol = .vol
                Me.actionType = .actionType
                Me.surface_slope = .surface_slope
                Me.deposition_points_key = .deposition_points_key
                Me.soilKey = .soilKey
                Me.surfaceKey = .surfaceKey
            End With
        End Sub

#End Region


    End Class

End Namespace
