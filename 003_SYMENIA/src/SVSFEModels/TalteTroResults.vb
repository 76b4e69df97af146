' Holds the numeric outputs of one pile calculation as public fields, each starting at 0 or False.
' The per-slice lists Pile_Slices, s_pile, m_pile and p_pile carry XmlIgnore, so XML serialization
' writes only the scalar results. After an XML round trip, these lists come back as Nothing.
Imports System.Xml.Serialization


Namespace SVSFEModels
    <Serializable>
    Public Class TalteTroResults

        <XmlIgnore>
        Public Pile_Slices As List(Of Double)

        Public Index_SoilAtPileBase As Integer = 0
        Public Ab As Double = 0.0
        Public Nq As Double = 0.0
        Public Sigma_A As Double = 0.0
        Public Rs As Double = 0.0
        Public Rb As Double = 0.0
        Public Rv As Double = 0.0
        Public I0 As Double = 0.0
        Public Beta As Double = 0.0
        Public SL_s As Double = 0.0
        Public Sl_u As Double = 0.0
        Public Ryu As Double = 0.0
        Public Rc As Double = 0.0
        Public Es_average As Double = 0.0
        Public Rsy As Double = 0.0
        Public Sy As Double = 0.0
        Public Qhu As Double = 0.0
        Public Mu As Double = 0.0
        Public Alpha_L As Double = 0.0
        Public Beta_L As Double = 0.0
        Public IsShortPile As Boolean = False

        <XmlIgnore>
        Public s_pile As List(Of Double)
        <XmlIgnore>
        Public m_pile As List(Of Double)
        <XmlIgnore>
        Public p_pile As List(Of Double)

    End Class
End Namespace
