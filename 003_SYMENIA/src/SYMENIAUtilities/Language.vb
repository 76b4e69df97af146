' Looks up UI strings in the SYMENIA.SVCStrings resources for a chosen culture and decorates them
' according to markers in the key. The resource manager and culture are shared fields.
' Constructing any Language instance sets both and resets the culture to en-US, while SetLanguage
' changes the culture for every instance. Until an instance has been constructed, Translate
' returns its input unchanged. Translate strips suffix markers, looks up the bare key under either
' the TR_ or TRANSLATE_ prefix, adds the punctuation and quick-key ampersand back, and then fills
' {param1} to {param5}.
Imports System.Resources
Imports System.Globalization

Namespace SYMENIAUtilities

Public Class Language

  ''' <summary>
  ''' Each value combines an optional quick-key digit with at most one punctuation marker; Translate
  ''' picks one from the key's suffixes.
  ''' </summary>
  Enum OPTIONS
    None
    QuickKey
    Colon
    Ellipsis
    ForwardArrows
    BackArrows
    QuickKeywColon
    QuickKeywEllipsis
    QuickKeywForwardArrows
    QuickKeywBackArrows
  End Enum

  Private Const KEYWORD_TRANSLATE_LONG As String = "TRANSLATE_"
  Private Const KEYWORD_TRANSLATE_SHORT As String = "TR_"

  Private Shared theResourceManager As System.Resources.ResourceManager = Nothing
  Private Shared theCurrentCulture As CultureInfo = Nothing

  Public Sub New()
    theResourceManager = New System.Resources.ResourceManager("SYMENIA.SVCStrings", System.Reflection.Assembly.GetExecutingAssembly())
    theCurrentCulture = New CultureInfo("en-US")
  End Sub

  Public Sub SetLanguage(ByVal theLanguage As String)
    Try
      ' An unknown culture name throws. The error is shown in a message box, and the previous
      ' culture stays in effect.
      theCurrentCulture = New CultureInfo(theLanguage)
    Catch ex As Exception
      MessageBox.Show(ex.ToString(), "SYMENIAFormBase(setCurrentThreadCurrentUICulture)", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Public Function CurrentCulture() As CultureInfo
    If (theCurrentCulture Is Nothing) Then
      ' When no culture is set, each call creates a fresh en-US culture without storing it.
      Return New CultureInfo("en-US")
    End If
    Return theCurrentCulture
  End Function

  Public Function Translate(ByVal inStr As String, Optional ByVal param1 As String = Nothing, Optional ByVal param2 As String = Nothing, Optional ByVal param3 As String = Nothing, Optional ByVal param4 As String = Nothing, Optional ByVal param5 As String = Nothing) As String
    If theResourceManager Is Nothing OrElse theCurrentCulture Is Nothing Then
      Return inStr
    End If
    Dim out As String = inStr
    Dim opts As OPTIONS = OPTIONS.None
    Dim pos As Integer = -1

    ' "__" must be tested before "_", or an ellipsis key would be read as a colon key with one
    ' underscore left over. Only one marker is stripped.
    If (out.EndsWith("__")) Then
      'ellipsis
      out = out.Substring(0, out.Length - 2)
      opts = OPTIONS.Ellipsis
    ElseIf (out.EndsWith("_")) Then
      'colon
      out = out.Substring(0, out.Length - 1)
      opts = OPTIONS.Colon
    ElseIf (out.EndsWith(">>")) Then
      'forward arrows
      out = out.Substring(0, out.Length - 2)
      opts = OPTIONS.ForwardArrows
    ElseIf (out.EndsWith("<<")) Then
      'back arrows
      out = out.Substring(0, out.Length - 2)
      opts = OPTIONS.BackArrows
    End If

    ' A trailing _digit gives the quick-key position, checked after the punctuation marker is
    ' removed. For example, "TR_FILE_0__" becomes key "TR_FILE" with ellipsis and position 0.
    If (out.Length > 1 AndAlso out(out.Length - 2) = "_" AndAlso Char.IsDigit(out(out.Length - 1))) Then
      'quick key
      Select Case opts
        Case OPTIONS.None
          opts = OPTIONS.QuickKey
        Case OPTIONS.Ellipsis
          opts = OPTIONS.QuickKeywEllipsis
        Case OPTIONS.Colon
          opts = OPTIONS.QuickKeywColon
        Case OPTIONS.ForwardArrows
          opts = OPTIONS.QuickKeywForwardArrows
        Case OPTIONS.BackArrows
          opts = OPTIONS.QuickKeywBackArrows
      End Select
      pos = CType(out(out.Length - 1).ToString(), Integer)
      out = out.Substring(0, out.Length - 2)
    End If
    Dim result As String = theResourceManager.GetString(out, theCurrentCulture)
    ' A miss under one prefix retries the same key under the other, so TR_X and TRANSLATE_X find
    ' the same resource.
    If String.IsNullOrEmpty(result) AndAlso out.StartsWith(KEYWORD_TRANSLATE_SHORT) Then
      result = theResourceManager.GetString(KEYWORD_TRANSLATE_LONG + out.Substring(KEYWORD_TRANSLATE_SHORT.Length), theCurrentCulture)
    ElseIf String.IsNullOrEmpty(result) AndAlso out.StartsWith(KEYWORD_TRANSLATE_LONG) Then
      result = theResourceManager.GetString(KEYWORD_TRANSLATE_SHORT + out.Substring(KEYWORD_TRANSLATE_LONG.Length), theCurrentCulture)
    End If
    out = result

    ' GetString returns Nothing on a miss, and VB compares Nothing as equal to "", so a missing
    ' resource takes the Else branch.
    If (out <> "") Then
      'resource found
      If (opts = OPTIONS.Colon OrElse opts = OPTIONS.QuickKeywColon) Then
        'colon
        out += ":"
      End If
      If (opts = OPTIONS.Ellipsis OrElse opts = OPTIONS.QuickKeywEllipsis) Then
        'ellipsis
        out += "..."
      End If
      If (opts = OPTIONS.ForwardArrows OrElse opts = OPTIONS.QuickKeywForwardArrows) Then
        'forward arrows
        out += " >>"
      End If
      Select Case opts
        Case OPTIONS.QuickKey, OPTIONS.QuickKeywEllipsis, OPTIONS.QuickKeywColon, OPTIONS.QuickKeywForwardArrows, OPTIONS.QuickKeywBackArrows
          'quick key
          If (pos < out.Length) Then
            If (pos = 0 OrElse theCurrentCulture.TwoLetterISOLanguageName = "en") Then
              'only insert an & for quickkeys in the first position or if the current language is English
              out = out.Insert(pos, "&")
            End If
          End If
      End Select

      If (opts = OPTIONS.BackArrows OrElse opts = OPTIONS.QuickKeywBackArrows) Then
        'back arrows
        out = "<< " + out
      End If
    Else
      ' On a miss, the untouched input is returned with its markers included.
      out = inStr
    End If


    ' Placeholders are replaced in found and missing text alike. A parameter of Nothing leaves its
    ' placeholder in place.
    If (param1 IsNot Nothing) Then
      out = out.Replace("{param1}", param1)
    End If
    If (param2 IsNot Nothing) Then
      out = out.Replace("{param2}", param2)
    End If
    If (param3 IsNot Nothing) Then
      out = out.Replace("{param3}", param3)
    End If
    If (param4 IsNot Nothing) Then
      out = out.Replace("{param4}", param4)
    End If
    If (param5 IsNot Nothing) Then
      out = out.Replace("{param5}", param5)
    End If

    Return out
  End Function
End Class

End Namespace
