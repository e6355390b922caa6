''' <summary>
''' Positions of the PELDEVEX_CallLog fields in the field list that clsProtocolDbSql reads with
''' GetValues, in the order in which ReadRecords fills that list.
''' </summary>
Friend Enum orgFieldName
    orgBeginTime
    orgConnectedTime
    orgExternalPhoneNo
    orgInbound
    orgOutbound
    orgState
    orgWasConnected
    orgImageIndex
    orgCallerName
    orgCharges
    orgChargeUnits
    orgInternalName
    orgInternalPhoneNo
    orgNoteBody
    orgNoteTitle
    orgUserName
    orgIsSaved
End Enum
