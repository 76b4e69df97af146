Imports System.IO
Imports System.Text
Imports System.Xml.Serialization

Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIAUtilities.SYMENIASecurityEncript
Imports SYMENIA.SVSFEModels.Materials

Namespace Model

  ''' <summary>
  ''' Hold a Settings file class, which holds the setting of a file
  ''' </summary>
  ''' <remarks></remarks>
  <Serializable>
  <XmlRoot("SVSXMLMaterial")>
  Public Class LanroRenMaterial
    Inherits SYMENIA.CalroTec.Utilities.XMLFile

#Region "Member Declarations"

    'file header
    Private _oneSoil As OneSoil = Nothing

#End Region

    Public Property OneMaterial() As OneSoil
      Get
        Return _oneSoil
      End Get
      Set(value As OneSoil)
        _oneSoil = value
      End Set
    End Property

    ''' <summary>
    ''' copy the Original Soil set
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Public Overrides Sub MemberCopy(ByVal obj As Object)

      If Not Object.ReferenceEquals(Me, obj) Then

        'Call the base copy function
        MyBase.MemberCopy(obj)

        Dim l As LanroRenMaterial = DirectCast(obj, LanroRenMaterial)

        'does the Original material exits yet
        If l._oneSoil IsNot Nothing Then
          _oneSoil = l._oneSoil
        Else
          Throw (New FormatException("Badly formed file, possibly corrupt"))
        End If

      End If

    End Sub

    Public Function GenerateMaterialHASH() As Boolean

      Dim ms As MemoryStream = Nothing

      Try

        'check if Original Material is available
        If OneMaterial Is Nothing Then Return False 'this should never happen    

        ' Add a character table to encode the file
        Dim sb As New StringBuilder(50010)
        Dim serializer As XmlSerializer = GetXmlSerializer(Me.GetType())

        'write to the stream
        ms = New MemoryStream
        serializer.Serialize(ms, Me)
        ms.Position = 0

        Dim xpathDoc As System.Xml.XPath.XPathDocument =
                                 New System.Xml.XPath.XPathDocument(ms)
        Dim navigator As System.Xml.XPath.XPathNavigator =
                                 xpathDoc.CreateNavigator()

        'clear the Stringbuilder
        sb.Remove(0, sb.Length)

        'use the xml declaration <?xml version="1.0"?> as the pad
        Dim fXMLDeclarationTemp As Char = " "c
        Dim fXMLDeclaration As String = "<?xml version=""1.0""?>"
        For Each c As Char In fXMLDeclaration
          fXMLDeclarationTemp = Convert.ToChar(Convert.ToUInt16(fXMLDeclarationTemp) Xor Convert.ToUInt16(c))
        Next

        'append the first character to the string builder
        sb.Append(fXMLDeclarationTemp)

        'read from the navigator
        Dim tr As TextReader = New StringReader(navigator.OuterXml)
        While tr.Peek() <> -1
          Dim ll As String = tr.ReadLine.Trim

          'end if we get to the MaterialHASH section stop
          If ll.StartsWith("<MaterialHASH") Then Exit While

          Dim lineTemp As Char = " "c
          For Each c As Char In ll
            lineTemp = Convert.ToChar(Convert.ToUInt16(lineTemp) Xor Convert.ToUInt16(c))
          Next

          'add the new string to the string builder
          sb.Append(lineTemp)

          'to make sure we do not overload the computer
          If sb.Length > 50000 Then Exit While

        End While

        'complete the mask 
        OneMaterial.MaterialHASH = ComputeHash(sb.ToString(), "SHA1CSP", Nothing)

        Return True

      Catch ex As Exception

        Return False

      Finally
        If ms IsNot Nothing Then ms.Close()
      End Try

    End Function

    Public Function VerifyMaterialHASH() As Boolean

      Dim ms As MemoryStream = Nothing
      Dim hash As String = ""
      Try

        'check if Original Material is available
        If OneMaterial Is Nothing Then Return False 'this should never happen    

        ' Add a character table to encode the file
        Dim sb As New StringBuilder(50010)
        Dim serializer As XmlSerializer = GetXmlSerializer(Me.GetType())

        'Verify that all the Soil have a SYMENIA_Hash
        hash = OneMaterial.MaterialHASH

        'write to the stream
        ms = New MemoryStream
        serializer.Serialize(ms, Me)
        ms.Position = 0

        Dim xpathDoc As System.Xml.XPath.XPathDocument =
                                 New System.Xml.XPath.XPathDocument(ms)
        Dim navigator As System.Xml.XPath.XPathNavigator =
                                 xpathDoc.CreateNavigator()

        'clear the Stringbuilder
        sb.Remove(0, sb.Length)

        'use the xml declaration <?xml version="1.0"?> as the pad
        Dim fXMLDeclarationTemp As Char = " "c
        Dim fXMLDeclaration As String = "<?xml version=""1.0""?>"
        For Each c As Char In fXMLDeclaration
          fXMLDeclarationTemp = Convert.ToChar(Convert.ToUInt16(fXMLDeclarationTemp) Xor Convert.ToUInt16(c))
        Next

        'append the first character to the string builder
        sb.Append(fXMLDeclarationTemp)

        'read from the navigator
        Dim tr As TextReader = New StringReader(navigator.OuterXml)
        While tr.Peek() <> -1
          Dim ll As String = tr.ReadLine.Trim

          'end if we get to the MaterialHASH section stop
          If ll.StartsWith("<MaterialHASH") Then Exit While

          Dim lineTemp As Char = " "c
          For Each c As Char In ll
            lineTemp = Convert.ToChar(Convert.ToUInt16(lineTemp) Xor Convert.ToUInt16(c))
          Next

          'add the new string to the string builder
          sb.Append(lineTemp)

          'to make sure we do not overload the computer
          If sb.Length > 50000 Then Exit While

        End While

        'complete the mask 
        Return VerifyHash(sb.ToString(), "SHA1CSP", hash)

      Catch ex As Exception

        Return False

      Finally
        If ms IsNot Nothing Then ms.Close()
      End Try

    End Function

  End Class

End Namespace
