' Reads employee details from a loaded XML node into an FPSRow and writes rows into a cFPS
' document object. GenBody2013 sets the document's sender, contact and final-submission fields,
' then starts the document. AddRecToFPS then adds each employee with their employments, payments,
' car benefits and NI lines. SetRTY sets the shared RTY, relatedTaxYear and PerEnd values that
' GenBody2013 copies into the header, so it must run before GenBody2013. GetResData records the
' user's column mapping in SCols/DCols, and PerfectMatch checks that mapping.
Imports HmrcRtiXml
Imports VELROLIXBase
Imports System.Text.RegularExpressions
Imports VELROLIXSubmitter

Partial Public Class cFPSImport
    Inherits _IImport

#Region "XML Row"
    ''' <summary>
    ''' Writes one employee into the document that GenBody2013 has already started. For each payment
    ''' the steps run in a fixed order: employment block, stats count, payment block, car benefits,
    ''' four NI lines, then ClosePayment. Each payment is closed before the next one begins.
    ''' </summary>
    Private Sub AddRecToFPS(ByVal xmlObj As cFPS, ByVal R As FPSRow, ByRef StatRec As SubmitterStats)
        xmlObj.InitEmployee2013()
        xmlObj.AddFullEmploymentDetails2013(R.EDNINO, R.EDTtl, R.EDFore1, R.EDFore2, R.EDInitials, R.EDSur, R.EDAddLine1,
                                            R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, R.EDAddUKPostcode, R.EDAddForeignCountry, R.EDBirthDate, R.EDGender, R.EDPassportNumber,
                                            R.EDPtnrNINO, R.EDPtnrFore1, R.EDPtnrFore2, R.EDPtnrInitials, R.EDPtnrSur)
        ' A row with Payts Nothing still gets its employee details written, but no employment or
        ' payment blocks.
        If Not R.Payts Is Nothing Then
            For EmpPayts = 0 To R.Payts.Length - 1
                ' need to store if we are posting a bacs hash code
                xmlObj.AddEmployments2013(UseTaxYearEnd,
                    R.Payts(EmpPayts).EtOccPenInd, R.Payts(EmpPayts).EtNIliabDirectorsNIC, R.Payts(EmpPayts).EtNIliabTaxWkOfApptOfDirector,
                    R.Payts(EmpPayts).EtStrStartDate, R.Payts(EmpPayts).EtStrStartDec, R.Payts(EmpPayts).EtStrStudentLoan,
                                            R.Payts(EmpPayts).EtStrSecondedStayOver6Months, R.Payts(EmpPayts).EtStrSecondedStayLessThan6Months,
                                            R.Payts(EmpPayts).EtStrSecondedInOutUK, R.Payts(EmpPayts).EtStrSecondedEEACommCit, R.Payts(EmpPayts).EtStrSecondedEPM6,
                                            R.Payts(EmpPayts).EtStrOccPensionBereaved, R.Payts(EmpPayts).EtStrOccPensionAmount, R.Payts(EmpPayts).EtStrStatePensionBereaved,
                                            R.Payts(EmpPayts).EtStrStatePensionAmount, R.Payts(EmpPayts).EtPayId, R.Payts(EmpPayts).EtPayIdChgdPayrollIdChangedIndicator,
                                            R.Payts(EmpPayts).EtPayIdChgdOldPayrollId, R.Payts(EmpPayts).EtPaymentToANonIndividual,
                                            R.Payts(EmpPayts).EtIrrEmp, R.Payts(EmpPayts).EtLeavingDate, R.Payts(EmpPayts).EtFTDTaxablePay,
                                            R.Payts(EmpPayts).EtFTDTotalTax, R.Payts(EmpPayts).EtFTDStudentLoansTD, R.Payts(EmpPayts).EtFTDBenefitsTaxedViaPayrollYTD,
                                            R.Payts(EmpPayts).EtFTDEmpeePenContribnsPaidYTD, R.Payts(EmpPayts).EtFTDEmpeePenContribnsNotPaidYTD, R.Payts(EmpPayts).HasPostGrad, R.Payts(EmpPayts).PostGradTD,
                                            R.Payts(EmpPayts).EtOffPayrollWorker, R.Payts(EmpPayts).WorkplacePostcode)
                ' StatRec is ByRef, so the caller's statistics count each payment under its pay
                ' frequency.
                StatRec.Inc(R.Payts(EmpPayts).EtPymtPayFreq)
                ' A non-empty HashedBacsHashCode takes precedence and is sent with the flag True;
                ' otherwise the raw EtPymtBacsHashCode is sent with the flag False.
                Dim UsedHash As Boolean = R.Payts(EmpPayts).HashedBacsHashCode <> ""
                Dim useHashCode As String = Misc.IIf(UsedHash, R.Payts(EmpPayts).HashedBacsHashCode, R.Payts(EmpPayts).EtPymtBacsHashCode)

                xmlObj.AddEmploymentPayt(UseTaxYearEnd, useHashCode, UsedHash, R.Payts(EmpPayts).EtPymtPayFreq, R.Payts(EmpPayts).EtPymtPmtDate, R.Payts(EmpPayts).EtPymtLateReason,
                                    R.Payts(EmpPayts).EtPymtWeekNo, R.Payts(EmpPayts).EtPymtMonthNo, R.Payts(EmpPayts).EtPymtPeriodsCovered, R.Payts(EmpPayts).EtPymtAggregatedEarnings,
                                    R.Payts(EmpPayts).EtPymtPmtAfterLeaving, R.Payts(EmpPayts).EtPymtHoursWorked,
                                    R.Payts(EmpPayts).EtPymtTaxCode, "", R.Payts(EmpPayts).EtPymtTaxCodeBasisNonCumulative, R.Payts(EmpPayts).EtPymtTaxablePay,
                                    R.Payts(EmpPayts).EtPymtNonTaxOrNICPmt, R.Payts(EmpPayts).EtPymtDednsFromNetPay, R.Payts(EmpPayts).EtPymtPayAfterStatDedns,
                                    R.Payts(EmpPayts).EtPymtBenefitsTaxedViaPayroll, R.Payts(EmpPayts).EtPymtEmpeePenContribnsPaid, R.Payts(EmpPayts).EtPymtItemsSubjectToClass1NIC,
                                    R.Payts(EmpPayts).EtPymtEmpeePenContribnsNotPaid, R.Payts(EmpPayts).EtPymtStudentLoanRecovered, R.Payts(EmpPayts).EtPymtTaxDeductedOrRefunded,
                                    R.Payts(EmpPayts).EtPymtOnStrike, R.Payts(EmpPayts).EtPymtUnpaidAbsence, R.Payts(EmpPayts).EtPymtSMPYTD,
                                    R.Payts(EmpPayts).EtPymtOSPPYTD, R.Payts(EmpPayts).EtPymtSAPYTD, R.Payts(EmpPayts).EtPymtASPPYTD,
                                    R.Payts(EmpPayts).EtPymtTrivialCommutationPayment1, R.Payts(EmpPayts).EtPymtTrivialCommutationPaymentType1, R.Payts(EmpPayts).EtPymtTrivialCommutationPayment2, R.Payts(EmpPayts).EtPymtTrivialCommutationPaymentType2, R.Payts(EmpPayts).EtPymtTrivialCommutationPayment3, R.Payts(EmpPayts).EtPymtTrivialCommutationPaymentType3, Converters.SToB(R.Payts(EmpPayts).FlexiblyAccessingPensionRights), R.Payts(EmpPayts).EtPymtTaxRegime, Converters.SToB(R.Payts(EmpPayts).PensionDeathBenefit), R.Payts(EmpPayts).FlexibleDrawDownTaxablePayment, R.Payts(EmpPayts).FlexibleDrawDownNonTaxablePayment, Converters.SToB(R.Payts(EmpPayts).SerIllHlthLS), R.Payts(EmpPayts).EtPymtStudentLoanPlanType, R.Payts(EmpPayts).C1ANICtermination, R.Payts(EmpPayts).C1ANICterminationYTD, R.Payts(EmpPayts).DRincome, R.Payts(EmpPayts).PostGrad, R.Payts(EmpPayts).EtPymtClass1ANICsYTD, R.Payts(EmpPayts).EtPymtSPBPYTD,
                                    R.Payts(EmpPayts).IsRefund, Converters.SToB(R.Payts(EmpPayts).PCELS), Converters.SToB(R.Payts(EmpPayts).SALS), R.Payts(EmpPayts).SNCPYTD)

                ' Loops over NoCars entries rather than the array length. A blank car produces no
                ' benefit entry, and the car's index still advances.
                For CI = 0 To R.Payts(EmpPayts).NoCars - 1
                    If Not R.Payts(EmpPayts).Cars(CI).IsBlank Then
                        With R.Payts(EmpPayts).Cars(CI)
                            xmlObj.AddBenefitCar(.Make, .CO2, .Fuel, .ID, .Amendment, .Price, .AvailFrom, .CashEquiv, .AvailTo, .FreeFuelProv, .FreeFuelCashEquiv, .FreeFromWithD, .DateFirstRegistered,
                                                 .ZeroEmissionsMileage)
                        End With
                    End If
                Next

                ' The NI arrays are read at indexes 1 to 4, so exactly four NI calls are made per
                ' payment whatever the arrays hold, and index 0 is never read.
                For NICletter = 1 To 4
                    xmlObj.AddEmptNIRec2016(R.Payts(EmpPayts).EtNILnVNIletter(NICletter),
                                        R.Payts(EmpPayts).EtNILnVPaySubjectToNIC(NICletter),
                                        R.Payts(EmpPayts).EtNILnVGEForNICsYTD(NICletter), R.Payts(EmpPayts).EtNILnVAtLEL(NICletter), R.Payts(EmpPayts).EtNILnVLELtoPT(NICletter), R.Payts(EmpPayts).EtNILnVPTtoUEL(NICletter),
                                        R.Payts(EmpPayts).EtNILnVTotalEmpNIC(NICletter), R.Payts(EmpPayts).EtNILnVTotalEmpNICYTD(NICletter),
                                        R.Payts(EmpPayts).EtNILnVEmpeeContribns(NICletter), R.Payts(EmpPayts).EtNILnVEmpeeContribnsYTD(NICletter))
                Next
                ' Must come after the car and NI calls for this payment, because they attach to
                ' the payment that is still open.
                xmlObj.ClosePayment()
            Next
        End If

    End Sub
#End Region
#Region "HelperFuncs"
    ''' <summary>
    ''' Maps a one-letter hours band to its display text, ignoring case. For example, "c" returns
    ''' "24 to 29.99". Any other input returns "". T is ByRef but is not changed.
    ''' </summary>
    Private Function GetHoursWorkedText(ByRef T As String) As String
        GetHoursWorkedText = ""
        Select Case UCase(T)
            Case "A" : GetHoursWorkedText = "Up to 15.99"
            Case "B" : GetHoursWorkedText = "16 to 23.99"
            Case "C" : GetHoursWorkedText = "24 to 29.99"
            Case "D" : GetHoursWorkedText = "30 hrs or more"
            Case "E" : GetHoursWorkedText = "Other"
        End Select
    End Function
    ''' <summary>
    ''' Inverse of GetHoursWorkedText. Input is uppercased and has its spaces removed before
    ''' matching, so "Up to 15.99" becomes "UPTO15.99" and returns "A". A bare letter such as "d" is
    ''' also accepted and returns "D". Anything else returns "".
    ''' </summary>
    Private Function GetHoursWorkedCode(ByRef T As String) As String
        GetHoursWorkedCode = ""
        Select Case Replace(UCase(T), " ", "")
            Case "UPTO15.99" : GetHoursWorkedCode = "A"
            Case "16TO23.99" : GetHoursWorkedCode = "B"
            Case "24TO29.99" : GetHoursWorkedCode = "C"
            Case "30HRSORMORE" : GetHoursWorkedCode = "D"
            Case "OTHER" : GetHoursWorkedCode = "E"
            Case "A", "B", "C", "D", "E" : GetHoursWorkedCode = Replace(UCase(T), " ", "")
        End Select
    End Function
#End Region
#Region "Body"
    ''' <summary>
    ''' Loads the sender record prID into locals through LoadPRData and copies them onto obj
    ''' together with the class-level period and year values. StartDoc2013 is called only after
    ''' every property is set.
    ''' </summary>
    Private Sub GenBody2013(ByRef obj As cFPS, ByRef prID As Integer, ByVal LastFile As Boolean, ByVal Compress As Boolean)
        Dim PRNM As String = ""
        Dim SC As String = ""
        Dim SNm As String = ""
        Dim Pwd As String = ""
        Dim OffRef As String = ""
        Dim DONum As String = ""
        Dim TRef As String = ""
        Dim ContSur As String = ""
        Dim ContFore1 As String = ""
        Dim ECON As String = ""
        Dim SAUTR As String = ""
        Dim CONTTEL As String = ""
        Dim CONTNA As String = ""
        Dim ContFore2 As String = ""
        Dim ContTitl As String = ""
        Dim CTaxRef As String = ""
        Dim SenderType As String = ""
        Dim PRExtra1 As String = ""
        Dim PRExtra2 As String = ""
        Dim PRExtra3 As String = ""

        ' Stores the sender id on the instance as a side effect, before its data is loaded.
        SenderID = prID
        LoadPRData(prID, SNm, Pwd, OffRef, DONum, PRNM, TRef, SC, CONTNA, PRExtra1, PRExtra2, PRExtra3, ContTitl,
                   ContFore1, ContFore2, ContSur, CONTTEL, SenderType, ECON, SAUTR, CTaxRef)
        With obj
            .SenderType = SenderType
            .SndrName = SNm
            .SndrPassword = Pwd
            .HMRCOfficeRef = OffRef
            .HMRCOfficeNo = DONum
            .PayRollName = PRNM
            .TaxRef = TRef
            .URI = Properties.VENDORID
            .PROD = PRODNM
            .VER = PRODVER
            .TS = Properties.SERVSTAT
            .TESTINLIVE = Properties.TESTINLIVE
            .TIMESTAMP = Properties.TIMESTAMP
            .PeriodEnd = PerEnd
            .DocumentNS = Properties.FPSNS(UseTaxYearEnd)

            .ContTtl = ContTitl
            .ContFore1 = ContFore1
            .ContFore2 = ContFore2
            .ContSur = ContSur
            .ContTelNo = CONTTEL
            .RelatedTaxYear = RTY

            .IsCompressed = Compress
            ' Only the last file carries the final-submission, ceased-scheme and company reference
            ' values. Every earlier file has them reset to False or "".
            If LastFile Then
                .FinalSubmission = FinalSubmission
                .BecauseSchemeCeased = BecauseSchemeCeased
                .ForYear = ForYear
                ' From tax year end 2017 onwards ECON is blanked even on the last file. For
                ' example, 2016 keeps the loaded ECON and 2017 sends "".
                If UseTaxYearEnd >= 2017 Then
                    .ECON = ""
                Else
                    .ECON = ECON
                End If
                .DateSchemeCeased = CeasedDate
                .COTAXRef = CTaxRef
                .SAUTR = SAUTR
            Else
                .FinalSubmission = False
                .BecauseSchemeCeased = False
                .ForYear = False
                .ECON = ""
                .DateSchemeCeased = ""
                .COTAXRef = ""
                .SAUTR = ""
            End If

            ' Begins the document using the properties set above, so it has to stay after them.
            .StartDoc2013()

        End With
    End Sub
#End Region
    ''' <summary>
    ''' Maps a tax year end to a date and a short label; for example, 2023 gives "2023-04-05" and
    ''' "22-23". A year outside 2019–2026 leaves relatedTaxYear and RTY unchanged, and PerEnd then
    ''' copies whatever relatedTaxYear already held. mretDate is always set to today as yyyy-MM-dd.
    ''' </summary>
    Public Sub SetRTY(ByVal fRTY As Integer)
        mretDate = Format(Now, "yyyy-MM-dd")

        Select Case fRTY
            Case 2019
                relatedTaxYear = "2019-04-05"
                RTY = "18-19"
            Case 2020
                relatedTaxYear = "2020-04-05"
                RTY = "19-20"
            Case 2021
                relatedTaxYear = "2021-04-05"
                RTY = "20-21"
            Case 2022
                relatedTaxYear = "2022-04-05"
                RTY = "21-22"
            Case 2023
                relatedTaxYear = "2023-04-05"
                RTY = "22-23"
            Case 2024
                relatedTaxYear = "2024-04-05"
                RTY = "23-24"
            Case 2025
                relatedTaxYear = "2025-04-05"
                RTY = "24-25"
            Case 2026
                relatedTaxYear = "2026-04-05"
                RTY = "25-26"
        End Select
        PerEnd = relatedTaxYear
    End Sub
    Public Overrides Sub GetResData(ByRef lv As System.Windows.Forms.ListView)
        Dim L As Integer
        Dim C As Integer
        Dim A As Integer

        ' Clears every mapping first, so a destination column whose item is missing from the list
        ' stays unmapped (-1, "").
        For L = 0 To SC - 1 : SCols(L).FID = -1 : Next
        For L = 0 To DC - 1 : DCols(L).SrcCol = -1 : DCols(L).SrcName = "" : Next

        ' Each item's Tag gives the destination column index. SubItem 1 supplies the source name,
        ' and its Tag gives the source column index only when its text is non-empty; otherwise the
        ' source column is -1.
        For L = 0 To lv.Items.Count - 1
            C = Val(lv.Items(L).Tag)
            A = -1
            If lv.Items(L).SubItems.Count > 1 Then
                If lv.Items(L).SubItems(1).Text <> "" Then A = Val(lv.Items(L).SubItems(1).Tag)
            End If
            DCols(C).SrcName = If(lv.Items(L).SubItems.Count > 1, lv.Items(L).SubItems(1).Text, "")
            DCols(C).SrcCol = A
        Next
    End Sub
    ''' <summary>
    ''' Builds a 27-character value when all four parts are non-empty: BRS is space-padded to 4, OSC
    ''' and RSC are zero-padded to 6, and AIP is zero-padded to 11. For example, "1", "123", "456",
    ''' "789" gives "   1" &amp; "000123" &amp; "000456" &amp; "00000000789". If any part is empty
    ''' the result is "".
    ''' </summary>
    Private Function GenBHash(ByRef BRS As String, ByRef OSC As String, ByRef RSC As String, ByRef AIP As String) As String
        Dim S As String = ""
        If BRS <> "" And OSC <> "" And RSC <> "" And AIP <> "" Then

            Return (PadL(BRS, 4, " ") & PadL(OSC, 6, "0") & PadL(RSC, 6, "0") & PadL(AIP, 11, "0"))
        End If
        Return S
    End Function
    ''' <summary>
    ''' Left-pads S to length L with the first character of C. A string already at or above L is
    ''' returned as it is, not truncated, so an overlong part in GenBHash lengthens the result.
    ''' </summary>
    Private Function PadL(ByRef S As String, ByRef L As Integer, ByRef C As String) As String
        If L > Len(S) Then
            Return New String(CType(C, Char), L - Len(S)) & S
        Else
            Return S
        End If
    End Function
    ''' <summary>
    ''' Returns True only when every source column from 0 to SC-1 has an FID other than -1. With SC
    ''' = 0 the loop does not run and the result is True.
    ''' </summary>
    Private Function PerfectMatch() As Boolean
        PerfectMatch = True
        For L = 0 To SC - 1
            If SCols(L).FID = -1 Then Return False
        Next
    End Function

    ''' <summary>
    ''' Fills R from one employee node. PAYEREF comes from the employer reference of the loaded file
    ''' rather than from the node, and PRID is looked up from that reference. All detail fields are
    ''' cleared to "" before they are read.
    ''' </summary>
    Private Sub GetEmpDets(ByVal N As Xml.XmlNode, ByRef R As FPSRow)
        Dim X() As String = Nothing
        R.PAYEREF = Loaded_XML_EmpRefTaxOff
        R.PRID = GetPRID(R.PAYEREF)
        R.EDNINO = ""
        R.EDTtl = ""
        R.EDFore1 = ""
        R.EDFore2 = ""
        R.EDInitials = ""
        R.EDSur = ""
        R.EDAddLine1 = ""
        R.EDAddLine2 = ""
        R.EDAddLine3 = ""
        R.EDAddLine4 = ""
        R.EDAddUKPostcode = ""
        R.EDAddForeignCountry = ""
        R.EDBirthDate = ""
        R.EDGender = ""
        R.EDPassportNumber = ""
        R.EDPtnrNINO = ""
        R.EDPtnrFore1 = ""
        R.EDPtnrFore2 = ""
        R.EDPtnrInitials = ""
        R.EDPtnrSur = ""
        R.EDNINO = ImportXML.GetXMLVal(N, "EmployeeDetails/NINO")
        ' A NINO of exactly two letters and six digits with no suffix gets a trailing space
        ' appended, making nine characters. Any other form is kept as read.
        If Regex.IsMatch(R.EDNINO, "^[A-Za-z]{2}[0-9]{6}$") Then R.EDNINO &= " "
        R.EDTtl = ImportXML.GetXMLVal(N, "EmployeeDetails/Name/Ttl")
        ' X(0) and X(1) are read directly, so this relies on GetXMLVals returning an array of at
        ' least the requested count even when fewer Fore elements exist.
        X = ImportXML.GetXMLVals(N, "EmployeeDetails/Name/Fore", 2)
        R.EDFore1 = X(0)
        R.EDFore2 = X(1)
        R.EDInitials = ImportXML.GetXMLVal(N, "EmployeeDetails/Name/Initials")
        R.EDSur = ImportXML.GetXMLVal(N, "EmployeeDetails/Name/Sur")
        ' Relies on the same rule as the forenames, with four address lines read as X(0) to X(3).
        X = ImportXML.GetXMLVals(N, "EmployeeDetails/Address/Line", 4)
        R.EDAddLine1 = X(0)
        R.EDAddLine2 = X(1)
        R.EDAddLine3 = X(2)
        R.EDAddLine4 = X(3)
        R.EDAddUKPostcode = ImportXML.GetXMLVal(N, "EmployeeDetails/Address/UKPostcode")
        R.EDAddForeignCountry = ImportXML.GetXMLVal(N, "EmployeeDetails/Address/ForeignCountry")
        R.EDBirthDate = ImportXML.GetXMLVal(N, "EmployeeDetails/BirthDate")
        R.EDGender = ImportXML.GetXMLVal(N, "EmployeeDetails/Gender")
        R.EDPassportNumber = ImportXML.GetXMLVal(N, "EmployeeDetails/PassportNumber")
        R.EDPtnrNINO = ImportXML.GetXMLVal(N, "EmployeeDetails/PartnerDetails/NINO")
        ' Applies the same suffix-space rule to the partner's NINO.
        If Regex.IsMatch(R.EDPtnrNINO, "^[A-Za-z]{2}[0-9]{6}$") Then R.EDPtnrNINO &= " "
        X = ImportXML.GetXMLVals(N, "EmployeeDetails/PartnerDetails/Name/Fore", 2)
        R.EDPtnrFore1 = X(0)
        R.EDPtnrFore2 = X(1)
        R.EDPtnrInitials = ImportXML.GetXMLVal(N, "EmployeeDetails/PartnerDetails/Name/Initials")
        R.EDPtnrSur = ImportXML.GetXMLVal(N, "EmployeeDetails/PartnerDetails/Name/Sur")
        ' Payments are read last, from the same employee node, into the array that AddRecToFPS
        ' later loops over.
        R.Payts = GetEmploymentDets(N)
    End Sub

End Class
