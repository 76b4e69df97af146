Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels

Namespace SYMENIAEntities
  ''' <summary>
  ''' Holds the text and font template shared by callouts. Derived classes add their own geometry
  ''' and templates.
  ''' </summary>
  <Serializable()>
  Public MustInherit Class ArtCalloutBase
    Inherits ArtEntityBase

#Region "Fields"

    ' the callout text
    Private _text As String

    ' the callout font template
    Private _fontTemplate As Integer = -1

#End Region

#Region "Constructors"

    Sub New()
      ' do nothing
    End Sub

    Public Sub New(ByVal key As Integer, name As String, canvasKey As Integer, text As String)
      MyBase.New(key, name, canvasKey)
      _text = text
    End Sub


#End Region

#Region "Properties"

    ''' <summary>
    ''' Sets or gets the text to show for this entity.
    ''' </summary>
    Public Property Text As String
      Get
        Return _text
      End Get
      Set(value As String)
        ' VB string comparison treats Nothing and "" as equal, so switching between them does not
        ' mark the entity as needing saving.
        If _text <> value Then
          _text = value
          Me.MarkAsNeedingSaving()
        End If
      End Set
    End Property

    ''' <summary>
    ''' Sets or gets this entities callout font template.
    ''' </summary>
    Public Property FontTemplate As Integer
      Get
        Return _fontTemplate
      End Get
      Set(value As Integer)
        If _fontTemplate = value Then Exit Property
        _fontTemplate = value
        Me.MarkAsNeedingSaving()
      End Set
    End Property

#End Region

#Region "Core Entity Methods"

    ''' <summary>
    ''' Overridden to make a member by member copy of this entity.
    ''' </summary>
    ''' <param name="entity">The entity to copy.</param>
    Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
      MyBase.MemberCopy(entity)
      Dim a1 As ArtCalloutBase = entity
      _text = a1._text
      _fontTemplate = a1._fontTemplate
    End Sub

    Public Overrides Sub Validate()
      ' -1 means unset, and 181 is stored as a plain template key. The field is assigned directly,
      ' so filling the default does not mark the entity as needing saving.
      If _fontTemplate = -1 Then
        ' this value represents the font template to use when creating a callout without user defined options,
        ' the user is given the option to use the last params or define them each time they create a callout, so 
        ' this is given a constant value
        _fontTemplate = 181
      End If

      ' Runs after the default is filled, so the base class never sees -1.
      MyBase.Validate()

    End Sub

#End Region

  End Class
End Namespace
