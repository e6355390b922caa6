' Builds a clsCTI_Client_DataExchange for the given interface, logging and returning Nothing if
' construction throws, so callers must check for Nothing before calling Start_Exchanging.
Imports Microsoft.Win32

Friend Class clsCTI_Client_DataExchange_Factory

    Friend Shared Function CTI_Client_DataExchange_Create(ByVal _oIbraraVioFunctionalityForCTIClient As IbraraVioFunctionalityForCTIClient) As clsCTI_Client_DataExchange
        Dim oResult As clsCTI_Client_DataExchange = Nothing
        Try
            oResult = New clsCTI_Client_DataExchange(_oIbraraVioFunctionalityForCTIClient)
        Catch ex As Exception
            modError.ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", False, True)
        End Try
        Return oResult
    End Function

End Class
