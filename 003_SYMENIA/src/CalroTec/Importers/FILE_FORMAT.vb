' Classifies a file's format; the EnumMember attributes let data contract serialization write each
' member by name.
Imports System.Runtime.Serialization
Namespace CalroTec.Importers

<Serializable()> Public Enum FILE_FORMAT
    <EnumMember> VALID_SUPPORTED
    <EnumMember> VALID_NOT_SUPPORTED
    <EnumMember> INVALID
    <EnumMember> CANNOT_DETERMINE
End Enum
End Namespace
