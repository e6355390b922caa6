''' <summary>
''' Declares an STA-threaded entry point whose body does nothing.
''' </summary>
Module modMain
	<STAThread()> _
	Friend Sub main()

	End Sub
End Module
