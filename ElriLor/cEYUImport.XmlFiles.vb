' Builds one XML file per payroll id from EYURow records using an EarlierYearUpdateBuilder, whose
' calls vary with UseTaxYearEnd. GenerateXML2013MultiPayrolls loops over the payroll ids. For each
' one it opens a builder through OpenObj, feeds every row with that PRID to AddEmployee, and
' passes the finished builder to CloseFile. CloseFile saves the file and appends its XML to the
' returned array. It also grows the shared per-file arrays (GenClass, GenIRMark, GenMinDt,
' GenMaxDt, GenOffNo, GenOffRef, Stats, RecCount) at the same index, so one index refers to the
' same file in all of them. GetHoursWorkedText and GetHoursWorkedCode map between hours-worked
' letters A to D and their labels.
Imports VELROLIXBase
Imports Microsoft.VisualBasic.FileIO
Imports DorveTor
Imports HmrcRtiXml
Imports VELROLIXSubmitter
Partial Public Class cEYUImport
    Inherits VELROLIXBase._IImport
    ''' <summary>
    ''' Adds one employee and all of its payments to the open builder. C counts employees, not
    ''' payments, and StatRec counts payments, so the caller gets both totals from one pass.
    ''' </summary>
    Private Sub AddEmployee(ByRef xmlObj As EarlierYearUpdateBuilder, ByVal R As EYURow, ByRef C As Long, ByRef StatRec As SubmitterStats)
        ' The employee must be initialised before its details and employments are added, because
        ' every later call on xmlObj in this method attaches to the employee started here.
        xmlObj.InitEmployee2013()
        xmlObj.AddFullEmploymentDetails2013(R.EDNINO, R.EDTtl, R.EDFore1, R.EDFore2, R.EDInitials, R.EDSur, R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, R.EDAddUKPostcode, R.EDAddForeignCountry, R.EDBirthDate, R.EDGender, R.EDPassportNumber, R.EDPtnrNINO, R.EDPtnrFore1, R.EDPtnrFore2, R.EDPtnrInitials, R.EDPtnrSur)
        ' C rises once per employee, even when R.Payts is Nothing and no employment gets written.
        C += 1
        If R.Payts IsNot Nothing Then
            For z As Integer = 0 To R.Payts.Length - 1
                ' Each payment is counted in StatRec before the year is checked. A UseTaxYearEnd
                ' outside 2013 to 2020 matches no case, so that payment is counted but adds
                ' nothing to the XML.
                StatRec.Inc("")
                ' Each branch keeps the same order: the employment first, then its payment, then
                ' four NI records. The year decides which builder overloads are used and which
                ' fields they take.
                Select Case UseTaxYearEnd
                    Case 2018, 2019, 2020
                        Dim PGR As String = ""
                        Dim HASPGR As String = ""
                        ' Only 2020 passes the post-graduate values. For 2018 and 2019, PGR and
                        ' HASPGR stay empty strings, so the shared 2018 calls still get their full
                        ' argument lists.
                        If UseTaxYearEnd >= 2020 Then
                            PGR = R.Payts(z).PostGrad
                            HASPGR = R.Payts(z).HasPostGrad
                        End If
                        xmlObj.AddEmployments2014(R.Payts(z).EtStrStartDate, R.Payts(z).EtStrStartDec, R.Payts(z).EtStrStudentLoan, R.Payts(z).EtStrSecondedStayOver6Months, R.Payts(z).EtStrSecondedStayLessThan6Months, R.Payts(z).EtStrSecondedInOutUK, R.Payts(z).EtStrSecondedEEACommCit, R.Payts(z).EtStrSecondedEPM6, R.Payts(z).EtStrOccPensionBereaved, R.Payts(z).EtStrOccPensionAmount, R.Payts(z).EtPayId, R.Payts(z).EtLeavingDate, R.Payts(z).EtPaymentToANonIndividual, HASPGR)
                        ' AddEmploymentPayt2018 is the only payment call that receives the year
                        ' itself. It covers 2018 to 2020 in one branch and adds SerIllHlthLS,
                        ' DRincome and the post-graduate value on top of the 2017 fields.
                        xmlObj.AddEmploymentPayt2018(UseTaxYearEnd, R.Payts(z).EtPymtTaxCode, "", R.Payts(z).TaxRegime, R.Payts(z).EtPymtTaxCodeBasisNonCumulative, R.Payts(z).EtPymtTaxablePay, R.Payts(z).EtPymtStudentLoanRecovered, R.Payts(z).EtPymtTaxDeductedOrRefunded, R.Payts(z).EtPymtSMPYTD, R.Payts(z).EtPymtOSPPYTD, R.Payts(z).EtPymtSPPYTD, R.Payts(z).EtPymtSAPYTD, R.Payts(z).EtPymtASPPYTD, R.Payts(z).EtPymtShPPYTD, R.Payts(z).EtPymtBenefitsTaxedViaPayroll, R.Payts(z).EtPymtEmpeePenContribnsPaid, R.Payts(z).EtPymtEmpeePenContribnsNotPaid, R.Payts(z).EtPymtTrivialCommutationPayment1, R.Payts(z).EtPymtTrivialCommutationPaymentType1, R.Payts(z).EtPymtTrivialCommutationPayment2, R.Payts(z).EtPymtTrivialCommutationPaymentType2, R.Payts(z).EtPymtTrivialCommutationPayment3, R.Payts(z).EtPymtTrivialCommutationPaymentType3, Converters.SToB(R.Payts(z).FlexiblyAccessingPensionRights), Converters.SToB(R.Payts(z).PensionDeathBenefits), R.Payts(z).FDTaxable, R.Payts(z).FDNonTaxable, Converters.SToB(R.Payts(z).SerIllHlthLS), R.Payts(z).DRincome, PGR)
                        ' The NI arrays are read at indices 1 to 4, so each payment needs entries
                        ' up to index 4. Each iteration adds one NI record, giving four per
                        ' payment.
                        For g As Integer = 1 To 4
                            xmlObj.AddEmptNIRec2017(R.Payts(z).EtNILnVNIletter(g), R.Payts(z).EtNILnVAtLEL(g), R.Payts(z).EtNILnVLELtoPT(g), R.Payts(z).EtNILnVPTtoUEL(g), R.Payts(z).EtNILnVTotalEmpNIC(g), R.Payts(z).EtNILnVEmpeeContribns(g), R.Payts(z).EtNILnVNICRefund(g), R.Payts(z).EtNILnVGEForNICsYTD(g))
                        Next
                    ' 2017 uses the 2017 payment call with TaxRegime but without the 2018 extras.
                    ' The NI record has the same 2017 shape as later years, with no UAP bands and
                    ' no SCON.
                    Case 2017
                        xmlObj.AddEmployments2014(R.Payts(z).EtStrStartDate, R.Payts(z).EtStrStartDec, R.Payts(z).EtStrStudentLoan, R.Payts(z).EtStrSecondedStayOver6Months, R.Payts(z).EtStrSecondedStayLessThan6Months, R.Payts(z).EtStrSecondedInOutUK, R.Payts(z).EtStrSecondedEEACommCit, R.Payts(z).EtStrSecondedEPM6, R.Payts(z).EtStrOccPensionBereaved, R.Payts(z).EtStrOccPensionAmount, R.Payts(z).EtPayId, R.Payts(z).EtLeavingDate, R.Payts(z).EtPaymentToANonIndividual, "")
                        xmlObj.AddEmploymentPayt2017(R.Payts(z).EtPymtTaxCode, "", R.Payts(z).TaxRegime, R.Payts(z).EtPymtTaxCodeBasisNonCumulative, R.Payts(z).EtPymtTaxablePay, R.Payts(z).EtPymtStudentLoanRecovered, R.Payts(z).EtPymtTaxDeductedOrRefunded, R.Payts(z).EtPymtSMPYTD, R.Payts(z).EtPymtOSPPYTD, R.Payts(z).EtPymtSPPYTD, R.Payts(z).EtPymtSAPYTD, R.Payts(z).EtPymtASPPYTD, R.Payts(z).EtPymtShPPYTD, R.Payts(z).EtPymtBenefitsTaxedViaPayroll, R.Payts(z).EtPymtEmpeePenContribnsPaid, R.Payts(z).EtPymtEmpeePenContribnsNotPaid, R.Payts(z).EtPymtTrivialCommutationPayment1, R.Payts(z).EtPymtTrivialCommutationPaymentType1, R.Payts(z).EtPymtTrivialCommutationPayment2, R.Payts(z).EtPymtTrivialCommutationPaymentType2, R.Payts(z).EtPymtTrivialCommutationPayment3, R.Payts(z).EtPymtTrivialCommutationPaymentType3, Converters.SToB(R.Payts(z).FlexiblyAccessingPensionRights), Converters.SToB(R.Payts(z).PensionDeathBenefits), R.Payts(z).FDTaxable, R.Payts(z).FDNonTaxable)
                        For g As Integer = 1 To 4
                            xmlObj.AddEmptNIRec2017(R.Payts(z).EtNILnVNIletter(g), R.Payts(z).EtNILnVAtLEL(g), R.Payts(z).EtNILnVLELtoPT(g), R.Payts(z).EtNILnVPTtoUEL(g), R.Payts(z).EtNILnVTotalEmpNIC(g), R.Payts(z).EtNILnVEmpeeContribns(g), R.Payts(z).EtNILnVNICRefund(g), R.Payts(z).EtNILnVGEForNICsYTD(g))
                        Next
                    ' 2016 drops TaxRegime and keeps fewer pension fields. It switches to the 2014
                    ' NI record, which splits the PT-to-UEL band into PTtoUAP and UAPtoUEL and
                    ' adds SCON.
                    Case 2016
                        xmlObj.AddEmployments2014(R.Payts(z).EtStrStartDate, R.Payts(z).EtStrStartDec, R.Payts(z).EtStrStudentLoan, R.Payts(z).EtStrSecondedStayOver6Months, R.Payts(z).EtStrSecondedStayLessThan6Months, R.Payts(z).EtStrSecondedInOutUK, R.Payts(z).EtStrSecondedEEACommCit, R.Payts(z).EtStrSecondedEPM6, R.Payts(z).EtStrOccPensionBereaved, R.Payts(z).EtStrOccPensionAmount, R.Payts(z).EtPayId, R.Payts(z).EtLeavingDate, R.Payts(z).EtPaymentToANonIndividual, "")
                        xmlObj.AddEmploymentPayt2016(R.Payts(z).EtPymtTaxCode, "", R.Payts(z).EtPymtTaxCodeBasisNonCumulative, R.Payts(z).EtPymtTaxablePay, R.Payts(z).EtPymtStudentLoanRecovered, R.Payts(z).EtPymtTaxDeductedOrRefunded, R.Payts(z).EtPymtSMPYTD, R.Payts(z).EtPymtOSPPYTD, R.Payts(z).EtPymtSPPYTD, R.Payts(z).EtPymtSAPYTD, R.Payts(z).EtPymtASPPYTD, R.Payts(z).EtPymtShPPYTD, R.Payts(z).EtPymtBenefitsTaxedViaPayroll, R.Payts(z).EtPymtEmpeePenContribnsPaid, R.Payts(z).EtPymtEmpeePenContribnsNotPaid, R.Payts(z).EtPymtTrivialCommutationPayment1, R.Payts(z).EtPymtTrivialCommutationPaymentType1, R.Payts(z).EtPymtTrivialCommutationPayment2, R.Payts(z).EtPymtTrivialCommutationPaymentType2, R.Payts(z).EtPymtTrivialCommutationPayment3, R.Payts(z).EtPymtTrivialCommutationPaymentType3, Converters.SToB(R.Payts(z).FlexiblyAccessingPensionRights))
                        For g As Integer = 1 To 4
                            xmlObj.AddEmptNIRec2014(R.Payts(z).EtNILnVNIletter(g), R.Payts(z).EtNILnVAtLEL(g), R.Payts(z).EtNILnVLELtoPT(g), R.Payts(z).EtNILnVPTtoUAP(g), R.Payts(z).EtNILnVUAPtoUEL(g), R.Payts(z).EtNILnVTotalEmpNIC(g), R.Payts(z).EtNILnVEmpeeContribns(g), R.Payts(z).EtNILnVNICRefund(g), R.Payts(z).ETNILnVSCON(g), R.Payts(z).EtNILnVGEForNICsYTD(g))
                        Next
                    ' 2015 differs from 2016 only in the payment call, which drops SPP, ShPP and
                    ' the pension flags while keeping the 2014-style NI records.
                    Case 2015
                        xmlObj.AddEmployments2014(R.Payts(z).EtStrStartDate, R.Payts(z).EtStrStartDec, R.Payts(z).EtStrStudentLoan, R.Payts(z).EtStrSecondedStayOver6Months, R.Payts(z).EtStrSecondedStayLessThan6Months, R.Payts(z).EtStrSecondedInOutUK, R.Payts(z).EtStrSecondedEEACommCit, R.Payts(z).EtStrSecondedEPM6, R.Payts(z).EtStrOccPensionBereaved, R.Payts(z).EtStrOccPensionAmount, R.Payts(z).EtPayId, R.Payts(z).EtLeavingDate, R.Payts(z).EtPaymentToANonIndividual, "")
                        xmlObj.AddEmploymentPayt2015(R.Payts(z).EtPymtTaxCode, "", R.Payts(z).EtPymtTaxCodeBasisNonCumulative, R.Payts(z).EtPymtTaxablePay, R.Payts(z).EtPymtStudentLoanRecovered, R.Payts(z).EtPymtTaxDeductedOrRefunded, R.Payts(z).EtPymtSMPYTD, R.Payts(z).EtPymtOSPPYTD, R.Payts(z).EtPymtSAPYTD, R.Payts(z).EtPymtASPPYTD, R.Payts(z).EtPymtBenefitsTaxedViaPayroll, R.Payts(z).EtPymtEmpeePenContribnsPaid, R.Payts(z).EtPymtEmpeePenContribnsNotPaid, R.Payts(z).EtPymtTrivialCommutationPayment1, R.Payts(z).EtPymtTrivialCommutationPaymentType1, R.Payts(z).EtPymtTrivialCommutationPayment2, R.Payts(z).EtPymtTrivialCommutationPaymentType2, R.Payts(z).EtPymtTrivialCommutationPayment3, R.Payts(z).EtPymtTrivialCommutationPaymentType3)
                        For g As Integer = 1 To 4
                            xmlObj.AddEmptNIRec2014(R.Payts(z).EtNILnVNIletter(g), R.Payts(z).EtNILnVAtLEL(g), R.Payts(z).EtNILnVLELtoPT(g), R.Payts(z).EtNILnVPTtoUAP(g), R.Payts(z).EtNILnVUAPtoUEL(g), R.Payts(z).EtNILnVTotalEmpNIC(g), R.Payts(z).EtNILnVEmpeeContribns(g), R.Payts(z).EtNILnVNICRefund(g), R.Payts(z).ETNILnVSCON(g), R.Payts(z).EtNILnVGEForNICsYTD(g))
                        Next
                    ' 2014 passes SSP in its payment call, which 2015 onward leave out.
                    Case 2014
                        xmlObj.AddEmployments2014(R.Payts(z).EtStrStartDate, R.Payts(z).EtStrStartDec, R.Payts(z).EtStrStudentLoan, R.Payts(z).EtStrSecondedStayOver6Months, R.Payts(z).EtStrSecondedStayLessThan6Months, R.Payts(z).EtStrSecondedInOutUK, R.Payts(z).EtStrSecondedEEACommCit, R.Payts(z).EtStrSecondedEPM6, R.Payts(z).EtStrOccPensionBereaved, R.Payts(z).EtStrOccPensionAmount, R.Payts(z).EtPayId, R.Payts(z).EtLeavingDate, R.Payts(z).EtPaymentToANonIndividual, "")
                        xmlObj.AddEmploymentPayt2014(R.Payts(z).EtPymtTaxCode, "", R.Payts(z).EtPymtTaxCodeBasisNonCumulative, R.Payts(z).EtPymtTaxablePay, R.Payts(z).EtPymtStudentLoanRecovered, R.Payts(z).EtPymtTaxDeductedOrRefunded, R.Payts(z).EtPymtSSPYTD, R.Payts(z).EtPymtSMPYTD, R.Payts(z).EtPymtOSPPYTD, R.Payts(z).EtPymtSAPYTD, R.Payts(z).EtPymtASPPYTD, R.Payts(z).EtPymtBenefitsTaxedViaPayroll, R.Payts(z).EtPymtEmpeePenContribnsPaid, R.Payts(z).EtPymtEmpeePenContribnsNotPaid, R.Payts(z).EtPymtTrivialCommutationPayment1, R.Payts(z).EtPymtTrivialCommutationPaymentType1, R.Payts(z).EtPymtTrivialCommutationPayment2, R.Payts(z).EtPymtTrivialCommutationPaymentType2, R.Payts(z).EtPymtTrivialCommutationPayment3, R.Payts(z).EtPymtTrivialCommutationPaymentType3)
                        For g As Integer = 1 To 4
                            xmlObj.AddEmptNIRec2014(R.Payts(z).EtNILnVNIletter(g), R.Payts(z).EtNILnVAtLEL(g), R.Payts(z).EtNILnVLELtoPT(g), R.Payts(z).EtNILnVPTtoUAP(g), R.Payts(z).EtNILnVUAPtoUEL(g), R.Payts(z).EtNILnVTotalEmpNIC(g), R.Payts(z).EtNILnVEmpeeContribns(g), R.Payts(z).EtNILnVNICRefund(g), R.Payts(z).ETNILnVSCON(g), R.Payts(z).EtNILnVGEForNICsYTD(g))
                        Next
                    ' 2013 uses the 2013 employment call, which has no non-individual or
                    ' post-graduate arguments. Its NI record stops at NICRefund, without SCON or
                    ' the gross earnings total.
                    Case 2013
                        xmlObj.AddEmployments2013(R.Payts(z).EtStrStartDate, R.Payts(z).EtStrStartDec, R.Payts(z).EtStrStudentLoan, R.Payts(z).EtStrSecondedStayOver6Months, R.Payts(z).EtStrSecondedStayLessThan6Months, R.Payts(z).EtStrSecondedInOutUK, R.Payts(z).EtStrSecondedEEACommCit, R.Payts(z).EtStrSecondedEPM6, R.Payts(z).EtStrOccPensionBereaved, R.Payts(z).EtStrOccPensionAmount, R.Payts(z).EtPayId, R.Payts(z).EtLeavingDate)
                        xmlObj.AddEmploymentPayt2013(R.Payts(z).EtPymtTaxCode, "", R.Payts(z).EtPymtTaxCodeBasisNonCumulative, R.Payts(z).EtPymtTaxablePay, R.Payts(z).EtPymtStudentLoanRecovered, R.Payts(z).EtPymtTaxDeductedOrRefunded, R.Payts(z).EtPymtSSPYTD, R.Payts(z).EtPymtSMPYTD, R.Payts(z).EtPymtOSPPYTD, R.Payts(z).EtPymtSAPYTD, R.Payts(z).EtPymtASPPYTD)
                        For g As Integer = 1 To 4
                            xmlObj.AddEmptNIRec2013(R.Payts(z).EtNILnVNIletter(g), R.Payts(z).EtNILnVAtLEL(g), R.Payts(z).EtNILnVLELtoPT(g), R.Payts(z).EtNILnVPTtoUAP(g), R.Payts(z).EtNILnVUAPtoUEL(g), R.Payts(z).EtNILnVTotalEmpNIC(g), R.Payts(z).EtNILnVEmpeeContribns(g), R.Payts(z).EtNILnVNICRefund(g))
                        Next
                End Select
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns one XML string per payroll id in PI, in the order of PI, and stores in SubRC(P) the
    ''' number of employees written for PI(P). Every row is scanned once for each payroll id. A
    ''' payroll id that matches no row still produces a file, with zero employees.
    ''' </summary>
    Private Function GenerateXML2013MultiPayrolls(ByRef RS() As EYURow, ByRef RC As Integer, ByRef PI() As String, ByRef FN() As String, ByRef AddPI As Boolean, ByRef SubRC() As Integer, NoRC() As Long) As String()
        Dim RV() As String = Nothing
        For P As Integer = 0 To CLng(UBound(PI))
            Dim z As Integer = 0
            ' Each payroll id gets a fresh builder, and StatRec takes its office reference and
            ' number from that builder.
            Dim xmlObj As EarlierYearUpdateBuilder = OpenObj(PI(P))
            Dim StatRec As New SubmitterStats(xmlObj.HMRCOfficeRef, xmlObj.HMRCOfficeNo)
            For j = 0 To RC - 1
                If PI(P) = RS(j).PRID Then AddEmployee(xmlObj, RS(j), z, StatRec)
            Next
            ' ReDim Preserve grows SubRC by one slot per payroll, so SubRC ends with UBound(PI)+1
            ' entries whose positions line up with PI.
            ReDim Preserve SubRC(P)
            SubRC(P) = z
            ' The stylesheet path is chosen only from 2014 onward. The single-employee stylesheet
            ' is chosen only when exactly one employee was written; zero or more than one picks
            ' the multi stylesheet.
            CloseFile(xmlObj, FN, RV, (Me.UseTaxYearEnd >= 2014), z = 1, StatRec)
            xmlObj = Nothing
        Next
        Return RV
    End Function
    ''' <summary>
    ''' Init must run before GenBody2013 so that the body for this payroll id is written into a
    ''' started document. The builder comes back ready for AddEmployee calls.
    ''' </summary>
    Private Function OpenObj(ByVal PI As Integer) As EarlierYearUpdateBuilder
        Dim XML As New EarlierYearUpdateBuilder
        XML.Init()
        GenBody2013(XML, PI)
        Return XML
    End Function
    ''' <summary>
    ''' Finishes one file and records its results at the next free index V across Ret, FN and the
    ''' shared per-file arrays. V is 0 when Ret is still Nothing, and UBound(Ret)+1 otherwise. For
    ''' example, the third call gets V = 2.
    ''' </summary>
    Private Sub CloseFile(ByVal xmlObj As EarlierYearUpdateBuilder, ByRef FN() As String, ByRef Ret() As String, ByVal AddPI As Boolean, ByVal Sgle As Boolean, ByVal StatRec As SubmitterStats)
        Dim V As Integer
        ' EndDocument is called with Properties.MaxFileSize before xmlObj.XML is read or saved, so
        ' the saved text and the returned text come from the closed document.
        xmlObj.EndDocument(Properties.MaxFileSize)
        V = 0
        If Ret Is Nothing = False Then V = UBound(Ret) + 1
        ReDim Preserve Ret(V)
        Ret(V) = ""
        ReDim Preserve FN(V)
        FN(V) = ""
        Dim DestFileName As String
        ' The value NextFileName returns is used as the full destination path. After the call,
        ' FN(V) holds the name part that the next line strips off.
        DestFileName = NextFileName("EYU", xmlObj.PayRollName, FN(V))
        ' EYUFolder is set only once, by the first file. It takes the leading part of
        ' DestFileName, minus as many characters as FN(V) holds. For example, DestFileName
        ' "C:\Out\EYU1.xml" with FN(V) "EYU1.xml" gives "C:\Out\".
        If EYUFolder = "" Then EYUFolder = Mid(DestFileName, 1, Len(DestFileName) - Len(FN(V)))
        Ret(V) = xmlObj.XML
        If AddPI = True Then
            Dim SSName As String

            Dim SSW As String = ""
            ' The stylesheet suffix is the tax year ending in UseTaxYearEnd, so 2016 gives
            ' "15-16". A year not listed leaves SSW empty, and the name then has no year part.
            Select Case Me.UseTaxYearEnd
                Case 2014
                    SSW = "13-14"
                Case 2015
                    SSW = "14-15"
                Case 2016
                    SSW = "15-16"
                Case 2017
                    SSW = "16-17"
                Case 2018
                    SSW = "17-18"
                Case 2019
                    SSW = "18-19"
                Case 2020
                    SSW = "19-20"
            End Select
            ' MoveEYU is invoked only on the stylesheet path, before the file is saved.
            MoveEYU.Invoke()
            ' For example, one employee in 2018 gives "EYU Single 17-18.xsl", and three employees
            ' give "EYU Multi 17-18.xsl".
            If Sgle Then SSName = "EYU Single " & SSW & ".xsl" Else SSName = "EYU Multi " & SSW & ".xsl"
            xmlObj.SaveWithSS(DestFileName, SSName)
        Else
            xmlObj.Save(DestFileName)
        End If
        ' Each shared array is grown to V with Preserve before writing, so entries from earlier
        ' files stay in place and index V matches Ret(V) and FN(V).
        ReDim Preserve GenClass(V)
        GenClass(V) = xmlObj.GenClass
        ReDim Preserve GenIRMark(V)
        GenIRMark(V) = xmlObj.GenIRMArk
        ReDim Preserve GenMinDt(V)
        GenMinDt(V) = xmlObj.GenMinDate
        ReDim Preserve GenMaxDt(V)
        GenMaxDt(V) = xmlObj.GenMaxDate
        ReDim Preserve GenOffNo(V)
        GenOffNo(V) = xmlObj.GenHMRCOffNo
        ReDim Preserve GenOffRef(V)
        GenOffRef(V) = xmlObj.GenHMRCOffRef
        ReDim Preserve Stats(V)
        Stats(V) = StatRec
        ReDim Preserve RecCount(V)
        ' RecCount keeps StatRec.RC for this file, next to the whole StatRec stored in Stats.
        RecCount(V) = StatRec.RC
    End Sub
    ''' <summary>
    ''' Maps a letter to its hours-worked label, ignoring case, so "b" gives "16-29.99 hrs". Any
    ''' other input, including an empty string, returns an empty string. T is only read.
    ''' </summary>
    Private Function GetHoursWorkedText(ByRef T As String) As String
        Dim RV As String = ""
        Select Case UCase(T)
            Case "A"
                RV = "Up to 15.99"
            Case "B"
                RV = "16-29.99 hrs"
            Case "C"
                RV = "30 hrs or more"
            Case "D"
                RV = "Other"
        End Select
        Return RV
    End Function
    ''' <summary>
    ''' The reverse of GetHoursWorkedText. It removes spaces and upper-cases the input, so both "Up
    ''' to 15.99" and "up to 15.99" become "UPTO15.99" and give "A". Input that is already a letter
    ''' A to D is returned upper-cased, and anything else returns an empty string.
    ''' </summary>
    Private Function GetHoursWorkedCode(ByRef T As String) As String
        Dim RV As String = ""
        Select Case Replace(UCase(T), " ", "")
            Case "UPTO15.99"
                RV = "A"
            Case "16-29.99HRS"
                RV = "B"
            Case "30HRSORMORE"
                RV = "C"
            Case "OTHER"
                RV = "D"
            Case "A", "B", "C", "D"
                RV = Replace(UCase(T), " ", "")
        End Select
        Return RV
    End Function

End Class
