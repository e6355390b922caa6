''' <summary>
''' Holds the program's settings in five in-memory stores keyed by setting name, and moves them
''' between those stores and their persistent backends. The old store is filled from the registry in
''' its earlier layout. The A–D stores are loaded by Read and written back by Save, using either the
''' database properties or the registry, depending on whether a database is present and whether the
''' user is a database admin. Which store a B setting lands in depends on the SaveInDBFlag held in
''' D, so D must be loaded before B is used. Search rules, save tables and incoming definitions are
''' kept as numbered, tab-delimited entries. Typed Get/Set pairs turn these entries into collections
''' of structures and back. When Read finds the earlier layout, it loads the old store and copies
''' its values into the A–D stores.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Friend Class clsConfiguration
	
	Const gcMod As String = "clsConfiguration"
	
	''' <summary>
	''' Settings read in the earlier layout. ReadOld fills it, and ConvertOldToNew is its only
	''' reader; Clear leaves it untouched.
	''' </summary>
	Private m_oConfigurationOld As New Collection
	''' <summary>
	''' Registry backend. Save and Read use it for the D store, and for A and B in some cases; Read
	''' asks it which layout is present.
	''' </summary>
	Private m_oRegistry As New clsRegistry
	''' <summary>
	''' Database-properties backend. Save and Read use it when a database is open.
	''' </summary>
	Private m_oProperties As New clsProperties
	''' <summary>
	''' Settings saved per user: user properties when a database is open, else the registry. It also
	''' holds the incoming definitions and, while SaveInDBFlag is "1", the settings routed through
	''' the B methods.
	''' </summary>
	Private m_oConfigurationA As New Collection
	''' <summary>
	''' Settings the B methods use when SaveInDBFlag is not "1"; these are kept only in the
	''' registry.
	''' </summary>
	Private m_oConfigurationB As New Collection
	''' <summary>
	''' Database-level settings: search rules, save tables and the direct-dial field. Save writes
	''' them to the database only for an admin.
	''' </summary>
	Private m_oConfigurationC As New Collection
	''' <summary>
	''' Settings kept in the registry in both branches of Save, including SaveInDBFlag and
	''' DebugMode.
	''' </summary>
	Private m_oConfigurationD As New Collection
	
	''' <summary>
	''' Entry held in every store; sName is repeated as the Collection key, so a lookup by key
	''' returns the record that carries the same name.
	''' </summary>
	Friend Structure rConfigurationRecord
		Dim sName As String
		Dim sValue As String
	End Structure
	
	''' <summary>
	''' One target table for saving a call record: the field mappings in cRecordsCollection and the
	''' input fields in cMasterTableFormCollection. The remaining fields are stored under
	''' SaveTable_i_... keys in C.
	''' </summary>
	Friend Structure rSaveTable
		Dim table As String
		Dim index As String
		Dim cRecordsCollection As Collection
		Dim displayflag As String
		Dim displayexp As String
		Dim displayrecmax As String
		Dim mastertable As String
		Dim cMasterTableFormCollection As Collection
	End Structure
	
	''' <summary>
	''' One field mapping, persisted as "field_c&lt;tab&gt;field_t"; field_t may be empty, as in the
	''' default Charges and Time rows.
	''' </summary>
	Friend Structure rSaveRecord
		Dim field_c As String
		Dim field_t As String
		Dim index As String
	End Structure
	
	''' <summary>
	''' One phone-number lookup rule, persisted as four tab-separated parts: table, field, display,
	''' index.
	''' </summary>
	Friend Structure rSearchRecord
		Dim table As String
		Dim field As String
		Dim display As String
		Dim index As String
	End Structure
	
	''' <summary>
	''' One incoming-call definition, persisted as "activ&lt;tab&gt;number&lt;tab&gt;name".
	''' </summary>
	Friend Structure rIncomingRecord
		Dim activ As String
		Dim number As String
		Dim name As String
	End Structure
	
	''' <summary>
	''' One input field of a save table, persisted as "name&lt;tab&gt;type"; the type is "1" when
	''' only a name is stored.
	''' </summary>
	Friend Structure rInputRecord
		Dim index As String
		Dim name As String
		Dim type As String
	End Structure
	
	''' <summary>
	''' Stores or replaces a value in the old store. Errors are reported through ErrorAction and
	''' never reach the caller.
	''' </summary>
	Friend Sub SetConfigValueOld(sName As String, sValue As String)
		
		Try
			' Collection.Add throws when the key already exists, so an existing entry is removed
			' first; this turns Add into an overwrite.
			If m_oConfigurationOld.Contains(sName) Then
				m_oConfigurationOld.Remove(sName)
			End If
			
			Dim oRecord As New rConfigurationRecord
			oRecord.sName = sName
			oRecord.sValue = sValue
			m_oConfigurationOld.Add(oRecord, oRecord.sName)
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Same overwrite-by-key pattern, against the A store.
	''' </summary>
	Friend Sub SetConfigValueA(sName As String, sValue As String)
		
		Try
			If m_oConfigurationA.Contains(sName) Then
				m_oConfigurationA.Remove(sName)
			End If
			
			Dim oRecord As New rConfigurationRecord
			oRecord.sName = sName
			oRecord.sValue = sValue
			m_oConfigurationA.Add(oRecord, oRecord.sName)
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Writes a setting to A or to B, depending on SaveInDBFlag in D. GetConfigValueB uses the same
	''' test, so a read finds what was written under the same flag value.
	''' </summary>
	Friend Sub SetConfigValueB(sName As String, sValue As String)
		
		Try
			Dim oRecord As rConfigurationRecord
			' The default "1" applies when D has no flag or an empty one. For example, right after
			' Clear, the call SetConfigValueB("X","5") stores X in A, not in B.
			If (GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1") = "1") Then
				If m_oConfigurationA.Contains(sName) Then
					m_oConfigurationA.Remove(sName)
				End If
				
				oRecord.sName = sName
				oRecord.sValue = sValue
				m_oConfigurationA.Add(oRecord, oRecord.sName)
			Else
				If m_oConfigurationB.Contains(sName) Then
					m_oConfigurationB.Remove(sName)
				End If
				
				oRecord.sName = sName
				oRecord.sValue = sValue
				m_oConfigurationB.Add(oRecord, oRecord.sName)
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Same overwrite-by-key pattern, against the C store.
	''' </summary>
	Friend Sub SetConfigValueC(sName As String, sValue As String)
		
		Try
			If m_oConfigurationC.Contains(sName) Then
				m_oConfigurationC.Remove(sName)
			End If
			
			Dim oRecord As New rConfigurationRecord
			oRecord.sName = sName
			oRecord.sValue = sValue
			m_oConfigurationC.Add(oRecord, oRecord.sName)
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Same overwrite-by-key pattern, against the D store.
	''' </summary>
	Friend Sub SetConfigValueD(sName As String, sValue As String)
		
		Try
			If m_oConfigurationD.Contains(sName) Then
				m_oConfigurationD.Remove(sName)
			End If
			
			Dim oRecord As New rConfigurationRecord
			oRecord.sName = sName
			oRecord.sValue = sValue
			m_oConfigurationD.Add(oRecord, oRecord.sName)
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Returns the stored value, or sDefault when the name is absent or stored as an empty string,
	''' so a setting cannot be set to an empty value. For example, with Width stored as "",
	''' GetConfigValueOld("…Width","385") gives "385".
	''' </summary>
	Friend Function GetConfigValueOld(sName As String, sDefault As String) As String
		
		Try
			GetConfigValueOld = ""
			If m_oConfigurationOld.Contains(sName) Then
				Dim oRecord As rConfigurationRecord = m_oConfigurationOld.Item(sName)
				GetConfigValueOld = oRecord.sValue
				If GetConfigValueOld = "" Then
					GetConfigValueOld = sDefault
				End If
			Else
				GetConfigValueOld = sDefault
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
			' On an error this store returns "", whereas the A–D getters return sDefault.
			GetConfigValueOld = ""
		End Try
		
	End Function
	
	''' <summary>
	''' Same lookup as the old store against A; an empty stored value yields sDefault.
	''' </summary>
	Friend Function GetConfigValueA(sName As String, sDefault As String) As String
		
		Try
			GetConfigValueA = ""
			If m_oConfigurationA.Contains(sName) Then
				Dim oRecord As rConfigurationRecord = m_oConfigurationA.Item(sName)
				GetConfigValueA = oRecord.sValue
				If GetConfigValueA = "" Then
					GetConfigValueA = sDefault
				End If
			Else
				GetConfigValueA = sDefault
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
			GetConfigValueA = sDefault
		End Try
		
	End Function
	
	Friend Function GetConfigValueB(sName As String, sDefault As String) As String
		
		Try
			GetConfigValueB = ""
			' Chooses A or B with the same flag test as SetConfigValueB. If the flag changes after
			' values were written, reads switch store and values written before no longer come
			' back.
			If (GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1") = "1") Then
				If m_oConfigurationA.Contains(sName) Then
					Dim oRecord As rConfigurationRecord = m_oConfigurationA.Item(sName)
					GetConfigValueB = oRecord.sValue
					If GetConfigValueB = "" Then
						GetConfigValueB = sDefault
					End If
				Else
					GetConfigValueB = sDefault
				End If
			Else
				If m_oConfigurationB.Contains(sName) Then
					Dim oRecord As rConfigurationRecord = m_oConfigurationB.Item(sName)
					GetConfigValueB = oRecord.sValue
					If GetConfigValueB = "" Then
						GetConfigValueB = sDefault
					End If
				Else
					GetConfigValueB = sDefault
				End If
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
			GetConfigValueB = sDefault
		End Try
		
	End Function
	
	''' <summary>
	''' Same lookup against C; an empty stored value yields sDefault.
	''' </summary>
	Friend Function GetConfigValueC(sName As String, sDefault As String) As String
		
		Try
			GetConfigValueC = ""
			If m_oConfigurationC.Contains(sName) Then
				Dim oRecord As rConfigurationRecord = m_oConfigurationC.Item(sName)
				GetConfigValueC = oRecord.sValue
				If GetConfigValueC = "" Then
					GetConfigValueC = sDefault
				End If
			Else
				GetConfigValueC = sDefault
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
			GetConfigValueC = sDefault
		End Try
		
	End Function
	
	''' <summary>
	''' Same lookup against D. The B methods, Save and Read all call it for SaveInDBFlag.
	''' </summary>
	Friend Function GetConfigValueD(sName As String, sDefault As String) As String
		
		Try
			GetConfigValueD = ""
			If m_oConfigurationD.Contains(sName) Then
				Dim oRecord As rConfigurationRecord = m_oConfigurationD.Item(sName)
				GetConfigValueD = oRecord.sValue
				If GetConfigValueD = "" Then
					GetConfigValueD = sDefault
				End If
			Else
				GetConfigValueD = sDefault
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
			GetConfigValueD = sDefault
		End Try
		
	End Function
	
	''' <summary>
	''' Builds the search-rule collection from SearchRecord_0, SearchRecord_1, … in the old store,
	''' keyed by each rule's own index part. If none are found, it returns six default rules. The
	''' collection is assigned to the result before the Try, so a caller gets a collection, possibly
	''' partly filled, even after an error.
	''' </summary>
	Friend Function GetSearchRulesOld() As Collection
		
		Dim cCol As New Collection
		GetSearchRulesOld = cCol
		
		Dim i As Long
		i = 0
		
		Try
			Dim sSearchC As String = CStr(GetConfigValueOld("SearchRecord_" & i, ""))
			
			' The scan ends at the first missing or empty number. With SearchRecord_0 and
			' SearchRecord_2 present but SearchRecord_1 absent, only rule 0 is read.
			Do While sSearchC <> ""
				
				Dim caParts() As String = Split(sSearchC, braraVio.Constants.csTabDelim)
				
				' Only entries that split into exactly four parts are kept. Others are skipped,
				' but the counter still advances, so the scan goes on.
				If UBound(caParts) = 3 Then
					Dim oSearchRec As rSearchRecord
					
					oSearchRec.table = caParts(0) & ""
					oSearchRec.field = caParts(1) & ""
					oSearchRec.display = caParts(2) & ""
					oSearchRec.index = caParts(3) & ""
					' The key comes from the stored fourth part. If two entries share it, Add
					' throws, the catch reports the error, and the rules added so far are
					' returned.
					cCol.Add(oSearchRec, oSearchRec.index)
				End If
				
				i = i + 1
				sSearchC = CStr(GetConfigValueOld("SearchRecord_" & i, ""))
			Loop 
			
			' Rule keys SR_0…SR_5 follow the sequence that SetSearchRules walks, so these defaults
			' can be written back unchanged.
			If cCol.Count = 0 Then
				Dim oSearchRec As rSearchRecord
				oSearchRec.table = "Adressen"
				oSearchRec.field = "Telefon1"
				oSearchRec.display = "Name()"
				oSearchRec.index = "SR_0"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Adressen"
				oSearchRec.field = "Telefon2"
				oSearchRec.display = "Name()"
				oSearchRec.index = "SR_1"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Ansprechpartner"
				oSearchRec.field = "Telefon"
				oSearchRec.display = "NamePerson()"
				oSearchRec.index = "SR_2"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Ansprechpartner"
				oSearchRec.field = "TelefonPrivat"
				oSearchRec.display = "NamePerson() & "" (privat)"""
				oSearchRec.index = "SR_3"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Ansprechpartner"
				oSearchRec.field = "TelefonIP"
				oSearchRec.display = "NamePerson()"
				oSearchRec.index = "SR_4"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Ansprechpartner"
				oSearchRec.field = "TelefonMobil"
				oSearchRec.display = "NamePerson() & "" (mobil)"""
				oSearchRec.index = "SR_5"
				cCol.Add(oSearchRec, oSearchRec.index)
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Function
	
	''' <summary>
	''' Same parsing and defaults as GetSearchRulesOld, reading from the C store; SetSearchRules
	''' writes this format.
	''' </summary>
	Friend Function GetSearchRules() As Collection
		
		Dim cCol As New Collection
		GetSearchRules = cCol
		
		Dim i As Long
		i = 0
		
		Try
			Dim sSearchC As String = CStr(GetConfigValueC("SearchRecord_" & i, ""))
			
			Do While sSearchC <> ""
				
				Dim caParts() As String = Split(sSearchC, braraVio.Constants.csTabDelim)
				
				If UBound(caParts) = 3 Then
					Dim oSearchRec As rSearchRecord
					
					oSearchRec.table = caParts(0) & ""
					oSearchRec.field = caParts(1) & ""
					oSearchRec.display = caParts(2) & ""
					oSearchRec.index = caParts(3) & ""
					cCol.Add(oSearchRec, oSearchRec.index)
				End If
				
				i = i + 1
				sSearchC = CStr(GetConfigValueC("SearchRecord_" & i, ""))
			Loop 
			
			If cCol.Count = 0 Then
				Dim oSearchRec As rSearchRecord
				oSearchRec.table = "Adressen"
				oSearchRec.field = "Telefon1"
				oSearchRec.display = "Name()"
				oSearchRec.index = "SR_0"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Adressen"
				oSearchRec.field = "Telefon2"
				oSearchRec.display = "Name()"
				oSearchRec.index = "SR_1"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Ansprechpartner"
				oSearchRec.field = "Telefon"
				oSearchRec.display = "NamePerson()"
				oSearchRec.index = "SR_2"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Ansprechpartner"
				oSearchRec.field = "TelefonPrivat"
				oSearchRec.display = "NamePerson() & "" (privat)"""
				oSearchRec.index = "SR_3"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Ansprechpartner"
				oSearchRec.field = "TelefonIP"
				oSearchRec.display = "NamePerson()"
				oSearchRec.index = "SR_4"
				cCol.Add(oSearchRec, oSearchRec.index)
				oSearchRec.table = "Ansprechpartner"
				oSearchRec.field = "TelefonMobil"
				oSearchRec.display = "NamePerson() & "" (mobil)"""
				oSearchRec.index = "SR_5"
				cCol.Add(oSearchRec, oSearchRec.index)
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Function
	
	''' <summary>
	''' Replaces the SearchRecord_n entries in C with the given rules, numbering them from 0 in the
	''' order of their SR_ keys.
	''' </summary>
	Friend Sub SetSearchRules(cCollection As Collection)
		
		Try
			Dim i As Long
			i = 0
			
			' Removal ends at the first missing number, so entries after a gap stay in C.
			Do While m_oConfigurationC.Contains("SearchRecord_" & i)
				m_oConfigurationC.Remove("SearchRecord_" & i)
				i = i + 1
			Loop 
			
			Dim sSearchC As String
			If cCollection.Count > 0 Then
				i = 0
				' Rules are read by key SR_0, SR_1, … rather than by position. Writing stops at
				' the first missing key, so a collection keyed SR_0 and SR_2 writes only one rule.
				Do While cCollection.Contains("SR_" & i)
					
					Dim oSearchRec As rSearchRecord = cCollection.Item("SR_" & i)
					sSearchC = oSearchRec.table & braraVio.Constants.csTabDelim
					sSearchC = sSearchC & oSearchRec.field & braraVio.Constants.csTabDelim
					sSearchC = sSearchC & oSearchRec.display & braraVio.Constants.csTabDelim
					' The stored index is rebuilt from the counter. This keeps the fourth part
					' equal to the key that GetSearchRules will use.
					sSearchC = sSearchC & "SR_" & i
					
					SetConfigValueC("SearchRecord_" & i, sSearchC)
					i = i + 1
				Loop 
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Builds save tables from SaveTable_i, their _Display* settings and their SaveRecord_i.j rows
	''' in the old store. If none exist, it returns one default table for Aktivitaeten with thirteen
	''' field mappings. This layout has no master table or input records, so both of those fields
	''' stay unset.
	''' </summary>
	Friend Function GetSaveTablesOld() As Collection
		
		Dim cTabCol As New Collection
		GetSaveTablesOld = cTabCol
		
		Dim cRecCol As New Collection
		Dim oSaveTable As rSaveTable
		
		Dim i As Long
		Dim j As Long
		i = 0
		Dim sSaveTableC As String
		Dim sSaveRecordC As String
		Dim oSaveRecord As rSaveRecord
		Try
			sSaveTableC = CStr(GetConfigValueOld("SaveTable_" & i, ""))
			
			Do While sSaveTableC <> ""
				oSaveTable.table = sSaveTableC & ""
				' A missing display flag reads as "0"; a missing expression or row limit reads as
				' "".
				oSaveTable.displayflag = CStr(GetConfigValueOld("SaveTable_" & i & "_DisplayFlag", "0"))
				oSaveTable.displayexp = CStr(GetConfigValueOld("SaveTable_" & i & "_DisplayExp", ""))
				oSaveTable.displayrecmax = CStr(GetConfigValueOld("SaveTable_" & i & "_DisplayRecMax", ""))
				
				j = 0
				' Each table gets a new record collection. Otherwise every rSaveTable would refer
				' to one shared collection holding every table's rows.
				cRecCol = Nothing
				cRecCol = New Collection
				' Rows are numbered per table, as SaveRecord_<table>.<row>; for example, the third
				' row of the second table is SaveRecord_1.2.
				sSaveRecordC = CStr(GetConfigValueOld("SaveRecord_" & i & "." & j, ""))
				
				Do While sSaveRecordC <> ""
					Dim caParts() As String = Split(sSaveRecordC, braraVio.Constants.csTabDelim)
					' One part means a mapping with no target field. Two parts give both fields.
					' Rows with more parts are skipped, but j still advances.
					If UBound(caParts) = 0 Then
						oSaveRecord.field_c = caParts(0) & ""
						oSaveRecord.field_t = ""
						oSaveRecord.index = "SAR_" & j
						cRecCol.Add(oSaveRecord, "SAR_" & j)
					ElseIf UBound(caParts) = 1 Then 
						oSaveRecord.field_c = caParts(0) & ""
						oSaveRecord.field_t = caParts(1) & ""
						oSaveRecord.index = "SAR_" & j
						cRecCol.Add(oSaveRecord, "SAR_" & j)
					End If
					
					j = j + 1
					sSaveRecordC = CStr(GetConfigValueOld("SaveRecord_" & i & "." & j, ""))
				Loop 
				
				oSaveTable.cRecordsCollection = cRecCol
				oSaveTable.index = "SAT_" & i
				cTabCol.Add(oSaveTable, "SAT_" & i)
				
				i = i + 1
				sSaveTableC = CStr(GetConfigValueOld("SaveTable_" & i, ""))
			Loop 
			
			' The default is built only when no SaveTable_0 entry was found.
			If cTabCol.Count = 0 Then
				oSaveTable.table = "Aktivitaeten"
				oSaveTable.displayflag = "1"
				oSaveTable.displayexp = "Vorgaenge->Betreff"
				oSaveTable.displayrecmax = "10"
				
				' When no table was read, cRecCol is still the collection created at the top.
				' Clear leaves it empty before the defaults are added.
				cRecCol.Clear()
				
				' The Lang.Text lookups provide localized source labels, with the English text as
				' fallback; field_t names the target column.
				oSaveRecord.field_c = myApp.Lang.Text(40, "Name")
				oSaveRecord.field_t = "Empfaenger"
				oSaveRecord.index = "SAR_0"
				cRecCol.Add(oSaveRecord, "SAR_0")
				
				oSaveRecord.field_c = myApp.Lang.Text(41, "Subject")
				oSaveRecord.field_t = "Betreff"
				oSaveRecord.index = "SAR_1"
				cRecCol.Add(oSaveRecord, "SAR_1")
				
				oSaveRecord.field_c = myApp.Lang.Text(42, "Notice")
				oSaveRecord.field_t = "Memo"
				oSaveRecord.index = "SAR_2"
				cRecCol.Add(oSaveRecord, "SAR_2")
				
				oSaveRecord.field_c = myApp.Lang.Text(43, "Duration")
				oSaveRecord.field_t = "Dauer"
				oSaveRecord.index = "SAR_3"
				cRecCol.Add(oSaveRecord, "SAR_3")
				
				oSaveRecord.field_c = myApp.Lang.Text(44, "Charges")
				oSaveRecord.field_t = ""
				oSaveRecord.index = "SAR_4"
				cRecCol.Add(oSaveRecord, "SAR_4")
				
				oSaveRecord.field_c = myApp.Lang.Text(45, "External Number")
				oSaveRecord.field_t = "EmpfaengerTechnisch"
				oSaveRecord.index = "SAR_5"
				cRecCol.Add(oSaveRecord, "SAR_5")
				
				oSaveRecord.field_c = myApp.Lang.Text(46, "Date")
				oSaveRecord.field_t = "Datum"
				oSaveRecord.index = "SAR_6"
				cRecCol.Add(oSaveRecord, "SAR_6")
				
				oSaveRecord.field_c = myApp.Lang.Text(47, "Time")
				oSaveRecord.field_t = ""
				oSaveRecord.index = "SAR_7"
				cRecCol.Add(oSaveRecord, "SAR_7")
				
				oSaveRecord.field_c = myApp.Lang.Text(48, "Internal Name")
				oSaveRecord.field_t = "Absender"
				oSaveRecord.index = "SAR_8"
				cRecCol.Add(oSaveRecord, "SAR_8")
				
				oSaveRecord.field_c = myApp.Lang.Text(49, "Internal Number")
				oSaveRecord.field_t = "AbsenderTechnisch"
				oSaveRecord.index = "SAR_9"
				cRecCol.Add(oSaveRecord, "SAR_9")
				
				oSaveRecord.field_c = myApp.Lang.Text(50, "Incoming/outgoing")
				oSaveRecord.field_t = "Eingang"
				oSaveRecord.index = "SAR_10"
				cRecCol.Add(oSaveRecord, "SAR_10")
				
				' This source is the quoted literal "Anruf" rather than a label, so it is stored
				' with its quotes.
				oSaveRecord.field_c = """Anruf"""
				oSaveRecord.field_t = "Typ"
				oSaveRecord.index = "SAR_11"
				cRecCol.Add(oSaveRecord, "SAR_11")
				
				' The literal True is mapped to the Erledigt column.
				oSaveRecord.field_c = "True"
				oSaveRecord.field_t = "Erledigt"
				oSaveRecord.index = "SAR_12"
				cRecCol.Add(oSaveRecord, "SAR_12")
				
				oSaveTable.cRecordsCollection = cRecCol
				oSaveTable.index = "SAT_0"
				cTabCol.Add(oSaveTable, "SAT_0")
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Function
	
	''' <summary>
	''' Same as GetSaveTablesOld, but it reads from C and also loads each table's master table and
	''' its InputRecord_i.j rows. The default table additionally names Vorgaenge as master table and
	''' carries a single input field, Betreff.
	''' </summary>
	Friend Function GetSaveTables() As Collection
		
		Dim cTabCol As New Collection
		GetSaveTables = cTabCol
		
		Dim cRecCol As New Collection
		Dim cMTaForCol As New Collection
		
		Dim i As Long
		Dim j As Long
		i = 0
		Try
			Dim sSaveTableC As String = CStr(GetConfigValueC("SaveTable_" & i, ""))
			Dim sSaveRecordC As String
			Dim oSaveTable As rSaveTable
			Dim oSaveRecord As rSaveRecord
			Dim oInputRecord As rInputRecord
			
			Do While sSaveTableC <> ""
				oSaveTable.table = sSaveTableC & ""
				oSaveTable.displayflag = CStr(GetConfigValueC("SaveTable_" & i & "_DisplayFlag", "0"))
				oSaveTable.displayexp = CStr(GetConfigValueC("SaveTable_" & i & "_DisplayExp", ""))
				oSaveTable.displayrecmax = CStr(GetConfigValueC("SaveTable_" & i & "_DisplayRecMax", ""))
				' A missing master table reads as "".
				oSaveTable.mastertable = CStr(GetConfigValueC("SaveTable_" & i & "_MasterTable", ""))
				
				j = 0
				' A fresh collection per table, for the same reason as the record collection
				' below.
				cRecCol = Nothing
				cRecCol = New Collection
				sSaveRecordC = CStr(GetConfigValueC("SaveRecord_" & i & "." & j, ""))
				
				Do While sSaveRecordC <> ""
					Dim caParts() As String = Split(sSaveRecordC, braraVio.Constants.csTabDelim)
					If UBound(caParts) = 0 Then
						oSaveRecord.field_c = caParts(0) & ""
						oSaveRecord.field_t = ""
						oSaveRecord.index = "SAR_" & j
						cRecCol.Add(oSaveRecord, "SAR_" & j)
					ElseIf UBound(caParts) = 1 Then 
						oSaveRecord.field_c = caParts(0) & ""
						oSaveRecord.field_t = caParts(1) & ""
						oSaveRecord.index = "SAR_" & j
						cRecCol.Add(oSaveRecord, "SAR_" & j)
					End If
					
					j = j + 1
					sSaveRecordC = CStr(GetConfigValueC("SaveRecord_" & i & "." & j, ""))
				Loop 
				
				oSaveTable.cRecordsCollection = cRecCol
				
				
				
				j = 0
				cMTaForCol = Nothing
				cMTaForCol = New Collection
				' Input rows use the same numbering as save rows, read from
				' InputRecord_<table>.<row>.
				sSaveRecordC = CStr(GetConfigValueC("InputRecord_" & i & "." & j, ""))
				
				Do While sSaveRecordC <> ""
					Dim caParts() As String = Split(sSaveRecordC, braraVio.Constants.csTabDelim)
					If UBound(caParts) = 0 Then
						oInputRecord.name = caParts(0) & ""
						' A row with only a name gets type "1"; rows with more than two parts are
						' skipped.
						oInputRecord.type = "1"
						oInputRecord.index = "IR_" & j
						' Each input record is keyed MIR_j, while its index field holds IR_j.
						' SetSaveTables reads these rows by position, so the key does not affect
						' saving.
						cMTaForCol.Add(oInputRecord, "MIR_" & j)
					ElseIf UBound(caParts) = 1 Then 
						oInputRecord.name = caParts(0) & ""
						oInputRecord.type = caParts(1) & ""
						oInputRecord.index = "IR_" & j
						cMTaForCol.Add(oInputRecord, "MIR_" & j)
					End If
					
					j = j + 1
					sSaveRecordC = CStr(GetConfigValueC("InputRecord_" & i & "." & j, ""))
				Loop 
				
				oSaveTable.cMasterTableFormCollection = cMTaForCol
				
				
				
				oSaveTable.index = "SAT_" & i
				cTabCol.Add(oSaveTable, "SAT_" & i)
				
				i = i + 1
				sSaveTableC = CStr(GetConfigValueC("SaveTable_" & i, ""))
			Loop 
			
			' Default used when C holds no SaveTable_0.
			If cTabCol.Count = 0 Then
				oSaveTable.table = "Aktivitaeten"
				oSaveTable.displayflag = "1"
				oSaveTable.displayexp = "Vorgaenge->Betreff"
				oSaveTable.displayrecmax = "10"
				oSaveTable.mastertable = "Vorgaenge"
				
				cRecCol.Clear()
				
				oSaveRecord.field_c = myApp.Lang.Text(40, "Name")
				oSaveRecord.field_t = "Empfaenger"
				oSaveRecord.index = "SAR_0"
				cRecCol.Add(oSaveRecord, "SAR_0")
				
				oSaveRecord.field_c = myApp.Lang.Text(41, "Subject")
				oSaveRecord.field_t = "Betreff"
				oSaveRecord.index = "SAR_1"
				cRecCol.Add(oSaveRecord, "SAR_1")
				
				oSaveRecord.field_c = myApp.Lang.Text(42, "Notice")
				oSaveRecord.field_t = "Memo"
				oSaveRecord.index = "SAR_2"
				cRecCol.Add(oSaveRecord, "SAR_2")
				
				oSaveRecord.field_c = myApp.Lang.Text(43, "Duration")
				oSaveRecord.field_t = "Dauer"
				oSaveRecord.index = "SAR_3"
				cRecCol.Add(oSaveRecord, "SAR_3")
				
				oSaveRecord.field_c = myApp.Lang.Text(44, "Charges")
				oSaveRecord.field_t = ""
				oSaveRecord.index = "SAR_4"
				cRecCol.Add(oSaveRecord, "SAR_4")
				
				oSaveRecord.field_c = myApp.Lang.Text(45, "External Number")
				oSaveRecord.field_t = "EmpfaengerTechnisch"
				oSaveRecord.index = "SAR_5"
				cRecCol.Add(oSaveRecord, "SAR_5")
				
				oSaveRecord.field_c = myApp.Lang.Text(46, "Date")
				oSaveRecord.field_t = "Datum"
				oSaveRecord.index = "SAR_6"
				cRecCol.Add(oSaveRecord, "SAR_6")
				
				oSaveRecord.field_c = myApp.Lang.Text(47, "Time")
				oSaveRecord.field_t = ""
				oSaveRecord.index = "SAR_7"
				cRecCol.Add(oSaveRecord, "SAR_7")
				
				oSaveRecord.field_c = myApp.Lang.Text(48, "Internal Name")
				oSaveRecord.field_t = "Absender"
				oSaveRecord.index = "SAR_8"
				cRecCol.Add(oSaveRecord, "SAR_8")
				
				oSaveRecord.field_c = myApp.Lang.Text(49, "Internal Number")
				oSaveRecord.field_t = "AbsenderTechnisch"
				oSaveRecord.index = "SAR_9"
				cRecCol.Add(oSaveRecord, "SAR_9")
				
				oSaveRecord.field_c = myApp.Lang.Text(50, "Incoming/outgoing")
				oSaveRecord.field_t = "Eingang"
				oSaveRecord.index = "SAR_10"
				cRecCol.Add(oSaveRecord, "SAR_10")
				
				oSaveRecord.field_c = """Anruf"""
				oSaveRecord.field_t = "Typ"
				oSaveRecord.index = "SAR_11"
				cRecCol.Add(oSaveRecord, "SAR_11")
				
				oSaveRecord.field_c = "True"
				oSaveRecord.field_t = "Erledigt"
				oSaveRecord.index = "SAR_12"
				cRecCol.Add(oSaveRecord, "SAR_12")
				
				oSaveTable.cRecordsCollection = cRecCol
				
				
				
				' When no table was read, this is still the collection created at the top.
				cMTaForCol.Clear()
				
				oInputRecord.name = "Betreff"
				oInputRecord.type = "1"
				oInputRecord.index = "MIR_0"
				cMTaForCol.Add(oInputRecord, "MIR_0")
				
				oSaveTable.cMasterTableFormCollection = cMTaForCol
				
				
				
				oSaveTable.index = "SAT_0"
				cTabCol.Add(oSaveTable, "SAT_0")
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Function
	
	''' <summary>
	''' Removes every SaveTable_i group from C, then writes the given tables back under zero-based
	''' numbers. Tables and rows are taken by position, so their keys are ignored.
	''' </summary>
	Friend Sub SetSaveTables(cCollection As Collection)
		
		Try
			Dim i As Long
			Dim j As Long
			i = 0
			
			' Removal ends at the first missing SaveTable number. Within each table, the row loops
			' end at their first gap.
			Do While m_oConfigurationC.Contains("SaveTable_" & i)
				m_oConfigurationC.Remove("SaveTable_" & i)
				If m_oConfigurationC.Contains("SaveTable_" & i & "_DisplayFlag") Then m_oConfigurationC.Remove("SaveTable_" & i & "_DisplayFlag")
				If m_oConfigurationC.Contains("SaveTable_" & i & "_DisplayExp") Then m_oConfigurationC.Remove("SaveTable_" & i & "_DisplayExp")
				If m_oConfigurationC.Contains("SaveTable_" & i & "_DisplayRecMax") Then m_oConfigurationC.Remove("SaveTable_" & i & "_DisplayRecMax")
				If m_oConfigurationC.Contains("SaveTable_" & i & "_MasterTable") Then m_oConfigurationC.Remove("SaveTable_" & i & "_MasterTable")
				
				j = 0
				Do While m_oConfigurationC.Contains("SaveRecord_" & i & "." & j)
					m_oConfigurationC.Remove("SaveRecord_" & i & "." & j)
					j = j + 1
				Loop 
				
				j = 0
				Do While m_oConfigurationC.Contains("InputRecord_" & i & "." & j)
					m_oConfigurationC.Remove("InputRecord_" & i & "." & j)
					j = j + 1
				Loop 
				
				i = i + 1
			Loop 
			
			Dim sSaveTableC As String
			Dim sSaveRecordC As String
			Dim oSaveTable As rSaveTable
			Dim oSaveRecord As rSaveRecord
			Dim oInputRecord As rInputRecord
			If cCollection.Count > 0 Then
				' Collection items are one-based, while the stored keys are zero-based. For
				' example, the first table's second row becomes SaveRecord_0.1.
				For i = 1 To cCollection.Count
					oSaveTable = cCollection.Item(i)
					
					sSaveTableC = oSaveTable.table
					SetConfigValueC("SaveTable_" & i - 1, sSaveTableC)
					
					sSaveTableC = oSaveTable.displayflag
					SetConfigValueC("SaveTable_" & i - 1 & "_DisplayFlag", sSaveTableC)
					
					sSaveTableC = oSaveTable.displayexp
					SetConfigValueC("SaveTable_" & i - 1 & "_DisplayExp", sSaveTableC)
					
					sSaveTableC = oSaveTable.displayrecmax
					SetConfigValueC("SaveTable_" & i - 1 & "_DisplayRecMax", sSaveTableC)
					
					sSaveTableC = oSaveTable.mastertable
					' A table built from the old layout has no master table. If Nothing is stored,
					' GetConfigValueC treats it as empty and later returns "".
					SetConfigValueC("SaveTable_" & i - 1 & "_MasterTable", sSaveTableC)
					
					For j = 1 To oSaveTable.cRecordsCollection.Count
						oSaveRecord = oSaveTable.cRecordsCollection.Item(j)
						
						sSaveRecordC = oSaveRecord.field_c & braraVio.Constants.csTabDelim
						sSaveRecordC = sSaveRecordC & oSaveRecord.field_t
						
						SetConfigValueC("SaveRecord_" & i - 1 & "." & j - 1, sSaveRecordC)
					Next j
					
					' Tables from GetSaveTablesOld have no input collection, so this check avoids
					' reading Count on Nothing.
					If oSaveTable.cMasterTableFormCollection IsNot Nothing Then
						For j = 1 To oSaveTable.cMasterTableFormCollection.Count
							oInputRecord = oSaveTable.cMasterTableFormCollection.Item(j)
							
							sSaveRecordC = oInputRecord.name & braraVio.Constants.csTabDelim
							sSaveRecordC = sSaveRecordC & oInputRecord.type
							
							SetConfigValueC("InputRecord_" & i - 1 & "." & j - 1, sSaveRecordC)
						Next j
					End If
				Next i
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Builds the incoming-call definitions from IncomingDef_0, IncomingDef_1, … in the old store.
	''' The scan ends at the first missing or empty number, and only three-part entries are kept.
	''' </summary>
	Friend Function GetIncomingDefOld() As Collection
		
		Dim cCol As New Collection
		GetIncomingDefOld = cCol
		
		Dim i As Long
		i = 0
		
		Try
			Dim sIncomingDef As String = CStr(GetConfigValueOld("IncomingDef_" & i, ""))
			
			Do While sIncomingDef <> ""
				
				Dim caParts() As String = Split(sIncomingDef, braraVio.Constants.csTabDelim)
				
				If UBound(caParts) = 2 Then
					Dim oIncomingRec As rIncomingRecord
					
					oIncomingRec.activ = caParts(0) & ""
					oIncomingRec.number = caParts(1) & ""
					oIncomingRec.name = caParts(2) & ""
					
					' The key uses the entry number even when earlier entries were skipped. With
					' entry 1 malformed, the keys are IR_0 and IR_2.
					cCol.Add(oIncomingRec, "IR_" & i)
				End If
				
				i = i + 1
				sIncomingDef = CStr(GetConfigValueOld("IncomingDef_" & i, ""))
			Loop 
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Function
	
	''' <summary>
	''' Same parsing as GetIncomingDefOld, reading from the A store; SetIncomingDef writes this
	''' format.
	''' </summary>
	Friend Function GetIncomingDef() As Collection
		
		Dim cCol As New Collection
		GetIncomingDef = cCol
		
		Dim i As Long
		i = 0
		
		Try
			Dim sIncomingDef As String = CStr(GetConfigValueA("IncomingDef_" & i, ""))
			
			Do While sIncomingDef <> ""
				
				Dim caParts() As String = Split(sIncomingDef, braraVio.Constants.csTabDelim)
				
				If UBound(caParts) = 2 Then
					Dim oIncomingRec As rIncomingRecord
					
					oIncomingRec.activ = caParts(0) & ""
					oIncomingRec.number = caParts(1) & ""
					oIncomingRec.name = caParts(2) & ""
					
					cCol.Add(oIncomingRec, "IR_" & i)
				End If
				
				i = i + 1
				sIncomingDef = CStr(GetConfigValueA("IncomingDef_" & i, ""))
			Loop 
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Function
	
	''' <summary>
	''' Replaces the IncomingDef_n entries in A with the given definitions, taken by key IR_0, IR_1,
	''' … and numbered from 0.
	''' </summary>
	Friend Sub SetIncomingDef(cCollection As Collection)
		
		Try
			Dim i As Long
			i = 0
			
			Do While m_oConfigurationA.Contains("IncomingDef_" & i)
				m_oConfigurationA.Remove("IncomingDef_" & i)
				i = i + 1
			Loop 
			
			Dim sIncomingDef As String
			If cCollection.Count > 0 Then
				i = 0
				' The walk ends at the first missing key. A collection from GetIncomingDef with a
				' skipped entry, such as keys IR_0 and IR_2, writes back only IR_0.
				Do While cCollection.Contains("IR_" & i)
					
					Dim oIncomingRec As rIncomingRecord = cCollection.Item("IR_" & i)
					sIncomingDef = oIncomingRec.activ & braraVio.Constants.csTabDelim
					sIncomingDef = sIncomingDef & oIncomingRec.number & braraVio.Constants.csTabDelim
					sIncomingDef = sIncomingDef & oIncomingRec.name
					
					SetConfigValueA("IncomingDef_" & i, sIncomingDef)
					i = i + 1
				Loop 
			End If
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Empties the A–D stores but leaves the old store as it is.
	''' </summary>
	Friend Sub Clear()
		
		Try
			m_oConfigurationA.Clear()
			m_oConfigurationB.Clear()
			m_oConfigurationC.Clear()
			m_oConfigurationD.Clear()
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Empties only the old store; ReadOld calls it before reloading.
	''' </summary>
	Friend Sub ClearOld()
		
		Try
			m_oConfigurationOld.Clear()
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Writes the stores to their backends and shows one warning if any step fails. Failures do not
	''' stop the later steps; each one only clears bReturn.
	''' </summary>
	Friend Sub Save()
		
		Dim cTabCol As New Collection
		Dim cTables() As String
		Dim sTable As String
		Dim bReturn As Boolean
		Try
			bReturn = True
			
			' The registry object is cleared before any of its save calls.
			m_oRegistry.Clear()
			If myApp.oDatabase.IsDb() Then
				' B is written only when SaveInDBFlag is not "1"; otherwise its settings live in A
				' and are saved with A.
				If Not (GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1") = "1") Then
					If Not (m_oRegistry.RegistrySaveB(m_oConfigurationB)) Then
						bReturn = False
					End If
				End If
				' With a database, A goes to user properties; without one, it goes to the registry
				' below.
				If Not (m_oProperties.UserPropertiesSave(m_oConfigurationA)) Then
					bReturn = False
				End If
				
				' C and the incoming definitions are written to the database only for an admin;
				' for other users these changes are not persisted.
				If myApp.oDatabase.IsDbAdmin() Then
					If Not (m_oProperties.DbPropertiesSave(m_oConfigurationC)) Then
						bReturn = False
					End If
					' Incoming definitions are kept in A, so A is written a second time here as
					' database-level incoming properties.
					If Not (m_oProperties.DbIncomingPropertiesSave(m_oConfigurationA)) Then
						bReturn = False
					End If
					
					If Not (myApp.oDatabase.LoadTablesToTable(cTables)) Then
						bReturn = False
					End If
					
					' Search properties are written once per table that LoadTablesToTable
					' returned; save-record properties are written once for all tables together.
					For Each sTable In cTables
						If Not (m_oProperties.TableSearchPropertiesSave(m_oConfigurationC, sTable)) Then
							bReturn = False
						End If
					Next sTable
					
					If Not (m_oProperties.TableSaveRecordPropertiesSave(m_oConfigurationC, cTables)) Then
						bReturn = False
					End If
				End If
			Else
				If Not (GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1") = "1") Then
					If Not (m_oRegistry.RegistrySaveB(m_oConfigurationB)) Then
						bReturn = False
					End If
				End If
				If Not (m_oRegistry.RegistrySaveA(m_oConfigurationA)) Then
					bReturn = False
				End If
			End If
			
			' D is written to the registry in both branches, so SaveInDBFlag is stored even when
			' the database is used.
			If Not (m_oRegistry.RegistrySaveD(m_oConfigurationD)) Then
				bReturn = False
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
			bReturn = False
		End Try
		
		' Any number of failed steps produces this single warning.
		If Not (bReturn) Then
			WarningMessage(myApp.Lang.Text(96, "An error occurred while saving the user settings."))
		End If
		
	End Sub
	
	''' <summary>
	''' Loads the stores. If the registry reports the earlier layout, it reads the old store and
	''' converts it; otherwise it clears A–D and reloads them from their backends. Failures of the
	''' individual reads are not reported.
	''' </summary>
	Friend Sub Read()
		
		Dim cTables(1) As String
		Dim sTable As String
		Dim bReturn As Boolean
		Try
			If Not m_oRegistry.IsNewConfiguration() Then
				Call ReadOld()
				Call ConvertOldToNew()
			Else
				' Clearing first keeps settings from a previous load from surviving when a backend
				' no longer has them.
				Call Clear()
				
				' D is read first because it holds SaveInDBFlag, which decides below whether B is
				' read from the registry.
				bReturn = m_oRegistry.RegistryReadD(m_oConfigurationD)
				Dim sSaveInDB As String = GetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1")
				
				' With a database, C comes from per-table search properties, save-record
				' properties and database properties, while A comes from user and incoming
				' properties. Without one, only the registry is used.
				If myApp.oDatabase.IsDb() Then
					Call myApp.oDatabase.LoadTablesToTable(cTables)
					
					For Each sTable In cTables
						bReturn = m_oProperties.TableSearchPropertiesRead(m_oConfigurationC, sTable)
					Next sTable
					bReturn = m_oProperties.TableSaveRecordPropertiesRead(m_oConfigurationC, cTables)
					
					' B is read only when its settings are not kept in A, which mirrors the test
					' in Save.
					If Not (sSaveInDB = "1") Then bReturn = m_oRegistry.RegistryReadB(m_oConfigurationB)
					bReturn = m_oProperties.UserPropertiesRead(m_oConfigurationA)
					bReturn = m_oProperties.DbPropertiesRead(m_oConfigurationC)
					
					If Not (m_oProperties.DbIncomingPropertiesRead(m_oConfigurationA)) Then
					End If
					
				Else
					If Not (sSaveInDB = "1") Then bReturn = m_oRegistry.RegistryReadB(m_oConfigurationB)
					bReturn = m_oRegistry.RegistryReadA(m_oConfigurationA)
				End If
			End If
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Reloads the old store from the registry, then writes DebugMode back through its getter. As a
	''' result, an absent or empty DebugMode is stored as "0".
	''' </summary>
	Friend Sub ReadOld()
		
		Dim cTables(1) As String
		Try
			Call ClearOld()
			
			Call m_oRegistry.RegistryReadOld(m_oConfigurationOld)
			
			Dim sValue As String
			
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_DebugMode", "0")
			Call SetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_DebugMode", sValue)
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
		End Try
		
	End Sub
	
	''' <summary>
	''' Copies the old-layout values into A–D with their defaults applied, and rewrites lists
	''' through their setters in the new numbering. Line-related settings go to A or B depending on
	''' the old SaveInDBFlag. Any error clears A–D, so a failed conversion leaves no partial new
	''' configuration.
	''' </summary>
	Private Sub ConvertOldToNew()
		
		Try
			Dim sValue As String
			Dim i As Long
			
			i = 0
			' Runs for i = 0 through 9, ten passes. A ComboIndex value is copied only when it is
			' set, so missing ones stay absent in A.
			Do 
				sValue = myApp.oConfiguration.GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_ComboIndex" & i, "")
				If sValue <> "" Then
					SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ComboIndex" & i, sValue)
				End If
				i = i + 1
			Loop Until i > 9
			
			' Each setting is copied with its default applied. For example, an old store without
			' Width gives A a Width of "385".
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_Width", "385")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Width", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_Height", "385")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Height", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_Top", "0")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Top", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_Left", "0")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_Left", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_ToolbarFlag", "1")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ToolbarFlag", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_NoteFlag", "0")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_NoteFlag", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_StatusFlag", "1")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_StatusFlag", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_SplitterDistance", "139")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_SplitterDistance", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_DeleteRecordFlag", "0")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DeleteRecordFlag", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", "1")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimitFlag", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", "100")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RecordLimit", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_KeepUntakenFlag", "1")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_KeepUntakenFlag", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_ShowIncomingFlag", "1")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_ShowIncomingFlag", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_WindowToTopFlag", "1")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_WindowToTopFlag", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_DefaultTable", "Aktivitaeten")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DefaultTable", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_HotKeyCall", "<Strg>+F8")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyCall", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_HotKeyDrop", "<Strg>+F9")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyDrop", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_HotKeyAnswer", "<Strg>+F7")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyAnswer", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_HotKeyFocus", "<Strg>+F6")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyFocus", sValue)
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_HotKeyUse", "0")
			SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_HotKeyUse", sValue)
			
			
			' An old layout with no incoming definitions leaves A without any IncomingDef entries.
			Dim cCollection As Collection = GetIncomingDefOld()
			If Not IsNothing(cCollection) Then
				If cCollection.Count > 0 Then
					Call SetIncomingDef(cCollection)
				End If
			End If
			
			' The old flag decides whether these line settings go to A directly or to B.
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1")
			If sValue = "1" Then
				
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_PBXFlag", "0")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_PBXFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_LenInternalNum", "3")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_LenInternalNum", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_DisplayCanonicalFlag", "1")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_DisplayCanonicalFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_LineName", "")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_LineName", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeLocalFlag", "0")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeLocalFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeRemoteFlag", "0")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeRemoteFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_RemoveFirstFlag", "0")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_RemoveFirstFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_AddPrefixFlag", "0")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_AddPrefixFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_FirstToRemove", "")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_FirstToRemove", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_PrefixToAdd", "")
				SetConfigValueA("PELDEVEX_UserSettings.PELDEVEX_PrefixToAdd", sValue)
			Else
				' The flag is written into D before the SetConfigValueB calls, because those calls
				' read the flag from D. Without this step, D would still default to "1" and every
				' value would land in A instead of B.
				SetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_PBXFlag", "0")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PBXFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_LenInternalNum", "3")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LenInternalNum", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_DisplayCanonicalFlag", "1")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_DisplayCanonicalFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_LineName", "")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_LineName", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeLocalFlag", "0")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeLocalFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeRemoteFlag", "0")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveAreaCodeRemoteFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_RemoveFirstFlag", "0")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_RemoveFirstFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_AddPrefixFlag", "0")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_AddPrefixFlag", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_FirstToRemove", "")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_FirstToRemove", sValue)
				sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_PrefixToAdd", "")
				SetConfigValueB("PELDEVEX_UserSettings.PELDEVEX_PrefixToAdd", sValue)
			End If
			
			cCollection = Nothing
			' Search rules and save tables move from the old store into C. GetSearchRulesOld and
			' GetSaveTablesOld return defaults when nothing is stored, so C always receives at
			' least the default set.
			cCollection = GetSearchRulesOld()
			If Not IsNothing(cCollection) Then
				If cCollection.Count > 0 Then
					Call SetSearchRules(cCollection)
				End If
			End If
			
			cCollection = Nothing
			cCollection = GetSaveTablesOld()
			If Not IsNothing(cCollection) Then
				If cCollection.Count > 0 Then
					Call SetSaveTables(cCollection)
				End If
			End If
			
			
			
			
			' A missing direct-dial setting becomes "Durchwahl" in C.
			sValue = GetConfigValueOld("PELDEVEX_DatabaseSettings.PELDEVEX_DirectDial", "Durchwahl")
			SetConfigValueC("PELDEVEX_DatabaseSettings.PELDEVEX_DirectDial", sValue)
			
			
			
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_DebugMode", "0")
			SetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_DebugMode", sValue)
			' The flag is written to D in both branches, so Read and Save see the converted
			' choice.
			sValue = GetConfigValueOld("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", "1")
			SetConfigValueD("PELDEVEX_UserSettings.PELDEVEX_SaveInDBFlag", sValue)
			
		Catch ex As Exception
			ErrorAction(System.Reflection.MethodBase.GetCurrentMethod(), ex.ToString(), ex.Message, , False, True)
			' Only A–D are cleared; the old store still holds what ReadOld loaded.
			Call Clear()
		End Try
		
	End Sub
	
	''' <summary>
	''' Passes through the registry object's flag of the same name.
	''' </summary>
	Friend Function GetSymeMexRegistryFlag() As Boolean
		
		Dim bA As Boolean = m_oRegistry.GetSymeMexRegistryFlag()
		
		Return bA
		
	End Function
	
End Class
