' Holds the drawing settings for one circle on top of the key, name and product data kept by
' TemplateBase: whether it is filled, its fill color, and whether and how much it is transparent.
' Every constructor either starts from the field defaults (filled, black, opaque, transparency
' value 1) or copies another template through MemberCopy and may then replace its key and name.
' Setters report changes through MarkAsNeedingSaving, so save tracking stays current.
' HasDefaultSettings and ApplyDefaultSettings test for and restore those same field defaults, and
' the = operator compares the base data first and then each of the four fields.
Imports System.Drawing
Imports SYMENIA.CalroTec
Imports SYMENIA.View

Namespace View
<Serializable()>
Public Class CircleViewTemplate
    Inherits TemplateBase

    Private _filled As Boolean = True
    Private _fillColor As Color = Color.Black
    Private _transparent As Boolean = False
    Private _transparencyValue As Single = 1

    Public Sub New()
    End Sub

    Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, circleKey As Integer)
        MyBase.New(product, circleKey)
    End Sub

    Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, circleKey As Integer, name As String)
        MyBase.New(product, circleKey, name)
    End Sub

    Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, circleKey As Integer, name As String, fillColor As Color)
        MyBase.New(product, circleKey, name)
        _fillColor = fillColor
    End Sub

    Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, circleKey As Integer, name As String, filled As Boolean, fillColor As Color)
        MyBase.New(product, circleKey, name)
        _filled = filled
        _fillColor = fillColor
    End Sub

    ''' <summary>
    ''' Passing a transparency value always turns Transparent on, whatever that value is.
    ''' </summary>
    Public Sub New(product() As GlobalSettings.SYMENIA_SOFTWARE, circleKey As Integer, name As String, filled As Boolean, fillColor As Color, transparencyValue As Single)
        MyBase.New(product, circleKey, name)
        _filled = filled
        _fillColor = fillColor
        _transparent = True
        _transparencyValue = transparencyValue
    End Sub

    Public Sub New(s As CircleViewTemplate)
        MemberCopy(s)
    End Sub

    ''' <summary>
    ''' The key is set after MemberCopy, so it replaces the key copied from s while every other
    ''' setting stays as copied.
    ''' </summary>
    Public Sub New(circleKey As Integer, s As CircleViewTemplate)
        MemberCopy(s)
        Key = circleKey
    End Sub

    Public Sub New(circleKey As Integer, templateName As String, s As CircleViewTemplate)
        MemberCopy(s)
        Key = circleKey
        Name = templateName
    End Sub

    Public Property Filled() As Boolean
        Get
            Return _filled
        End Get
        Set(value As Boolean)
            If _filled <> value Then
                _filled = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Color is left out of XML serialization here and written instead through XMLFillColor under
    ''' the element name FillColor.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property FillColor() As Color
        Get
            Return _fillColor
        End Get
        Set(value As Color)
            ' Unlike the other setters, this one marks the template as changed even when the new
            ' color equals the old one.
            _fillColor = value
            MarkAsNeedingSaving()
        End Set
    End Property

    ''' <summary>
    ''' Converts the color to and from text with the Utilities conversion helpers, so the fill color
    ''' survives an XML round trip.
    ''' </summary>
    <Xml.Serialization.XmlElement("FillColor")>
    Public Property XMLFillColor() As String
        Get
            Return Utilities.Conversion.ColorToString(_fillColor)
        End Get
        Set(value As String)
            _fillColor = Utilities.Conversion.StringToColor(value)
            MarkAsNeedingSaving()
        End Set
    End Property

    Public Property Transparent() As Boolean
        Get
            Return _transparent
        End Get
        Set(value As Boolean)
            If _transparent <> value Then
                _transparent = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Property TransparencyValue() As Single
        Get
            Return _transparencyValue
        End Get
        Set(value As Single)
            If _transparencyValue <> value Then
                _transparencyValue = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Public Function HasDefaultSettings() As Boolean
        ' The four checks match the field initializers exactly, so a template that was built with
        ' a key and name only reports True until one setting changes.
        Return _filled AndAlso _fillColor = Color.Black AndAlso Not _transparent AndAlso _transparencyValue = 1
    End Function

    ''' <summary>
    ''' Marks the template as needing saving, so this reset is tracked as an unsaved change.
    ''' </summary>
    Public Sub ApplyDefaultSettings()
        _filled = True
        _fillColor = Color.Black
        _transparent = False
        _transparencyValue = 1
        MarkAsNeedingSaving()
    End Sub

    Public Shared Operator =(l As CircleViewTemplate, r As CircleViewTemplate) As Boolean
        ' Compares the TemplateBase part first, so templates whose shared base data differ are
        ' unequal before any circle setting is looked at.
        If CType(l, TemplateBase) <> CType(r, TemplateBase) Then
            Return False
        ElseIf l._filled <> r._filled Then
            Return False
        ElseIf l._fillColor <> r._fillColor Then
            Return False
        ElseIf l._transparent <> r._transparent Then
            Return False
        ElseIf l._transparencyValue <> r._transparencyValue Then
            Return False
        Else
            Return True
        End If
    End Operator

    Public Shared Operator <>(val1 As CircleViewTemplate, val2 As CircleViewTemplate) As Boolean
        Return Not (val1 = val2)
    End Operator

    Public Overrides Sub MemberCopy(obj As Object)
        ' Copying an object onto itself returns at once and changes nothing.
        If Object.ReferenceEquals(Me, obj) Then
            Exit Sub
        End If

        ' The base data is copied before the circle fields, so a copy carries the source's key and
        ' name as well as its drawing settings.
        MyBase.MemberCopy(obj)
        Dim s As CircleViewTemplate = CType(obj, CircleViewTemplate)

        _filled = s._filled
        _fillColor = s._fillColor
        _transparent = s._transparent
        _transparencyValue = s._transparencyValue
    End Sub

    Public Overridable Sub Validate()
    End Sub
End Class
End Namespace
