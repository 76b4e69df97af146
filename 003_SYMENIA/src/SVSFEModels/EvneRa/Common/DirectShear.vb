' Holds the recorded results of one direct shear test for a soil, keyed by the soil's GUID and ID,
' as a serializable record that a visitor can walk. Numeric results start at Double.MinValue,
' which the class uses as its not-set marker. Every Double setter turns NaN and negative infinity
' back into that marker through IsDoubleValueValid. Copying goes through MemberCopy, which the
' copy constructor also uses, so a new field must be added there or copies will quietly keep its
' default.
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVAirFlow

Namespace SVSFEModels.EvneRa.Common

    ''' <summary>
    ''' Marked Serializable so binary serialization of an enclosing object graph can include it, and
    ''' it implements AcceptsVisitors so a visitor reaches it through Accept.
    ''' </summary>
    <Serializable> Public Class DirectShear
        Implements AcceptsVisitors
        ' --------- Shear Testing State ----------
        Private _SoilGUID As Guid = Guid.Empty
        Private _SoilID As String = ""

        ''' <summary>
        ''' Free-text fields default to empty strings rather than Nothing, so readers can use them
        ''' without a null check.
        ''' </summary>
        Private _Shear_Test_Method As String = "" ' Peak Strength 
        Private _Shear_Technician As String = ""
        Private _Shear_Lab_Notes As String = ""
        ''' <summary>
        ''' Captured when the object is constructed, so a default-constructed record carries its
        ''' creation time until Shear_Test_Date is set or MemberCopy overwrites it.
        ''' </summary>
        Private _Shear_Test_Date As DateTime = DateTime.Now
        ''' <summary>
        ''' Double.MinValue marks a numeric result as not yet entered. Callers must test for it
        ''' before doing arithmetic, because it is a real, very large negative number.
        ''' </summary>
        Private _Shear_Effective_Angle As Double = Double.MinValue
        Private _Shear_Effective_Cohesion As Double = Double.MinValue
        Private _Direct_Shear_Area As Double = Double.MinValue
        Private _Direct_Shear_Specimen_Height As Double = Double.MinValue
        Private _Shear_Parameter As Double = Double.MinValue
        Private _Shear_Predicted As Boolean = False
        Private _Shear_Error As Double = Double.MinValue
        Private _Shear_Unsat_Error As Double = Double.MinValue
        Private _Shear_Water_Content_Before As Double = Double.MinValue
        Private _Shear_Water_Content_After As Double = Double.MinValue
        Private _Shear_Dry_Density As Double = Double.MinValue
        Private _Ultimate_Shear As Double = Double.MinValue
        Private _Residual_Shear As Double = Double.MinValue


#Region "Constructor"


        ''' <summary>
        ''' Leaves every field at its declared default: empty identifiers, the current time, False
        ''' for the predicted flag and Double.MinValue for every numeric result.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Binds the record to a soil while all test values stay at their defaults.
        ''' </summary>
        Public Sub New(ByVal sGUID As Guid, ByVal sID As String)
            Me._SoilGUID = sGUID
            Me._SoilID = sID
        End Sub
        ''' <summary>
        ''' Copy constructor that relies on MemberCopy, so it fails in the same way when given a
        ''' Nothing source.
        ''' </summary>
        Public Sub New(ByVal s As DirectShear)
            Me.MemberCopy(s)
        End Sub

#End Region

#Region "Member Copy"
        ''' <summary>
        ''' copy from cs file
        ''' </summary>
        ''' <param name="obj">DirectShear type</param>
        ''' <remarks></remarks>
        Public Sub MemberCopy(ByVal obj As Object)
            ' DirectCast throws InvalidCastException when obj is not a DirectShear. A Nothing
            ' argument casts to Nothing, and the first property read below then throws
            ' NullReferenceException.
            Dim mat As DirectShear = DirectCast(obj, DirectShear)
            ' Values are read through the source's getters but written straight to this object's
            ' fields, skipping the setters, so stored values, including Double.MinValue markers,
            ' arrive unchanged.
            Me._SoilGUID = mat.SoilGUID
            Me._SoilID = mat.Soil_ID
            Me._Shear_Test_Method = mat.Shear_Test_Method
            Me._Shear_Technician = mat.Shear_Technician
            Me._Shear_Lab_Notes = mat.Shear_Lab_Notes
            Me._Shear_Test_Date = mat.Shear_Test_Date
            Me._Shear_Effective_Angle = mat.Shear_Effective_Angle
            Me._Shear_Effective_Cohesion = mat.Shear_Effective_Cohesion
            Me._Direct_Shear_Area = mat.Direct_Shear_Area
            Me._Direct_Shear_Specimen_Height = mat.Direct_Shear_Specimen_Height
            Me._Shear_Parameter = mat.Shear_Parameter
            Me._Shear_Predicted = mat.Shear_Predicted
            Me._Shear_Error = mat.Shear_Error
            Me._Shear_Unsat_Error = mat.Shear_Unsat_Error
            Me._Shear_Water_Content_Before = mat.Shear_Water_Content_Before
            Me._Shear_Water_Content_After = mat.Shear_Water_Content_After
            Me._Shear_Dry_Density = mat.Shear_Dry_Density
            Me._Ultimate_Shear = mat.Ultimate_Shear
            Me._Residual_Shear = mat.Residual_Shear
        End Sub

#End Region

#Region "Member Variables"

#Region "Properties"
        Public Property SoilGUID() As Guid
            Get
                Return _SoilGUID
            End Get
            Set(ByVal value As Guid)
                _SoilGUID = value
            End Set
        End Property
        Public Property Soil_ID() As String
            Get
                Return _SoilID
            End Get
            Set(ByVal value As String)
                _SoilID = value
            End Set
        End Property
        Public Property Shear_Test_Method() As String
            Get
                Return _Shear_Test_Method
            End Get
            Set(ByVal value As String)
                _Shear_Test_Method = value
            End Set
        End Property
        Public Property Shear_Technician() As String
            Get
                Return _Shear_Technician
            End Get
            Set(ByVal value As String)
                _Shear_Technician = value
            End Set
        End Property
        Public Property Shear_Lab_Notes() As String
            Get
                Return _Shear_Lab_Notes
            End Get
            Set(ByVal value As String)
                _Shear_Lab_Notes = value
            End Set
        End Property
        Public Property Shear_Test_Date() As DateTime
            Get
                Return _Shear_Test_Date
            End Get
            Set(ByVal value As DateTime)
                _Shear_Test_Date = value
            End Set
        End Property
        ''' <summary>
        ''' Accepts every value except NaN and negative infinity. For example, 12.5, 0,
        ''' Double.MinValue and positive infinity return True, while Double.NegativeInfinity fails d
        ''' &gt;= Double.MinValue and NaN fails the first test.
        ''' </summary>
        Function IsDoubleValueValid(ByVal d As Double) As Boolean
            Return Not Double.IsNaN(d) AndAlso d >= Double.MinValue
        End Function
        ''' <summary>
        ''' No range is enforced, so negative or out-of-range angles and cohesions are stored as
        ''' given.
        ''' </summary>
        Public Property Shear_Effective_Angle() As Double
            Get
                Return _Shear_Effective_Angle
            End Get
            Set(ByVal value As Double)
                ' The value is stored first and then replaced if rejected, so afterwards the field
                ' holds either the given value or Double.MinValue. Each Double property below
                ' repeats this pattern.
                _Shear_Effective_Angle = value
                If Not IsDoubleValueValid(value) Then
                    _Shear_Effective_Angle = Double.MinValue
                End If
            End Set
        End Property
        Public Property Shear_Effective_Cohesion() As Double
            Get
                Return _Shear_Effective_Cohesion
            End Get
            Set(ByVal value As Double)
                _Shear_Effective_Cohesion = value
                If Not IsDoubleValueValid(value) Then
                    _Shear_Effective_Cohesion = Double.MinValue
                End If
            End Set
        End Property
        Public Property Direct_Shear_Area() As Double
            Get
                Return _Direct_Shear_Area
            End Get
            Set(ByVal value As Double)
                _Direct_Shear_Area = value
                If Not IsDoubleValueValid(value) Then
                    _Direct_Shear_Area = Double.MinValue
                End If
            End Set
        End Property
        Public Property Direct_Shear_Specimen_Height() As Double
            Get
                Return _Direct_Shear_Specimen_Height
            End Get
            Set(ByVal value As Double)
                _Direct_Shear_Specimen_Height = value
                If Not IsDoubleValueValid(value) Then
                    _Direct_Shear_Specimen_Height = Double.MinValue
                End If
            End Set
        End Property
        Public Property Shear_Parameter() As Double
            Get
                Return _Shear_Parameter
            End Get
            Set(ByVal value As Double)
                _Shear_Parameter = value
                If Not IsDoubleValueValid(value) Then
                    _Shear_Parameter = Double.MinValue
                End If
            End Set
        End Property
        Public Property Shear_Predicted() As Boolean
            Get
                Return _Shear_Predicted
            End Get
            Set(ByVal value As Boolean)
                _Shear_Predicted = value
            End Set
        End Property
        Public Property Shear_Error() As Double
            Get
                Return _Shear_Error
            End Get
            Set(ByVal value As Double)
                _Shear_Error = value
                If Not IsDoubleValueValid(value) Then
                    _Shear_Error = Double.MinValue
                End If
            End Set
        End Property
        Public Property Shear_Unsat_Error() As Double
            Get
                Return _Shear_Unsat_Error
            End Get
            Set(ByVal value As Double)
                _Shear_Unsat_Error = value
                If Not IsDoubleValueValid(value) Then
                    _Shear_Unsat_Error = Double.MinValue
                End If
            End Set
        End Property
        Public Property Shear_Water_Content_Before() As Double
            Get
                Return _Shear_Water_Content_Before
            End Get
            Set(ByVal value As Double)
                _Shear_Water_Content_Before = value
                If Not IsDoubleValueValid(value) Then
                    _Shear_Water_Content_Before = Double.MinValue
                End If
            End Set
        End Property
        Public Property Shear_Water_Content_After() As Double
            Get
                Return _Shear_Water_Content_After
            End Get
            Set(ByVal value As Double)
                _Shear_Water_Content_After = value
                If Not IsDoubleValueValid(value) Then
                    _Shear_Water_Content_After = Double.MinValue
                End If
            End Set
        End Property
        Public Property Shear_Dry_Density() As Double
            Get
                Return _Shear_Dry_Density
            End Get
            Set(ByVal value As Double)
                _Shear_Dry_Density = value
                If Not IsDoubleValueValid(value) Then
                    _Shear_Dry_Density = Double.MinValue
                End If
            End Set
        End Property
        Public Property Ultimate_Shear() As Double
            Get
                Return _Ultimate_Shear
            End Get
            Set(ByVal value As Double)
                _Ultimate_Shear = value
                If Not IsDoubleValueValid(value) Then
                    _Ultimate_Shear = Double.MinValue
                End If
            End Set
        End Property
        Public Property Residual_Shear() As Double
            Get
                Return _Residual_Shear
            End Get
            Set(ByVal value As Double)
                _Residual_Shear = value
                If Not IsDoubleValueValid(value) Then
                    _Residual_Shear = Double.MinValue
                End If
            End Set
        End Property

#End Region

#End Region


        ''' <summary>
        ''' Hands only this record to the visitor. It has no child objects to pass the visitor to
        ''' first.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class


End Namespace
