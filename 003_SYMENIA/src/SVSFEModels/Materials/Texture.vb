Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Textures are important for classification systems like USDS and USCS.
    ''' This class stores the abbreviations, long names, and a unique ID for 
    ''' each texture in the system.  The complete list of soil textures is stored
    ''' in the database Textures table.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class Texture

        ''' <summary>
        ''' One texture entry from one classification system. System holds the system name ("USDA",
        ''' "USCS" or "AASHTO"), and the filtered lists in Classification match against it.
        ''' </summary>
        Private _texture_id As Integer
        Private _system As String
        Private _texture As String
        Private _abbreviation As String

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Copy Constructor
        ''' </summary>
        ''' <param name="s"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal s As Texture)
            Me.MemberCopy(s)
        End Sub

        ''' <summary>
        ''' Copy the members of class
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <remarks></remarks>
        Public Sub MemberCopy(obj As Object)

            Dim class_source = CType(obj, Texture)

            ' Strings are immutable, so this field-by-field copy fully separates the copy from its
            ' source.
            Me.Texture_ID = class_source._texture_id
            Me._system = class_source._system
            Me._texture = class_source._texture
            Me._abbreviation = class_source._abbreviation

        End Sub

        ''' <summary>
        ''' ensure texture exists
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsValidated() As Boolean

            If IsNumeric(Me.Texture_ID) = False OrElse Me.Texture_ID < 0 Then
                Return False
            End If

            ' In Visual Basic, a string compared with Nothing using = is also equal when it is "".
            ' These checks therefore reject Nothing, empty and whitespace-only values.
            If Me.cla = Nothing OrElse Me.cla.Trim = "" Then
                Return False
            End If

            If Me.Abbreviation = Nothing OrElse Me.Abbreviation.Trim = "" Then
                Return False
            End If

            If Me.System = Nothing OrElse Me.System.Trim = "" Then
                Return False
            End If

            Return True
        End Function

#Region "Properties"

        Public Property Texture_ID() As Integer
            Get
                Return Me._texture_id
            End Get
            Set(ByVal value As Integer)
                Me._texture_id = value
            End Set
        End Property

        Public Property System() As String
            Get
                Return _system
            End Get
            Set(value As String)
                _system = value
            End Set
        End Property

        Public Property cla() As String
            Get
                Return _texture
            End Get
            Set(value As String)
                _texture = value
            End Set
        End Property

        Public Property Abbreviation() As String
            Get
                Return _abbreviation
            End Get
            Set(value As String)
                _abbreviation = value
            End Set
        End Property
#End Region

    End Class

End Namespace
