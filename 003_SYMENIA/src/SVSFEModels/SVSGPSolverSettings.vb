' Holds solver settings: convergence tolerances for displacement, water head and temperature, a
' relaxation factor, iteration and time-step limits, and a set of on/off switches. Each setting is
' a plain read/write property with no validation or change tracking. The constructor fills in the
' tolerances, the relaxation factor and ifTextOut, while the time increments and MaximumIteration
' stay 0 until a caller sets them. Other code reaches the object through the AcceptsVisitors
' interface, whose Accept hands it to the visitor.
Imports CytaDex.SVCry
Imports SVSOLVER.SYMENIA.SVCommon
Imports SYMENIA.CalroTec.Core.ExtensionMethods
Imports SYMENIA.CalroTec.Utilities.Conversion
Namespace SVSFEModels
<Serializable()> Public Class SVSGPSolverSettings
    Implements AcceptsVisitors

    ''' <summary>
    ''' The tolerances are Single, so a value such as 0.000001 is stored as the nearest
    ''' single-precision number rather than exactly.
    ''' </summary>
    Private _Tolerance_Disp As Single
    Private _Tolerance_WaterHead As Single
    Private _Tolerance_Temperature As Single
    ''' <summary>
    ''' Unlike the numeric settings, these switches take their defaults from initializers:
    ''' StopAfterMaxIterConv, StagedMinTimeStep and AutoTimeStep start True, and the rest start
    ''' False.
    ''' </summary>
    Private _blnbStopAfterMaxIterConv As Boolean = True
    Private _blnMassLumping As Boolean = False
    Private _blnOutputAllSteps As Boolean = False
    Private _RelaxationFactor As Single
    Private _StagedMinTimeStep As Boolean = True
    Private _AutoTimeStep As Boolean = True
    Private _ifTextOut As Integer
    Private _bSatInit As Boolean = False
    ''' <summary>
    ''' The time increments default to 0. TimeIncrementsSet is a separate flag that callers must set
    ''' themselves, because assigning these values never changes it.
    ''' </summary>
    Private _initialTimeIncrement As Double
    Private _minTimeIncrement As Double
    Private _maxTimeIncrement As Double
    Private _maximumIteration As Integer
    Private _blnTimeIncrementsSet As Boolean = False
    Private _blnAdvancedTimeConvergence As Boolean = False
    Private _blnShowAdvancedTimeConvergence As Boolean = False

    ''' <summary>
    ''' Only the tolerances, the relaxation factor and ifTextOut get values here; temperature
    ''' converges at 0.1, while water head and displacement use the much tighter 0.000001.
    ''' </summary>
    Public Sub New()
        _Tolerance_Temperature = 0.1
        _Tolerance_WaterHead = 0.000001
        _Tolerance_Disp = 0.000001
        _RelaxationFactor = 0.5
        _ifTextOut = 3
    End Sub

    Public Property StopAfterMaxIterConv() As Boolean
        Get
            Return _blnbStopAfterMaxIterConv
        End Get
        Set(value As Boolean)
            _blnbStopAfterMaxIterConv = value
        End Set
    End Property

    Public Property Tolerance_Displacment() As Single
        Get
            Return _Tolerance_Disp
        End Get
        Set(ByVal value As Single)
            _Tolerance_Disp = value
        End Set
    End Property

    Public Property Tolerance_WaterHead() As Single
        Get
            Return _Tolerance_WaterHead
        End Get
        Set(ByVal value As Single)
            _Tolerance_WaterHead = value
        End Set
    End Property

    Public Property Tolerance_Temperature() As Single
        Get
            Return _Tolerance_Temperature
        End Get
        Set(ByVal value As Single)
            _Tolerance_Temperature = value
        End Set
    End Property

    Public Property MassLumping() As Boolean
        Get
            Return _blnMassLumping
        End Get
        Set(ByVal value As Boolean)
            _blnMassLumping = value
        End Set
    End Property

    Public Property OutputAll() As Boolean
        Get
            Return _blnOutputAllSteps
        End Get
        Set(value As Boolean)
            _blnOutputAllSteps = value
        End Set
    End Property

    Public Property RelaxationFactor() As Single
        Get
            Return _RelaxationFactor
        End Get
        Set(ByVal value As Single)
            _RelaxationFactor = value
        End Set
    End Property

    Public Property StagedMinTimeStep() As Boolean
        Get
            Return _StagedMinTimeStep
        End Get
        Set(value As Boolean)
            _StagedMinTimeStep = value
        End Set
    End Property

    Public Property AutoTimeStep() As Boolean
        Get
            Return _AutoTimeStep
        End Get
        Set(value As Boolean)
            _AutoTimeStep = value
        End Set
    End Property

    Public Property ifTextOut() As Integer
        Get
            Return _ifTextOut
        End Get
        Set(value As Integer)
            _ifTextOut = value
        End Set
    End Property

    Public Property bSatInit() As Boolean
        Get
            Return _bSatInit
        End Get
        Set(value As Boolean)
            _bSatInit = value
        End Set
    End Property

    Public Property InitialTimeIncrement() As Double
        Get
            Return _initialTimeIncrement
        End Get
        Set(value As Double)
            _initialTimeIncrement = value
        End Set
    End Property

    Public Property MinimumTimeIncrement() As Double
        Get
            Return _minTimeIncrement
        End Get
        Set(value As Double)
            _minTimeIncrement = value
        End Set
    End Property

    Public Property MaximumTimeIncrement() As Double
        Get
            Return _maxTimeIncrement
        End Get
        Set(value As Double)
            _maxTimeIncrement = value
        End Set
    End Property

    Public Property MaximumIteration() As Integer
        Get
            Return _maximumIteration
        End Get
        Set(value As Integer)
            _maximumIteration = value
        End Set
    End Property

    Public Property AdvancedTimeConvergence() As Boolean
        Get
            Return _blnAdvancedTimeConvergence
        End Get
        Set(value As Boolean)
            _blnAdvancedTimeConvergence = value
        End Set
    End Property

    Public Property ShowAdvancedTimeConvergence() As Boolean
        Get
            Return _blnShowAdvancedTimeConvergence
        End Get
        Set(value As Boolean)
            _blnShowAdvancedTimeConvergence = value
        End Set
    End Property

    Public Property TimeIncrementsSet() As Boolean
        Get
            Return _blnTimeIncrementsSet
        End Get
        Set(value As Boolean)
            _blnTimeIncrementsSet = value
        End Set
    End Property

    ''' <summary>
    ''' Passes this object to visitor.Visit, so the visitor decides what to do with these settings.
    ''' </summary>
    Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub

End Class

End Namespace
