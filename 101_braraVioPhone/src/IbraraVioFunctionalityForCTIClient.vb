''' <summary>
''' Contract for trying to open a contact number, with success reported as a Boolean.
''' </summary>
Friend Interface IbraraVioFunctionalityForCTIClient
  Function ContactNumber_Try_Open_In_braraVio_App(ByVal _sContactNumber As String) As Boolean
End Interface
