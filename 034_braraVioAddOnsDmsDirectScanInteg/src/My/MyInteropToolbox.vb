#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for InteropToolbox.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyInteropToolbox
        ''' <summary>
        ''' One toolbox is created with the module and shared by every caller of My.InteropToolbox.
        ''' It is compiled only when _MyType is not Empty.
        ''' </summary>
        Private _toolbox As New Microsoft.InteropFormTools.InteropToolbox
        ''' <summary>
        ''' Returns the singleton instance of Microsoft.InteropFormTools.InteropToolbox
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Public ReadOnly Property InteropToolbox() As Microsoft.InteropFormTools.InteropToolbox
            Get
                Return _toolbox
            End Get
        End Property
    End Module

End Namespace

#End If
