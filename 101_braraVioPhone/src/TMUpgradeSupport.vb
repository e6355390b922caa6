' Exposes one shared TAPIText instance, created by the module's field initializer.
Imports SolsaNor

Friend Module TMUpgradeSupport

  Friend SolsaNorTAPIText_definst As New TAPIText
End Module
