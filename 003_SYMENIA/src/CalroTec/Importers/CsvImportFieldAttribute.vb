' Attribute placed on a field, at most once and inherited by subclasses, carrying an Id given to
' the constructor plus settable flags and text; Required defaults to True, the other flags to
' False.
Namespace CalroTec.Importers
    <AttributeUsage(AttributeTargets.Field, allowmultiple:=False, inherited:=True)>
    Public Class CsvImportFieldAttribute
        Inherits Attribute

        Public Id As String

        Public Ordered As Boolean = False
        Public Required As Boolean = True

        Public FriendlyName As String = Nothing
        Public Description As String = Nothing

        Public Hide As Boolean = False

        Public AllowDateTime As Boolean = False

        Public Sub New(id As String)
            Me.Id = id
        End Sub
    End Class
End Namespace
