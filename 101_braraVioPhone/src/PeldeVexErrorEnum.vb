''' <summary>
''' Codes run consecutively upward from -2147209216 (0x80043000). All of them are negative, so the
''' HRESULT failure bit is set.
''' </summary>
Public Enum PeldeVexErrorEnum

  PELDEVEX_E_DBCURRENTLYCONFIGURING = -2147209216

  PELDEVEX_E_EXTERNALDATABASE = -2147209215

  PELDEVEX_E_STANDALONE = -2147209214

  PELDEVEX_E_NOREADPERMISSION = -2147209213

  PELDEVEX_E_ITEMNOTFOUND = -2147209212

  ''' -------------------------------------------------------------------------
  ''' <summary>
  ''' Gets raised if there is no selected row in the view.
  ''' </summary>
  ''' -------------------------------------------------------------------------
  PELDEVEX_E_NOSELECTION = -2147209211

  ''' -------------------------------------------------------------------------
  ''' <summary>
  ''' Gets called if e.g. a recent task has been started and the selected 
  ''' call has been deleted.
  ''' </summary>
  ''' -------------------------------------------------------------------------
  PELDEVEX_E_CALLDELETED = -2147209210

End Enum
