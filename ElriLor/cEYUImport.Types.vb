' Declares plain data holders nested in the partial class cEYUImport. Each EYURow carries one
' person's identifying and address fields plus an array of PDETS records. Each PDETS carries one
' set of payment and contribution fields. No methods live here, so the types share no state and
' need no order of calls. Every value except RowID is held as text, so these types do no numeric
' or date checking.
Imports VELROLIXBase
Imports hsdpd = AlveNia

Partial Public Class cEYUImport
    Inherits _IImport


    ''' <summary>
    ''' Record attached to an EYURow through its Payts array; every member stays Nothing until
    ''' assigned.
    ''' </summary>
    Public Class PDETS

        Public EtStrStartDate As String
        Public EtStrStartDec As String
        Public EtStrStudentLoan As String
        Public EtStrSecondedStayOver6Months As String
        Public EtStrSecondedStayLessThan6Months As String
        Public EtStrSecondedInOutUK As String
        Public EtStrSecondedEEACommCit As String
        Public EtStrSecondedEPM6 As String
        Public EtStrOccPensionBereaved As String
        Public EtStrOccPensionAmount As String
        Public EtPayId As String
        Public EtLeavingDate As String
        Public EtPymtTaxCode As String
        Public EtPymtTaxCodeBasisNonCumulative As String
        Public EtPymtTaxablePay As String
        Public EtPymtStudentLoanRecovered As String
        Public EtPymtTaxDeductedOrRefunded As String
        Public EtPymtSSPYTD As String
        Public EtPymtSMPYTD As String
        Public EtPymtOSPPYTD As String
        Public EtPymtSPPYTD As String
        Public EtPymtSAPYTD As String
        Public EtPymtASPPYTD As String
        Public EtPymtShPPYTD As String
        Public EtPymtBenefitsTaxedViaPayroll As String
        Public EtPymtEmpeePenContribnsPaid As String
        Public EtPymtEmpeePenContribnsNotPaid As String
        Public EtPaymentToANonIndividual As String
        Public EtPymtTrivialCommutationPayment1 As String
        Public EtPymtTrivialCommutationPaymentType1 As String
        Public EtPymtTrivialCommutationPayment2 As String
        Public EtPymtTrivialCommutationPaymentType2 As String
        Public EtPymtTrivialCommutationPayment3 As String

        Public EtPymtTrivialCommutationPaymentType3 As String

        Public FlexiblyAccessingPensionRights As String
        Public TaxRegime As String
        Public PensionDeathBenefits As String


        Public FDTaxable As String
        Public FDNonTaxable As String
        Public SerIllHlthLS As String

        ''' <summary>
        ''' In VB "(4)" sets an upper bound of 4, so each of these parallel arrays has five slots,
        ''' indices 0 through 4; the same index across the arrays describes one line, and code
        ''' reading them must stay within that bound.
        ''' </summary>
        Public EtNILnVNIletter(4) As String
        Public EtNILnVAtLEL(4) As String
        Public EtNILnVLELtoPT(4) As String
        Public EtNILnVPTtoUAP(4) As String
        Public EtNILnVUAPtoUEL(4) As String
        Public EtNILnVTotalEmpNIC(4) As String
        Public EtNILnVEmpeeContribns(4) As String
        Public EtNILnVNICRefund(4) As String
        Public ETNILnVSCON(4) As String
        Public EtNILnVGEForNICsYTD(4) As String
        Public EtNILnVPTtoUEL(4) As String

        Public DRincome As String
        Public HasPostGrad As String
        Public PostGrad As String
    End Class

    Public Class EYURow
        Public PRID As String
        Public PAYEREF As String
        ''' <summary>
        ''' Only non-text field in the row; as a Long it defaults to 0, so an unassigned RowID reads
        ''' as 0 rather than Nothing.
        ''' </summary>
        Public RowID As Long
        Public EDNINO As String
        Public EDTtl As String
        Public EDFore1 As String
        Public EDFore2 As String
        Public EDInitials As String
        Public EDSur As String
        Public EDAddLine1 As String
        Public EDAddLine2 As String
        Public EDAddLine3 As String
        Public EDAddLine4 As String
        Public EDAddUKPostcode As String
        Public EDAddForeignCountry As String
        Public EDBirthDate As String
        Public EDGender As String

        Public EDPassportNumber As String
        Public EDPtnrNINO As String
        Public EDPtnrFore1 As String
        Public EDPtnrFore2 As String
        Public EDPtnrInitials As String
        Public EDPtnrSur As String

        ''' <summary>
        ''' Declared without a size, so it is Nothing until an array is assigned; callers must check
        ''' that before looping over it.
        ''' </summary>
        Public Payts() As PDETS

    End Class
End Class
