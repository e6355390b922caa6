' Holds one call's data together with the keys, duration, search flag and name that other code
' attaches to that call.
Imports System.Runtime.InteropServices

<ComVisible(False)>
Friend Class clsActiveCall
  Friend sctCall As clsPhoneFunctions.sCall
  Friend sPhoneKey As String
  Friend sActiveListKey As String
  Friend sProtocolListKey As String
  Friend sListViewKey As String
  Friend dtDuration As TimeSpan
  Friend bSearchAction As Boolean
  Friend sFindName As String
End Class
