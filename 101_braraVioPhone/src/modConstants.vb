Namespace Global.braraVio.Constants

    Friend Module modConstants

        ''' <summary>
        ''' Separates the fields of a value in configuration C, e.g. a search rule
        ''' "Adressen" &amp; csTabDelim &amp; "Telefon1" &amp; csTabDelim &amp; "Name()" &amp; csTabDelim &amp; "SR_0":
        ''' the character that clsConfiguration writes and splits these values with (Chr(1)).
        ''' </summary>
        Friend Const csTabDelim As String = ChrW(1)

    End Module

End Namespace
