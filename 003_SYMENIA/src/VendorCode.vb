' Maps vendor product ids to display names and serves lookup tables for feature sub-keys, sub-key
' values and feature GUIDs. The shared constructor fills all three arrays once, before any
' property reads them. Each lookup property turns its enum argument into an array index with CInt.
' Those lookups hold only while each enum's values run from zero upward without gaps, since the
' arrays are laid out in value order.
Imports System.ComponentModel
Imports System.Management
Imports System.Security.Cryptography
Imports G = SYMENIA.GlobalSettings
Imports S = SYMENIA.UnitConversion.Conversion
Imports System.Security
Imports Microsoft.Win32

Partial Public Class VendorCode

''' <summary>
''' Fills the feature tables: the sub-keys and sub-key values are their enum names; the vendor's
''' feature ids are not to be had, so every feature id is Guid.Empty.
''' </summary>
Shared Sub New()
    ' Enum.GetNames returns names ordered by underlying value, so for an enum valued 0, 1, 2 the
    ' name of value 1 lands at index 1, which BentleyFeatureSubKey relies on.
    _bentleyFeatureSubKey = [Enum].GetNames(GetType(BENTLEY_FEATURE_SUBKEY))
    _bentleyFeatureSubKeyValue = [Enum].GetNames(GetType(BENTLEY_FEATURE_SUBKEY_VALUE))
    ' The bound is the count minus one because VB array bounds are upper indices, which gives
    ' exactly one slot per feature.
    _bentleyFeatureGuid = New Guid([Enum].GetValues(GetType(BENTLEY_FEATURE)).Length - 1) {}
End Sub

#Region "Common Code Related"
#Region "BentleyProductName"
Public Shared ReadOnly Property BentleyProductName(p As BENTLEY_PRODUCT_ID, softwareID As G.SYMENIA_SOFTWARE, includeCopyright As Boolean) As String
    Get
        ' Unicode 174 is the registered sign and 8482 the trade mark sign; with includeCopyright
        ' False both become empty strings, so names come back bare.
        Dim copyright As String = If(includeCopyright, Convert.ToChar(174), "")
        Dim tm As String = If(includeCopyright, Convert.ToChar(8482), "")
        Select Case p
            Case BENTLEY_PRODUCT_ID.GEOTECHNICAL_SELECT
                Return G.Language.Translate("TR_GeotechnicalSELECT")
            ' Only this name gets the trade mark sign appended, giving "PRINOTEC Designer™" when
            ' includeCopyright is True.
            Case BENTLEY_PRODUCT_ID.SVDESIGNER
                Return "PRINOTEC Designer" & tm
            Case BENTLEY_PRODUCT_ID.PRINOTEC_2D
                Return "PRINOTEC 2D"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_2D_ADVANCED
                Return "PRINOTEC 2D Advanced"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_2D_ULTIMATE
                Return "PRINOTEC 2D Ultimate"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_3D
                Return "PRINOTEC 3D"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_3D_ADVANCED
                Return "PRINOTEC 3D Advanced"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_3D_ULTIMATE
                Return "PRINOTEC 3D Ultimate"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_MONOPILE_DESIGNER
                Return "PRINOTEC Monopile Designer"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_2D_OUTPUT_VIEWER
                Return "PRINOTEC 2D Output Viewer"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_3D_OUTPUT_VIEWER
                Return "PRINOTEC 3D Output Viewer"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE
                Return "PRINOTEC 2D LE"
            Case BENTLEY_PRODUCT_ID.PRINOTEC_3D_LE
                Return "PRINOTEC 3D LE"
            ' Any id without its own case, including values outside the enum, reads as "No
            ' License" rather than raising.
            Case Else
                Return "No License"
        End Select
    End Get
End Property

#End Region

#Region "BENTLEY_FEATURESUBKEY"
Private Shared ReadOnly _bentleyFeatureSubKey As String()
Public Shared ReadOnly Property BentleyFeatureSubKey(k As BENTLEY_FEATURE_SUBKEY) As String
    Get
        Return _bentleyFeatureSubKey(CInt(k))
    End Get
End Property
#End Region

#Region "BENTLEY_FEATURESUBKEYVALUE"
Private Shared ReadOnly _bentleyFeatureSubKeyValue As String()
Public Shared ReadOnly Property BentleyFeatureSubKeyValue(k As BENTLEY_FEATURE_SUBKEY_VALUE) As String
    Get
        Return _bentleyFeatureSubKeyValue(CInt(k))
    End Get
End Property
#End Region

#Region "BENTLEY_FEATUREGUID"
Private Shared ReadOnly _bentleyFeatureGuid As Guid()

Public Shared ReadOnly Property BentleyFeatureGUID(f As BENTLEY_FEATURE) As Guid
    Get
        ' A feature value at or past the feature count throws IndexOutOfRangeException.
        Return _bentleyFeatureGuid(CInt(f))
    End Get
End Property
#End Region
#End Region

End Class
