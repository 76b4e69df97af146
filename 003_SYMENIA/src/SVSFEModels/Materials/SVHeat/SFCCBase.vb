' Holds shared variable-name keys for the usat, uvwc and m2i quantities; XmlIgnore keeps them out
' of XML serialization.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.Materials

Namespace SVSFEModels.Materials.SVHeat

    <Serializable>
    Public Class SFCCBase
        <XmlIgnore>
        Public Shared VAR_USAT As String = "usat"
        <XmlIgnore>
        Public Shared VAR_UVWC As String = "uvwc"
        <XmlIgnore>
        Public Shared VAR_M2I As String = "m2i"

        Public Sub New()
        End Sub
    End Class

End Namespace
