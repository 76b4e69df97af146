Imports System
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Drawing
Imports System.Windows.Forms


Namespace SYMENIAUtilities
Public Class SVSXMLHelper


    ''' <summary>
    ''' Serializable font description: ToFont rebuilds a Font from only these four fields, so any
    ''' other Font property is lost on a round trip.
    ''' </summary>
    <Serializable()> _
    Public Structure XmlFont
        ' --- constructor (or it's impossible to turn a Font into an XmlFont)
        Sub New(ByVal f As Font)
            ' --- save properties
            FontFamily = f.FontFamily.Name
            ' The unit is kept alongside Size because ToFont reads Size in this unit; a 12-point
            ' font read back as pixels would come out smaller.
            GraphicsUnit = f.Unit
            Size = f.Size
            Style = f.Style
        End Sub
        ' --- all properties are public (or they won't be serialized)
        Public FontFamily As String
        Public GraphicsUnit As GraphicsUnit
        Public Size As Single
        Public Style As FontStyle
        ' --- used to convert from XmlFont to Font
        Public Function ToFont() As Font
            Return New Font(FontFamily, Size, Style, GraphicsUnit)
        End Function
    End Structure

    ''' <summary>
    ''' SerializeFont and DeserializeFont only wrap the XmlFont constructor and ToFont, so callers
    ''' never touch the structure's members directly.
    ''' </summary>
    Public Shared Function SerializeFont(ByVal theFont As Font) As XmlFont
        Return New XmlFont(theFont)
    End Function

    Public Shared Function DeserializeFont(ByVal theXMLFont As XmlFont) As Font
        Return theXMLFont.ToFont
    End Function

    ''' <summary>
    ''' String.Format writes the enum member's name, so the prefix in the stored text is the literal
    ''' word, e.g. "NamedColor:Red".
    ''' </summary>
    <Serializable()> _
    Protected Enum ColorFormat
        NamedColor
        ARGBColor
    End Enum

    Public Shared Function SerializeColor(ByVal theColor As Color) As String
        ' Named colors are stored by name; any other color is stored as four decimal bytes, e.g.
        ' FromArgb(128, 255, 0, 0) becomes "ARGBColor:128:255:0:0".
        If theColor.IsNamedColor Then
            Return String.Format("{0}:{1}", ColorFormat.NamedColor, theColor.Name)
        Else
            Return String.Format("{0}:{1}:{2}:{3}:{4}", ColorFormat.ARGBColor, theColor.A, theColor.R, theColor.G, theColor.B)
        End If
    End Function

    Public Shared Function DeserializeColor(ByVal strColor As String) As Color
        Dim splitstringsArray As String()
        Dim A, R, G, B As Byte
        ' The first colon-separated token picks the format; the short tags "a" and "b" are
        ' accepted as equivalents of the two enum names.
        splitstringsArray = strColor.Split(":"c)
        Select Case splitstringsArray(0)
            Case "NamedColor", "a"
                ' Color.FromName does not fail on an unknown name; it returns a color whose ARGB
                ' is all zero.
                Return Color.FromName(splitstringsArray(1))
            Case "ARGBColor", "b"
                ' Byte.Parse throws on text that is not a number from 0 to 255, and a string with
                ' fewer than five tokens throws on the missing index.
                A = Byte.Parse(splitstringsArray(1))
                R = Byte.Parse(splitstringsArray(2))
                G = Byte.Parse(splitstringsArray(3))
                B = Byte.Parse(splitstringsArray(4))
                Return Color.FromArgb(A, R, G, B)
            Case Else
                ' An unrecognised prefix yields Color.Empty instead of an exception.
                Return Color.Empty
        End Select
    End Function

    ''' <summary>
    ''' Handler for XmlSerializer.UnknownNode: it shows the node's name and text in an error box and
    ''' returns, so deserialization carries on; Nothing fills unused Translate parameters.
    ''' </summary>
    Public Shared Sub serializer_UnknownNode(ByVal sender As Object, ByVal e As XmlNodeEventArgs)
        MessageBox.Show(GlobalSettings.Language.Translate("UnknownNode{param1}{param2}{param3}{param4}NoMoreSupportedInTheNewVersion", e.Name, vbTab, e.Text, System.Environment.NewLine, Nothing), _
                        GlobalSettings.Language.Translate("Loading2", Nothing, Nothing, Nothing, Nothing, Nothing), _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Same pattern for XmlSerializer.UnknownAttribute, showing the attribute's name and value.
    ''' </summary>
    Public Shared Sub serializer_UnknownAttribute(ByVal sender As Object, ByVal e As XmlAttributeEventArgs)
        Dim attr As XmlAttribute = e.Attr
        System.Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("UnknownAttribute{param1}'{param2}'{param3}NoMoreSupportedInTheNewVersion", attr.Name, attr.Value, System.Environment.NewLine, Nothing, Nothing), _
                                             GlobalSettings.Language.Translate("Loading2", Nothing, Nothing, Nothing, Nothing, Nothing), _
                                             System.Windows.Forms.MessageBoxButtons.OK, _
                                             System.Windows.Forms.MessageBoxIcon.Error)
        End Sub

    End Class
End Namespace
