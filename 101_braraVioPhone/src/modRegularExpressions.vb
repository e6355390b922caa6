''' <summary>
''' Holds regular-expression patterns for digit strings, e-mail addresses, fax numbers, IPv4
''' addresses, server registry key suffixes and unprintable characters. The helpers compile a
''' pattern and match, test or replace with it. Every helper defaults to case-insensitive matching
''' and traps exceptions through ErrorAction, returning an empty string or False instead. The e-mail
''' and IPv4 checks build on RegEx_GetFirstMatch and accept input only when the first match is the
''' whole string.
''' </summary>
Public Module modRegularExpressions
  Public Const sRegExPattern_NumericString As String = "[\*#\+0123456789]+"
  ''' <summary>
  ''' The character classes are upper case only, so lower-case addresses match solely through the
  ''' default IgnoreCase option.
  ''' </summary>
  Public Const RegExPattern_EmailAddress As String = "\b[A-Z0-9._%-]+@[A-Z0-9.-]+\.[A-Z]{2,}\b"
  Public Const RegExPattern_IPv4Address As String = "^(?:(?:25[0-5]|2[0-4][0-9]|[01]?[0-9]{1,2})\.){3}(?:25[0-5]|2[0-4][0-9]|[01]?[0-9]{1,2})$"
  ''' <summary>
  ''' The lookahead keeps "@" out of the match, so input "12-34@x" yields "12-34".
  ''' </summary>
  Public Const sRegExPattern_FaxNumberFromEmailAddress As String = "[\+]?[0-9#*/()\- ]+(?=@)"
  ''' <summary>
  ''' The lookbehind needs "FAX:" plus optional spaces before the digits, so "Re FAX:  +123" yields
  ''' "+123".
  ''' </summary>
  Public Const sRegExPattern_FaxNumberFromEmailSubject As String = "(?<=\bFAX:[ ]*)[\+]?[0-9*#]+"
  ''' <summary>
  ''' Exactly three digits must end a key that starts with "Server", so "Server007" yields "007" and
  ''' "Server0071" yields nothing.
  ''' </summary>
  Public Const sRegExPattern_CTIServer_IdFromInstanceRegistryKey As String = "(?<=^Server)[0-9]{3}$"
  ''' <summary>
  ''' Matches any character outside 0x20 to 0xFF, meaning control characters and anything beyond
  ''' Latin-1.
  ''' </summary>
  Public Const sRegExPattern_Chars_Invisible As String = "[^\x20-\xFF]"

  ''' <summary>
  ''' A new Regex is built on every call, and an invalid pattern or a null input ends in the catch
  ''' and returns an empty string.
  ''' </summary>
  Public Function RegEx_GetFirstMatch(ByVal _sPattern As String, _sInput As String,
                                      Optional _oRegExOptions As Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase) As String
    Dim sMatch As String = String.Empty
    Try
      Dim regex As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex(_sPattern, _oRegExOptions)
      Dim mMatch As Text.RegularExpressions.Match = regex.Match(_sInput)
      If mMatch.Success Then sMatch = mMatch.Value
    Catch ex As Exception
      ErrorAction(Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sMatch
  End Function

  Public Function RegEx_MatchesPattern(ByVal _sPattern As String, ByVal _sInput As String,
                                       Optional _oRegExOptions As Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase) As Boolean
    Dim regex As Text.RegularExpressions.Regex
    Dim match As Text.RegularExpressions.Match
    RegEx_MatchesPattern = False
    Try
      regex = New Text.RegularExpressions.Regex(_sPattern, _oRegExOptions)
      match = regex.Match(_sInput)
      RegEx_MatchesPattern = match.Success
    Catch ex As Exception
      ErrorAction(Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
  End Function

  Public Function RegEx_ExtractEmailAddress(ByVal _sInput As String) As String
    Dim sMatch As String = String.Empty
    Try
      sMatch = RegEx_GetFirstMatch(RegExPattern_EmailAddress, _sInput)
    Catch ex As Exception
      ErrorAction(Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sMatch
  End Function

  Public Function RegEx_IsEmailAddress(ByVal _sInput As String) As Boolean
    Dim bMatch As Boolean = False
    Dim sMatch As String = String.Empty
    Try
      sMatch = RegEx_GetFirstMatch(RegExPattern_EmailAddress, _sInput)
      If Not String.IsNullOrEmpty(sMatch) AndAlso sMatch.Equals(_sInput) Then bMatch = True
    Catch ex As Exception
      ErrorAction(Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return bMatch
  End Function

  Public Function RegEx_IsIPv4Address(ByVal _sInput As String) As Boolean
    Dim bMatch As Boolean = False
    Dim sMatch As String = String.Empty
    Try
      sMatch = RegEx_GetFirstMatch(RegExPattern_IPv4Address, _sInput)
      If Not String.IsNullOrEmpty(sMatch) AndAlso sMatch.Equals(_sInput) Then bMatch = True
    Catch ex As Exception
      ErrorAction(Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return bMatch
  End Function

  ''' <summary>
  ''' On an exception the result is an empty string, not the unchanged input.
  ''' </summary>
  Public Function RegEx_Replace(ByVal _sInput As String, ByVal _sPattern As String, _
                                                         ByVal _sReplacement As String,
                                                         Optional _oRegExOptions As Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase) As String
    Dim sNewInput As String = String.Empty
    Try
      Dim regex As Text.RegularExpressions.Regex = New Text.RegularExpressions.Regex(_sPattern, _oRegExOptions)
      sNewInput = regex.Replace(_sInput, _sReplacement)
    Catch ex As Exception
      ErrorAction(Reflection.MethodInfo.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
    End Try
    Return sNewInput
  End Function
End Module
