' Stores flat name/value configuration collections in the current user's registry and reads them
' back. Each save method replaces one key's contents with the non-empty string pairs from a
' Collection of clsConfiguration.rConfigurationRecord items. Each read method appends that key's
' values to a Collection the caller supplies, keyed by value name. The base key holds the older
' flat layout, and the TypeA, TypeB and TypeD subkeys beneath it hold the typed layouts; whether
' TypeD exists is what IsNewConfiguration reports. Each method catches its own exceptions and
' reports them through ErrorAction instead of letting them reach the caller.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
<System.Runtime.InteropServices.ComVisible(False)> Friend Class clsRegistry
	
	Private Const gcMod As String = "clsRegistry"
	
	''' <summary>
	''' Every key here is opened under HKEY_CURRENT_USER, and the four typed keys are children of
	''' this one, which is why Clear has to delete them first.
	''' </summary>
	Friend Const PHONE_REG_KEY As String = "Software\braraVio Software\braraVio Phone\"
	Friend Const PHONE_REG_KEY_A As String = "Software\braraVio Software\braraVio Phone\TypeA\"
	Friend Const PHONE_REG_KEY_B As String = "Software\braraVio Software\braraVio Phone\TypeB\"
	Friend Const PHONE_REG_KEY_C As String = "Software\braraVio Software\braraVio Phone\TypeC\"
	Friend Const PHONE_REG_KEY_D As String = "Software\braraVio Software\braraVio Phone\TypeD\"
	
	Friend Const SYMEMEX_REG_KEY As String = "Software\Symemex\Client\Other\"
	
	''' <summary>
	''' Returns True only when the base key could be opened or created and every qualifying pair was
	''' written. A False from DeleteRegKeyValues stops the method before anything is written.
	''' </summary>
	Friend Function RegistrySaveOld(ByVal colConf As Collection) As Boolean
		
		Dim k As RegistryKey
		
		Dim i As clsConfiguration.rConfigurationRecord
		
		Try
			' Deleting every value of the key means the saved set is exactly the non-empty
			' pairs in colConf. Names missing from colConf, or with an empty value, do not
			' survive the save. The typed subkeys are kept.
			If Not DeleteRegKeyValues(Registry.CurrentUser, PHONE_REG_KEY) Then Return False
			''  Create the registry key
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY, True)
			' OpenSubKey returns Nothing for a missing key rather than throwing, so creating the
			' key is the fallback on a first save.
			If k Is Nothing Then
				k = Registry.CurrentUser.CreateSubKey(PHONE_REG_KEY)
			End If
			If Not k Is Nothing Then
				
				' Items come out of the Collection as Object, and Option Strict Off lets each one
				' convert to the record type implicitly. An item of any other type throws, which
				' makes the whole save return False and leaves the values already written in
				' place.
				For Each i In colConf
					' A record with an empty name or value is skipped. For example, Name "Port"
					' with Value "" writes nothing, so after the earlier wipe that setting is
					' gone.
					If i.sValue <> "" And i.sName <> "" Then
						k.SetValue(i.sName, i.sValue, RegistryValueKind.String)
					End If
				Next 
				
				RegistrySaveOld = True
			End If
			If Not k Is Nothing Then
				k.Close()
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			RegistrySaveOld = False
		End Try
		
	End Function
	
	''' <summary>
	''' Adds every named value of the base key to colConf, keyed by its name, without clearing what
	''' colConf already holds. Returns True when the key exists, even if it has no values, and False
	''' when it is absent.
	''' </summary>
	Friend Function RegistryReadOld(ByRef colConf As Collection) As Boolean
		
		Dim k As RegistryKey
		
		Dim i As New clsConfiguration.rConfigurationRecord
		
		Dim j As Long
		
		Try
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY, False)
			
			' Iterate through the entire section of the registry
			If Not k Is Nothing Then
				
				Dim sNames() As String
				sNames = k.GetValueNames()

				' An empty key gives a zero-length array, so LBound 0 and UBound -1 make the loop
				' run zero times and the read still succeeds.
				For j = LBound(sNames) To UBound(sNames)
					i.sName = sNames(j)
					' The unnamed default value comes back with an empty name and is skipped.
					If i.sName <> "" Then
						' CStr turns non-string registry data into text; for example, a DWORD
						' holding 5 is read as "5".
						i.sValue = CStr(k.GetValue(i.sName))
						' Collection keys must be unique and are compared without regard to case.
						' If colConf already holds this name, Add throws, the method returns
						' False, and the items added before it stay in colConf.
						colConf.Add(i, i.sName)
					End If
				Next 
				
				RegistryReadOld = True
			End If
			If Not k Is Nothing Then
				k.Close()
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			RegistryReadOld = False
		End Try
		
	End Function
	
	''' <summary>
	''' Deletes the TypeA to TypeD subkeys and then the base key. DeleteSubKey refuses a key that
	''' still has subkeys, so the children must go first. Any other subkey under the base key, or
	''' any exception along the way, stops the remaining deletions and is only logged.
	''' </summary>
	Friend Sub Clear()
		
		Dim k As RegistryKey
		
		Try
			' The open serves only as an existence test, because DeleteSubKey throws for a key
			' that is missing.
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_A, True)
			If Not k Is Nothing Then
				Registry.CurrentUser.DeleteSubKey(PHONE_REG_KEY_A)
				If Not k Is Nothing Then
					k.Close()
				End If
				k = Nothing
			End If
			k = Nothing
			
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_B, True)
			If Not k Is Nothing Then
				Registry.CurrentUser.DeleteSubKey(PHONE_REG_KEY_B)
				If Not k Is Nothing Then
					k.Close()
				End If
				k = Nothing
			End If
			k = Nothing
			
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_C, True)
			If Not k Is Nothing Then
				Registry.CurrentUser.DeleteSubKey(PHONE_REG_KEY_C)
				If Not k Is Nothing Then
					k.Close()
				End If
				k = Nothing
			End If
			k = Nothing
			
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_D, True)
			If Not k Is Nothing Then
				Registry.CurrentUser.DeleteSubKey(PHONE_REG_KEY_D)
				If Not k Is Nothing Then
					k.Close()
				End If
				k = Nothing
			End If
			k = Nothing
			
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY, True)
			If Not k Is Nothing Then
				Registry.CurrentUser.DeleteSubKey(PHONE_REG_KEY)
				If Not k Is Nothing Then
					k.Close()
				End If
				k = Nothing
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Unlike RegistrySaveOld, which empties the values but keeps the key, this drops the whole
	''' TypeA subkey and recreates it, so the stored set is exactly the non-empty pairs of colConf.
	''' </summary>
	Friend Function RegistrySaveA(ByVal colConf As Collection) As Boolean
		
		Dim k As RegistryKey
		
		Dim i As clsConfiguration.rConfigurationRecord
		
		Try
			''  Create the registry key
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_A, True)
			If Not k Is Nothing Then
				Registry.CurrentUser.DeleteSubKey(PHONE_REG_KEY_A)
				If Not k Is Nothing Then
					k.Close()
				End If
				k = Nothing
			End If
			' After the delete this open normally returns Nothing, so CreateSubKey builds a fresh,
			' empty key.
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_A, True)
			If k Is Nothing Then
				k = Registry.CurrentUser.CreateSubKey(PHONE_REG_KEY_A)
			End If
			If Not k Is Nothing Then
				
				For Each i In colConf
					If i.sValue <> "" And i.sName <> "" Then
						k.SetValue(i.sName, i.sValue, RegistryValueKind.String)
					End If
				Next 
				
				' An exception from SetValue skips this line and returns False, leaving a partly
				' written key.
				RegistrySaveA = True
			End If
			If Not k Is Nothing Then
				k.Close()
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			RegistrySaveA = False
		End Try
		
	End Function
	
	''' <summary>
	''' Follows the same delete, recreate and write steps as RegistrySaveA, applied to the TypeB
	''' subkey.
	''' </summary>
	Friend Function RegistrySaveB(ByVal colConf As Collection) As Boolean
		
		Dim k As RegistryKey
		
		Dim i As clsConfiguration.rConfigurationRecord
		
		Try
			''  Create the registry key
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_B, True)
			If Not k Is Nothing Then
				Registry.CurrentUser.DeleteSubKey(PHONE_REG_KEY_B)
				If Not k Is Nothing Then
					k.Close()
				End If
				k = Nothing
			End If
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_B, True)
			If k Is Nothing Then
				k = Registry.CurrentUser.CreateSubKey(PHONE_REG_KEY_B)
			End If
			If Not k Is Nothing Then
				
				For Each i In colConf
					If i.sValue <> "" And i.sName <> "" Then
						k.SetValue(i.sName, i.sValue, RegistryValueKind.String)
					End If
				Next 
				
				RegistrySaveB = True
			End If
			If Not k Is Nothing Then
				k.Close()
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			RegistrySaveB = False
		End Try
		
	End Function
	
	''' <summary>
	''' Follows the same delete, recreate and write steps as RegistrySaveA, applied to the TypeD
	''' subkey, whose presence IsNewConfiguration tests.
	''' </summary>
	Friend Function RegistrySaveD(ByVal colConf As Collection) As Boolean
		
		Dim k As RegistryKey
		
		Dim i As clsConfiguration.rConfigurationRecord
		
		Try
			''  Create the registry key
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_D, True)
			If Not k Is Nothing Then
				Registry.CurrentUser.DeleteSubKey(PHONE_REG_KEY_D)
				If Not k Is Nothing Then
					k.Close()
				End If
				k = Nothing
			End If
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_D, True)
			If k Is Nothing Then
				k = Registry.CurrentUser.CreateSubKey(PHONE_REG_KEY_D)
			End If
			If Not k Is Nothing Then
				
				For Each i In colConf
					If i.sValue <> "" And i.sName <> "" Then
						k.SetValue(i.sName, i.sValue, RegistryValueKind.String)
					End If
				Next 
				
				RegistrySaveD = True
			End If
			If Not k Is Nothing Then
				k.Close()
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			RegistrySaveD = False
		End Try
		
	End Function
	
	''' <summary>
	''' Follows the same rules as RegistryReadOld for the TypeA subkey: values are appended to
	''' colConf, a missing key gives False, and a name already in colConf gives False after a
	''' partial fill.
	''' </summary>
	Friend Function RegistryReadA(ByRef colConf As Collection) As Boolean
		
		Dim k As RegistryKey
		
		Dim i As New clsConfiguration.rConfigurationRecord

		Dim j As Long
		
		Try
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_A, False)
			
			' Iterate through the entire section of the registry
			If Not k Is Nothing Then
				
				Dim sNames() As String
				sNames = k.GetValueNames()

				For j = LBound(sNames) To UBound(sNames)
					i.sName = sNames(j)
					If i.sName <> "" Then
						i.sValue = CStr(k.GetValue(i.sName))
						colConf.Add(i, i.sName)
					End If
				Next 
				
				RegistryReadA = True
			End If
			If Not k Is Nothing Then
				k.Close()
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			RegistryReadA = False
		End Try
		
	End Function
	
	''' <summary>
	''' Follows the same rules as RegistryReadOld, reading the TypeB subkey.
	''' </summary>
	Friend Function RegistryReadB(ByRef colConf As Collection) As Boolean
		
		Dim k As RegistryKey
		
		Dim i As New clsConfiguration.rConfigurationRecord

		Dim j As Long
		
		Try
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_B, False)
			
			' Iterate through the entire section of the registry
			If Not k Is Nothing Then
				
				Dim sNames() As String
				sNames = k.GetValueNames()

				For j = LBound(sNames) To UBound(sNames)
					i.sName = sNames(j)
					If i.sName <> "" Then
						i.sValue = CStr(k.GetValue(i.sName))
						colConf.Add(i, i.sName)
					End If
				Next 
				
				RegistryReadB = True
			End If
			If Not k Is Nothing Then
				k.Close()
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			RegistryReadB = False
		End Try
		
	End Function
	
	''' <summary>
	''' Follows the same rules as RegistryReadOld, reading the TypeD subkey.
	''' </summary>
	Friend Function RegistryReadD(ByRef colConf As Collection) As Boolean
		
		Dim k As RegistryKey
		
		Dim i As New clsConfiguration.rConfigurationRecord

		Dim j As Long
		
		Try
			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_D, False)
			
			' Iterate through the entire section of the registry
			If Not k Is Nothing Then
				
				Dim sNames() As String
				sNames = k.GetValueNames()

				For j = LBound(sNames) To UBound(sNames)
					i.sName = sNames(j)
					If i.sName <> "" Then
						i.sValue = CStr(k.GetValue(i.sName))
						colConf.Add(i, i.sName)
					End If
				Next 
				
				RegistryReadD = True
			End If
			If Not k Is Nothing Then
				k.Close()
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			RegistryReadD = False
		End Try
		
	End Function

	''' <summary>
	''' Reports True when the TypeD subkey exists, opening it read-only just to test for it. An
	''' exception while opening also yields True, whereas failures in the other methods here yield
	''' False.
	''' </summary>
	Friend Function IsNewConfiguration() As Boolean
		
		Dim k As RegistryKey

		Try
			IsNewConfiguration = False

			k = Registry.CurrentUser.OpenSubKey(PHONE_REG_KEY_D)
			If Not k Is Nothing Then
				IsNewConfiguration = True
				k.Close()
				k = Nothing
			End If
		Catch ex As Exception
			k = Nothing
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			IsNewConfiguration = True
		End Try

	End Function
	
	''' <summary>
	''' Reads a flag from HKEY_LOCAL_MACHINE rather than from the current user. The result is True
	''' only when the named value reads as the text "1", which a string "1" or a DWORD 1 both give.
	''' A missing key, a missing value (which defaults to "0"), any other text such as "01", or an
	''' exception all give False.
	''' </summary>
	Friend Function GetSymeMexRegistryFlag() As Boolean
		
		Dim k As RegistryKey
		
		Dim bSymeMexReg As Boolean = False
		
		Try
			
			k = Registry.LocalMachine.OpenSubKey(SYMEMEX_REG_KEY, False)
			
			If Not k Is Nothing Then
				If CStr(k.GetValue("TMC_Use_braraVio", "0")) = "1" Then
					' uses Registry from Local Machine
					bSymeMexReg = True
				End If
			End If

			If Not k Is Nothing Then
				k.Close()
			End If
			k = Nothing

		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
			bSymeMexReg = False
		End Try
		
		GetSymeMexRegistryFlag = bSymeMexReg
		
	End Function
	
End Class
