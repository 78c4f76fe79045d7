''' <summary>
''' The National Insurance figures of one NI category letter for a payment: the earnings in each band
''' and the contributions, as amounts.
''' </summary>
Public Structure NILettersV

    Public Letter, SCON As String
    Public GrossForNI, GrossForNIYTD, LEL, LELtoST, STtoPT, LELtoPT, UAP, UEL, EmrConts, EmeConts As Decimal
    Public DefermentRefunds As String

End Structure
