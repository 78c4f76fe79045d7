' Turns delimited source records into import rows, using a column mapping that is set up elsewhere
' in the class. GetRow2013 copies one cEYUData record into a new EYURow that has a single PDETS
' payment entry, choosing some fields by UseTaxYearEnd. Each of the three cell readers finds a
' field the same way: the upper-cased name goes through Keys to a DCols format, whose SrcCol
' selects an SCols entry, whose 1-based ColId indexes Flds. A negative SrcCol or a column past the
' end of the record gives an empty string. The readers differ only in how they treat the value
' afterwards: date conversion, pound-sign removal, or upper-casing with padding.
Option Explicit On

Imports VELROLIXBase

Partial Public Class cEYUImport : Inherits _IImport

#Region " Date Setting "

#End Region

#Region " Data Column Assignments "

    ''' <summary>
    ''' Returns a new row each call and leaves Dta unchanged; RowID is stored exactly as passed in.
    ''' </summary>
    Private Function GetRow2013(ByVal Dta As cEYUData, ByVal RowID As Long) As EYURow

        Dim OneRow As New EYURow
        ' The row carries exactly one payment entry, and every payment field below is written to
        ' index 0.
        OneRow.Payts = New PDETS() {New PDETS}

        OneRow.RowID = RowID
        OneRow.EDNINO = Dta.EDNINO
        OneRow.EDTtl = Dta.EDTtl
        OneRow.EDFore1 = Dta.EDFore1
        OneRow.EDFore2 = Dta.EDFore2
        OneRow.EDInitials = Dta.EDInitials
        OneRow.EDSur = Dta.EDSur
        OneRow.EDAddLine1 = Dta.EDAddLine1
        OneRow.EDAddLine2 = Dta.EDAddLine2
        OneRow.EDAddLine3 = Dta.EDAddLine3
        OneRow.EDAddLine4 = Dta.EDAddLine4
        OneRow.EDAddUKPostcode = Dta.EDAddUKPostcode
        OneRow.EDAddForeignCountry = Dta.EDAddForeignCountry
        OneRow.EDBirthDate = Dta.EDBirthDate
        OneRow.EDGender = Dta.EDGender
        OneRow.EDPassportNumber = Dta.EDPassportNumber
        OneRow.EDPtnrNINO = Dta.EDPtnrNINO
        OneRow.EDPtnrFore1 = Dta.EDPtnrFore1
        OneRow.EDPtnrFore2 = Dta.EDPtnrFore2
        OneRow.EDPtnrInitials = Dta.EDPtnrInitials
        OneRow.EDPtnrSur = Dta.EDPtnrSur
        OneRow.Payts(0).EtStrStartDate = Dta.EtStrStartDate
        OneRow.Payts(0).EtStrStartDec = Dta.EtStrStartDec
        OneRow.Payts(0).EtStrStudentLoan = Dta.EtStrStudentLoan
        OneRow.Payts(0).EtStrSecondedStayOver6Months = Dta.EtStrSecondedStayOver6Months
        OneRow.Payts(0).EtStrSecondedStayLessThan6Months = Dta.EtStrSecondedStayLessThan6Months
        OneRow.Payts(0).EtStrSecondedInOutUK = Dta.EtStrSecondedInOutUK
        OneRow.Payts(0).EtStrSecondedEEACommCit = Dta.EtStrSecondedEEACommCit
        OneRow.Payts(0).EtStrSecondedEPM6 = Dta.EtStrSecondedEPM6
        OneRow.Payts(0).EtStrOccPensionBereaved = Dta.EtStrOccPensionBereaved
        OneRow.Payts(0).EtStrOccPensionAmount = Dta.EtStrOccPensionAmount
        OneRow.Payts(0).EtPayId = Dta.EtPayId
        OneRow.Payts(0).EtLeavingDate = Dta.EtLeavingDate
        OneRow.Payts(0).EtPymtTaxCode = Dta.EtPymtTaxCode
        OneRow.Payts(0).EtPymtTaxCodeBasisNonCumulative = Dta.EtPymtTaxCodeBasisNonCumulative
        OneRow.Payts(0).EtPymtTaxablePay = Dta.EtPymtTaxablePay
        OneRow.Payts(0).EtPymtStudentLoanRecovered = Dta.EtPymtStudentLoanRecovered
        OneRow.Payts(0).EtPymtTaxDeductedOrRefunded = Dta.EtPymtTaxDeductedOrRefunded
        ' Both branches read the same source fields but store them in different targets. Before
        ' 2016 the OSPP and ASPP values land in EtPymtOSPPYTD and EtPymtASPPYTD. From 2016 the
        ' same values land in EtPymtSPPYTD and EtPymtShPPYTD. SSP is blanked in both branches.
        If UseTaxYearEnd < 2016 Then
            OneRow.Payts(0).EtPymtSSPYTD = ""
            OneRow.Payts(0).EtPymtSMPYTD = Dta.EtPymtSMPYTD
            OneRow.Payts(0).EtPymtOSPPYTD = Dta.EtPymtOSPPYTD
            OneRow.Payts(0).EtPymtSAPYTD = Dta.EtPymtSAPYTD
            OneRow.Payts(0).EtPymtASPPYTD = Dta.EtPymtASPPYTD
        Else
            OneRow.Payts(0).EtPymtSSPYTD = ""
            OneRow.Payts(0).EtPymtSMPYTD = Dta.EtPymtSMPYTD
            OneRow.Payts(0).EtPymtSPPYTD = Dta.EtPymtOSPPYTD
            OneRow.Payts(0).EtPymtSAPYTD = Dta.EtPymtSAPYTD
            OneRow.Payts(0).EtPymtShPPYTD = Dta.EtPymtASPPYTD
        End If


        ' Sets slots 1 to 4 to empty strings first, so any slot that the copy loop below does not
        ' reach is blank rather than left unset.
        For I As Integer = 1 To 4
            OneRow.Payts(0).EtNILnVNIletter(I) = ""
            OneRow.Payts(0).EtNILnVAtLEL(I) = ""
            OneRow.Payts(0).EtNILnVLELtoPT(I) = ""
            OneRow.Payts(0).EtNILnVPTtoUAP(I) = ""
            OneRow.Payts(0).EtNILnVUAPtoUEL(I) = ""
            OneRow.Payts(0).EtNILnVPTtoUEL(I) = ""
            OneRow.Payts(0).EtNILnVTotalEmpNIC(I) = ""
            OneRow.Payts(0).EtNILnVEmpeeContribns(I) = ""
            OneRow.Payts(0).EtNILnVNICRefund(I) = ""
            OneRow.Payts(0).ETNILnVSCON(I) = ""
            OneRow.Payts(0).EtNILnVGEForNICsYTD(I) = ""
        Next
        ' Dta.NIL is zero-based but the row slots start at 1, so NIL(0) fills slot 1. For example,
        ' NILCount 2 fills slots 1 and 2 and leaves 3 and 4 blank; NILCount 0 skips the loop
        ' entirely.
        For i As Integer = 1 To Dta.NILCount
            OneRow.Payts(0).EtNILnVNIletter(i) = Dta.NIL(i - 1).EtNILnVNIletter
            OneRow.Payts(0).EtNILnVAtLEL(i) = Dta.NIL(i - 1).EtNILnVAtLEL
            OneRow.Payts(0).EtNILnVLELtoPT(i) = Dta.NIL(i - 1).EtNILnVLELtoPT
            ' The band fields split by year: up to 2016 the row gets PT-to-UAP and UAP-to-UEL, and
            ' from 2017 it gets PT-to-UEL. No single year fills both sets, so the other set keeps
            ' the blanks written above.
            If UseTaxYearEnd <= 2016 Then
                OneRow.Payts(0).EtNILnVPTtoUAP(i) = Dta.NIL(i - 1).EtNILnVPTtoUAP
                OneRow.Payts(0).EtNILnVUAPtoUEL(i) = Dta.NIL(i - 1).EtNILnVUAPtoUEL
            End If
            If UseTaxYearEnd >= 2017 Then
                OneRow.Payts(0).EtNILnVPTtoUEL(i) = Dta.NIL(i - 1).EtNILnVPTtoUEL
            End If
            OneRow.Payts(0).EtNILnVTotalEmpNIC(i) = Dta.NIL(i - 1).EtNILnVTotalEmpNIC
            OneRow.Payts(0).EtNILnVEmpeeContribns(i) = Dta.NIL(i - 1).EtNILnVEmpeeContribns
            OneRow.Payts(0).EtNILnVNICRefund(i) = Dta.NIL(i - 1).EtNILnVNICRefund
            ' SCON is copied only up to 2016; from 2017 it stays blank.
            If UseTaxYearEnd <= 2016 Then
                OneRow.Payts(0).ETNILnVSCON(i) = Dta.NIL(i - 1).ETNILnVSCON
            End If
            OneRow.Payts(0).EtNILnVGEForNICsYTD(i) = Dta.NIL(i - 1).EtNILnVGEForNICsYTD
        Next

        OneRow.Payts(0).EtPaymentToANonIndividual = Dta.EtPaymentToANonIndividual
        OneRow.Payts(0).EtPymtBenefitsTaxedViaPayroll = Dta.EtPymtBenefitsTaxedViaPayroll
        OneRow.Payts(0).EtPymtEmpeePenContribnsPaid = Dta.EtPymtEmpeePenContribnsPaid
        OneRow.Payts(0).EtPymtEmpeePenContribnsNotPaid = Dta.EtPymtEmpeePenContribnsNotPaid
        OneRow.Payts(0).EtPymtTrivialCommutationPayment1 = Dta.EtPymtTrivialCommutationPayment1
        OneRow.Payts(0).EtPymtTrivialCommutationPaymentType1 = Dta.EtPymtTrivialCommutationPaymentType1
        OneRow.Payts(0).EtPymtTrivialCommutationPayment2 = Dta.EtPymtTrivialCommutationPayment2
        OneRow.Payts(0).EtPymtTrivialCommutationPaymentType2 = Dta.EtPymtTrivialCommutationPaymentType2
        OneRow.Payts(0).EtPymtTrivialCommutationPayment3 = Dta.EtPymtTrivialCommutationPayment3
        OneRow.Payts(0).EtPymtTrivialCommutationPaymentType3 = Dta.EtPymtTrivialCommutationPaymentType3
        OneRow.Payts(0).FlexiblyAccessingPensionRights = Dta.FlexiblyAccessingPensionRights
        ' The year gates add up. A 2020 row gets the 2017, 2018, 2019 and 2020 fields, while a
        ' 2017 row gets only the first group.
        If UseTaxYearEnd >= 2017 Then
            OneRow.Payts(0).TaxRegime = Dta.TaxRegime
            OneRow.Payts(0).PensionDeathBenefits = Dta.PensionDeathBenefits
            OneRow.Payts(0).FDTaxable = Dta.FDTaxable
            OneRow.Payts(0).FDNonTaxable = Dta.FDNonTaxable
        End If
        If UseTaxYearEnd >= 2018 Then
            OneRow.Payts(0).SerIllHlthLS = Dta.SerIllHlthLS
        End If
        If UseTaxYearEnd >= 2019 Then
            OneRow.Payts(0).DRincome = Dta.DRIncome
        End If
        If UseTaxYearEnd >= 2020 Then
            OneRow.Payts(0).HasPostGrad = Dta.HasPostGrad
            OneRow.Payts(0).PostGrad = Dta.PostGrad
        End If
        Return OneRow

    End Function

    ''' <summary>
    ''' Reads a date cell. When CSV is True the raw text is passed through GenDateString using
    ''' CSV_DateForm. That conversion also runs when the column lies beyond the record, in which
    ''' case it receives an empty string.
    ''' </summary>
    Private Function GetCellDataDt(ByVal Flds() As String, ByVal N As String, ByVal CSV As Boolean) As String
        Dim Ans As String = ""
        ' Upper-casing the name makes the lookup case-insensitive, provided Keys was filled with
        ' upper-case names.
        Dim CNm As Long = Keys(UCase(N))
        Dim LclFrmt As ColMatching.Frmts = DCols(CNm)
        Dim SColNo As Integer

        If LclFrmt.SrcCol >= 0 Then
            ' ColId counts from 1, so ColId 3 reads Flds(2).
            SColNo = SCols(LclFrmt.SrcCol).ColId - 1
            ' A record shorter than the mapping gives an empty value instead of an index error.
            If SColNo < Flds.Length Then Ans = Flds(SColNo)
            If CSV Then Ans = GenDateString(Ans, Me.CSV_DateForm)
        End If
        ' A value made only of whitespace becomes empty; any other value keeps its surrounding
        ' spaces.
        If Trim(Ans) = "" Then Ans = ""
        Return Ans
    End Function

    ''' <summary>
    ''' When StripOutPS is True every pound sign is removed, so "£1,200" becomes "1,200". Unlike the
    ''' date reader, no other conversion is done.
    ''' </summary>
    Private Function GetCellData(ByVal Flds() As String, ByVal N As String,
                                 Optional ByVal StripOutPS As Boolean = False) As String
        Dim Ans As String = ""
        Dim CNm As Long = Keys(UCase(N))
        Dim LclFrmt As ColMatching.Frmts = DCols(CNm)
        Dim SColNo As Integer

        If LclFrmt.SrcCol >= 0 Then
            SColNo = SCols(LclFrmt.SrcCol).ColId - 1
            If SColNo < Flds.Length Then Ans = Flds(SColNo)
            If StripOutPS Then Ans = Replace(Ans, "£", "")
        End If
        If Trim(Ans) = "" Then Ans = ""
        Return Ans
    End Function

    ''' <summary>
    ''' Upper-cases the cell and passes it to PadString with length 9. Unlike the other readers, it
    ''' does not collapse blank values first, so a missing column sends an empty string to
    ''' PadString.
    ''' </summary>
    Private Function GetCellDataN(ByVal Flds() As String, ByVal N As String) As String
        Dim Ans As String = ""
        Dim CNm As Long = Keys(UCase(N))
        Dim LclFrmt As ColMatching.Frmts = DCols(CNm)
        Dim SColNo As Integer

        If LclFrmt.SrcCol >= 0 Then
            SColNo = SCols(LclFrmt.SrcCol).ColId - 1
            If SColNo < Flds.Length Then Ans = UCase(Flds(SColNo))
        End If
        Return PadString(Ans, 9)
    End Function


#End Region

End Class
