Namespace TalbeNo
    ''' <summary>
    ''' Under binary serialisation the private field names form the stored shape, so renaming them
    ''' breaks reading saved controls.
    ''' </summary>
    <Serializable()>
    Public Class SeismicAnalysisControls
        ''' <summary>
        ''' Defaults here apply only to objects built with New; binary deserialisation restores
        ''' every field from the stream without running these initialisers or the constructor.
        ''' </summary>
        Private m_analysisMethod As String = "Newmark"
        Private m_Newmark_Delta As Double = 0.5
        Private m_Newmark_Alfa As Double = 0.25
        Private m_Wilson_Cita As Double = 1.4
        Private m_dampingRatio As Double = 0.01

        ''' <summary>
        ''' These three stay at zero until the constructor assigns them, so a new object starts with
        ''' 0.5, 1.0 and 0.05.
        ''' </summary>
        Private m_minfrequency As Double
        Private m_maxfrequency As Double
        Private m_HHTAlpha As Double

        ''' <summary>
        ''' These three have no field initialiser; the other fields are set by their declarations.
        ''' </summary>
        Public Sub New()
            ' Assigning through the property setters has the same effect as writing the fields,
            ' since each setter only stores the value, so these three lines can run in any order.
            HHTAlpha = 0.05
            Minfrequency = 0.5
            Maxfrequency = 1.0
        End Sub

        Public Property AnalysisMethod As String
            Get
                ' Assigning to the property's own name sets the getter's return value, the same
                ' pattern every getter below uses.
                AnalysisMethod = m_analysisMethod
            End Get
            Set(value As String)
                ' Any string is stored as given, Nothing included; nothing in this class limits it
                ' to the default or to another method name.
                m_analysisMethod = value
            End Set
        End Property
        Public Property NewmarkDelta As Double
            Get
                NewmarkDelta = m_Newmark_Delta
            End Get
            Set(value As Double)
                m_Newmark_Delta = value
            End Set
        End Property
        Public Property NewmarkAlfa As Double
            Get
                NewmarkAlfa = m_Newmark_Alfa
            End Get
            Set(value As Double)
                m_Newmark_Alfa = value
            End Set
        End Property
        Public Property WilsonCita As Double
            Get
                WilsonCita = m_Wilson_Cita
            End Get
            Set(value As Double)
                m_Wilson_Cita = value
            End Set
        End Property
        Public Property DampingRatio As Double
            Get
                DampingRatio = m_dampingRatio
            End Get
            Set(value As Double)
                m_dampingRatio = value
            End Set
        End Property

        ''' <summary>
        ''' Setters do no checking, and nothing here keeps Minfrequency below Maxfrequency.
        ''' </summary>
        Public Property Minfrequency As Double
            Get
                Minfrequency = m_minfrequency
            End Get
            Set(value As Double)
                m_minfrequency = value
            End Set
        End Property
        Public Property Maxfrequency As Double
            Get
                Maxfrequency = m_maxfrequency
            End Get
            Set(value As Double)
                m_maxfrequency = value
            End Set
        End Property
        ''' <summary>
        ''' HHTAlpha, like the other Double properties, accepts any value, zero or negative
        ''' included, with no range check.
        ''' </summary>
        Public Property HHTAlpha As Double
            Get
                HHTAlpha = m_HHTAlpha
            End Get
            Set(value As Double)
                m_HHTAlpha = value
            End Set
        End Property


    End Class
End Namespace
