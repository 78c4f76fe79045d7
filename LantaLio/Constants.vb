''' <summary>
''' Lengths of the upgrade progress bar. MaxconstNoUpdateSteps is the version the steps end at;
''' Stage15Steps counts the fixed points at which Vers14to15 advances the bar.
''' </summary>
Module Constants
    Public Const MaxconstNoUpdateSteps As Integer = MaxVersion
    Public Const Stage15Steps As Integer = 10
End Module
