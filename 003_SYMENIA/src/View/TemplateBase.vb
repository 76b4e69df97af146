Imports System.Xml.Serialization

Namespace View

    ''' <summary>
    ''' Base Class for Graph Templates
    ''' </summary>
    <Serializable()>
    Public Class TemplateBase
        ''' <summary>
        ''' Novalue for Key initialization
        ''' </summary>
        Protected Const INVALID_KEY As Integer = -1

        ''' <summary>
        ''' Graph Templates are identified by their key a key less than KEY_BASE represents a Report Template, Equal or above represents a custom template
        ''' </summary>
        Protected Const KEY_BASE As Integer = 100000

        ''' <summary>
        ''' Change occured but has not yet been saved out.
        ''' </summary>
        Private _notSaved As Boolean = True

        ''' <summary>
        ''' Key of the template
        ''' </summary>
        Private _key As Integer = INVALID_KEY

        ''' <summary>
        ''' Name of the template
        ''' </summary>
        Private _name As String = ""

        ''' <summary>
        ''' Program list for what softwares this pertains to.
        ''' </summary>
        Private _product As GlobalSettings.SYMENIA_SOFTWARE()

        ''' <summary>
        ''' Initialize an empty template.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Initialize a template with a specific key.
        ''' </summary>
        ''' <param name="product">
        ''' List of products that use this template.
        ''' </param>
        ''' <param name="pointKey">
        ''' Key that will identify this template.
        ''' </param>
        Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal pointKey As Integer)
            ' The array reference is stored as given.
            _product = product
            _key = pointKey
        End Sub

        ''' <summary>
        ''' Initialize the template name and key.
        ''' </summary>
        ''' <param name="product">
        ''' List of products that use this template.
        ''' </param>
        ''' <param name="pointKey">
        ''' Key for the template.
        ''' </param>
        ''' <param name="name">
        ''' Name for the template.
        ''' </param>
        Sub New(ByVal product As GlobalSettings.SYMENIA_SOFTWARE(), ByVal pointKey As Integer, ByVal name As String)
            _product = product
            _key = pointKey
            _name = name
        End Sub

        ''' <summary>
        ''' Accessor for the Key.
        ''' </summary>
        <XmlIgnore()>
        Property Key() As Integer
            Get
                Return _key
            End Get
            Set(value As Integer)
                ' Assigning the same value does not mark the template unsaved.
                If _key <> value Then
                    _key = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Needed for XML serialization. If we have a simple data type, serialization will force the value into the xml file even if it is the same as the value initiated in the constructor.
        ''' We want to keep the xml file as small as possible hence we want to exclude these values if they don't change from the constructor.
        ''' </summary>
        <System.Xml.Serialization.XmlAttribute("Key")>
        Property XMLKey() As String
            Get
                ' The literal -1 matches INVALID_KEY. Returning Nothing leaves the Key attribute
                ' out of the XML, so an unset key is not written.
                If _key = -1 Then
                    Return Nothing
                Else
                    Return _key.ToString
                End If
            End Get
            Set(value As String)
                Dim key = -1
                ' A missing or unparsable attribute sets the key back to -1 instead of keeping the
                ' previous value. Key itself is XmlIgnore, so this attribute is its only path
                ' through XML serialization.
                If Integer.TryParse(value, key) Then
                    If _key <> key Then
                        _key = key

                        MarkAsNeedingSaving()
                    End If
                Else
                    If _key <> -1 Then
                        _key = -1

                        MarkAsNeedingSaving()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Accessor for the Name.
        ''' </summary>
        Property Name() As String
            Get
                Return _name
            End Get
            Set(value As String)
                If _name <> value Then
                    _name = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Is this template a valid entry.
        ''' </summary>
        <XmlIgnore()>
        ReadOnly Property IsKeyValid() As Boolean
            Get
                Return IsTemplateKeyValid(_key)
            End Get
        End Property

        ''' <summary>
        ''' Is this a template key that refers to a report template.
        ''' </summary>
        <XmlIgnore()>
        ReadOnly Property IsKeyReport() As Boolean
            Get
                Return IsTemplateKeyReport(_key)
            End Get
        End Property

        ''' <summary>
        ''' Is this a template key that refers to a custom template.
        ''' </summary>
        <XmlIgnore()>
        ReadOnly Property IsKeyCustom() As Boolean
            Get
                Return IsTemplateKeyCustom(_key)
            End Get
        End Property

        ''' <summary>
        ''' Checks if the key of the template is associated with the current product.
        ''' </summary>
        <XmlIgnore()>
        ReadOnly Property RelevantForProduct As Boolean
            Get
                ' A missing or empty product list makes the template relevant to every product.
                If (_product Is Nothing) OrElse (_product.Length = 0) Then
                    'if no products specified, assume the item is relevant everywhere
                    Return True
                End If

                For n As Integer = 0 To _product.Length - 1
                    'don't want to break the xml file so List IDs in SYMENIA_SOFTWARE cannot change
                    Select Case GlobalSettings.SoftwareID
                        ' Every product in this group uses templates listed for LANROREN.
                        ' SVDESIGNER and TAILINGSPLANNER match only their own entries. Any other
                        ' SoftwareID matches nothing, so only templates with no product list apply
                        ' to it.
                        Case GlobalSettings.SYMENIA_SOFTWARE.ACUMESH, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND, GlobalSettings.SYMENIA_SOFTWARE.LANROREN, GlobalSettings.SYMENIA_SOFTWARE.EVNERA, GlobalSettings.SYMENIA_SOFTWARE.RENLELOR
                            If _product(n) = GlobalSettings.SYMENIA_SOFTWARE.LANROREN Then
                                Return True
                            End If
                        Case GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER
                            If _product(n) = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                                Return True
                            End If
                        Case GlobalSettings.SYMENIA_SOFTWARE.TAILINGSPLANNER
                            If _product(n) = GlobalSettings.SYMENIA_SOFTWARE.TAILINGSPLANNER Then
                                Return True
                            End If
                    End Select
                Next

                'the template is not set up for the current product
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the template has changes that have not been saved.
        ''' </summary>
        <XmlIgnore()>
        Overridable ReadOnly Property NeedsSaving() As Boolean
            Get
                ' A new template starts unsaved until MarkAsSaved is called.
                Return _notSaved
            End Get
        End Property

        ''' <summary>
        ''' Determines if a key is valid for a template
        ''' </summary>
        ''' <param name="key">Key to be checked</param>
        ''' <returns>True if the key is valid, false otherwise.</returns>
        Shared Function IsTemplateKeyValid(ByVal key As Integer) As Boolean
            Return key <> INVALID_KEY
        End Function

        ''' <summary>
        ''' Determines if a key is a report template
        ''' </summary>
        '''<param name="key">Key to be checked</param>
        ''' <returns>True if the key is valid and a report template, false otherwise.</returns>
        Shared Function IsTemplateKeyReport(ByVal key As Integer) As Boolean
            ' Key ranges: -1 is invalid, 0 to 99999 is a report template, and 100000 and up is
            ' custom. Keys below -1 count as valid but are neither report nor custom.
            Return (key < KEY_BASE) AndAlso (key > INVALID_KEY)
        End Function

        ''' <summary>
        ''' Determines if a key is a custom template
        ''' </summary>
        ''' <param name="key">Key to be checked</param>
        ''' <returns>True if the key is valid and a custom template, false otherwise.</returns>
        Shared Function IsTemplateKeyCustom(ByVal key As Integer) As Boolean
            Return key >= KEY_BASE
        End Function

        ''' <summary>
        ''' Marks the template as saved.
        ''' </summary>
        Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Any modifications we make to oneself or any classes owned by oneself must endeavor to mark one as having changes that have not yet been
        ''' saved out.
        ''' </summary>
        Protected Sub MarkAsNeedingSaving()
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Equality Comparer.
        ''' </summary>
        ''' <param name="l"></param>
        ''' <param name="r"></param>
        ''' <returns>True if both params are equal.</returns>
        Public Shared Operator =(ByVal l As TemplateBase, ByVal r As TemplateBase) As Boolean
            If (l Is r) Then
                'reference objects
                Return True
            ElseIf (l Is Nothing) OrElse (r Is Nothing) Then
                'one is null object
                Return False
            End If

            ' Only key and name are compared. The product list and saved state are ignored, so a
            ' template with a different product list still compares equal. Two Nothing values are
            ' equal through the Is check.
            If (Not l._key = r._key) Then
                'key values are unequal
                Return False
            ElseIf (l._name <> r._name) Then
                'names are unequal
                Return False
            End If

            'all basic values are equal, assume that everything else matches now
            Return True
        End Operator

        ''' <summary>
        ''' Inequality Comparer.
        ''' </summary>
        ''' <param name="val1"></param>
        ''' <param name="val2"></param>
        ''' <returns>True if both params do not match</returns>
        Public Shared Operator <>(ByVal val1 As TemplateBase, ByVal val2 As TemplateBase) As Boolean
            Return Not (val1 = val2)
        End Operator

        ''' <summary>
        ''' Public method used to copy this class.
        ''' </summary>
        ''' <param name="obj">The class that needs to be copied.</param>
        Overridable Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                Dim l As TemplateBase = DirectCast(obj, TemplateBase)

                ' The product array is shared, not cloned, so changing its elements affects both
                ' templates. Fields are set directly, so the saved flag is left as it was.
                _product = l._product
                _key = l._key
                _name = l._name
            End If
        End Sub

    End Class

End Namespace
