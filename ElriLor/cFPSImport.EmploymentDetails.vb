' Converts the Employment sections of an imported XML node into PDETS records and runs checks over
' the rows the class has imported. GetEmploymentDets reads one record per Employment child,
' choosing which elements to read by the class's UseTaxYearEnd and filling four NI letter slots
' through SetNIL or SetNIL1617. ValidatePaymentDates and GetFTD both use GetTaxYearDates to find
' the tax year that contains a given date. HasDELNONILetter scans the payments in Rows for
' particular NI letters. ValidateDateRngV2, CalcAmtInPence, FormatCS and the count helpers are
' standalone calculations that other parts of the class call.
Imports System.Xml
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports VELROLIXBase
Imports VELROLIXBase.DataMethods
Imports HmrcRtiXml
Imports VELROLIXDataClasses
Imports VELROLIXDataClasses.Structures
Imports VELROLIXSubmissions
Imports DorveTor
Imports VELROLIXXmlViewer
Imports System.Text.RegularExpressions
Imports VELROLIXSubmitter

Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport

    ''' <summary>
    ''' Returns one PDETS per Employment child of N, in document order, with each field read by a
    ''' path relative to that Employment node. Elements that exist only in some tax years are read
    ''' only when UseTaxYearEnd is in the matching range, so those fields keep their default values
    ''' in other years.
    ''' </summary>
    Private Function GetEmploymentDets(N As Xml.XmlNode) As PDETS()
        Dim SavePDets As PDETS()
        Dim i As Integer
        Dim Nds As Xml.XmlNodeList

        GetEmploymentDets = Nothing
        ' Only direct children named Employment are matched, so Employment elements nested deeper
        ' in N are not read.
        Nds = N.SelectNodes("Employment")
        ' With no Employment nodes this becomes ReDim SavePDets(-1), which gives a zero-length
        ' array rather than Nothing, so callers can loop over the result without a null check.
        ReDim SavePDets(Nds.Count - 1)
        For i = 0 To Nds.Count - 1
            SavePDets(i) = New PDETS
            With SavePDets(i)
                ' The UseTaxYearEnd gates are compared with >=, so each element is read from the
                ' year shown onwards.
                If UseTaxYearEnd >= 2021 Then
                    .EtOffPayrollWorker = GetXMLVal(Nds.Item(i), "OffPayrollWorker")
                End If
                If UseTaxYearEnd >= 2026 Then
                    .WorkplacePostcode = GetXMLVal(Nds.Item(i), "EmployeeWorkplacePostcode")
                End If
                .EtOccPenInd = GetXMLVal(Nds.Item(i), "OccPenInd")
                .EtNIliabDirectorsNIC = GetXMLVal(Nds.Item(i), "DirectorsNIC")
                .EtNIliabTaxWkOfApptOfDirector = GetXMLVal(Nds.Item(i), "TaxWkOfApptOfDirector")
                .EtStrStartDate = GetXMLVal(Nds.Item(i), "Starter/StartDate")
                .EtStrStartDec = GetXMLVal(Nds.Item(i), "Starter/StartDec")
                .EtStrStudentLoan = GetXMLVal(Nds.Item(i), "Starter/StudentLoan")
                ' 2016
                .EtStrSecondedStayOver6Months = GetXMLVal(Nds.Item(i), "Starter/Seconded/Stay183DaysOrMore")      ' Added 2016
                .EtStrSecondedStayLessThan6Months = GetXMLVal(Nds.Item(i), "Starter/Seconded/StayLessThan183Days")
                .EtStrSecondedInOutUK = GetXMLVal(Nds.Item(i), "Starter/Seconded/InOutUK")
                .EtStrSecondedEEACommCit = GetXMLVal(Nds.Item(i), "Starter/Seconded/EEACitizen")
                .EtStrSecondedEPM6 = GetXMLVal(Nds.Item(i), "Starter/Seconded/EPM6")

                .EtStrOccPensionBereaved = GetXMLVal(Nds.Item(i), "Starter/OccPension/Bereaved")
                .EtStrOccPensionAmount = GetXMLVal(Nds.Item(i), "Starter/OccPension/Amount")
                .EtStrOccPensionBereaved = GetXMLVal(Nds.Item(i), "Starter/OccPension/Bereaved")
                .EtStrOccPensionAmount = GetXMLVal(Nds.Item(i), "Starter/OccPension/Amount")
                .EtStrStatePensionBereaved = GetXMLVal(Nds.Item(i), "Starter/StatePension/Bereaved")   ' added 16/17
                .EtStrStatePensionAmount = GetXMLVal(Nds.Item(i), "Starter/StatePension/Amount")       ' added 16/17

                .EtPayId = GetXMLVal(Nds.Item(i), "PayId")
                .EtPayIdChgdPayrollIdChangedIndicator = GetXMLVal(Nds.Item(i), "PayIdChgd/PayrollIdChangedIndicator")       ' added 22/07/2013
                .EtPayIdChgdOldPayrollId = GetXMLVal(Nds.Item(i), "PayIdChgd/OldPayrollId")       ' added 22/07/2013

                .EtPaymentToANonIndividual = GetXMLVal(Nds.Item(i), "PaymentToANonIndividual")
                .EtIrrEmp = GetXMLVal(Nds.Item(i), "IrrEmp")
                .EtLeavingDate = GetXMLVal(Nds.Item(i), "LeavingDate")
                .EtFTDTaxablePay = GetXMLVal(Nds.Item(i), "FiguresToDate/TaxablePay")
                .EtFTDTotalTax = GetXMLVal(Nds.Item(i), "FiguresToDate/TotalTax")
                .EtFTDStudentLoansTD = GetXMLVal(Nds.Item(i), "FiguresToDate/StudentLoansTD")
                .EtFTDBenefitsTaxedViaPayrollYTD = GetXMLVal(Nds.Item(i), "FiguresToDate/BenefitsTaxedViaPayrollYTD")
                .EtFTDEmpeePenContribnsPaidYTD = GetXMLVal(Nds.Item(i), "FiguresToDate/EmpeePenContribnsPaidYTD")
                .EtFTDEmpeePenContribnsNotPaidYTD = GetXMLVal(Nds.Item(i), "FiguresToDate/EmpeePenContribnsNotPaidYTD")
                .HashedBacsHashCode = GetXMLVal(Nds.Item(i), "Payment/BacsHashCode")

                If UseTaxYearEnd >= 2020 Then
                    .HasPostGrad = GetXMLVal(Nds.Item(i), "Starter/PostgradLoan")                           'added for 2020
                    .PostGrad = GetXMLVal(Nds.Item(i), "Payment/PostgradLoanRecovered")                     'added for 2020
                    .PostGradTD = GetXMLVal(Nds.Item(i), "FiguresToDate/PostgradLoansTD")                   'added for 2020
                End If

                .EtPymtPayFreq = GetXMLVal(Nds.Item(i), "Payment/PayFreq")
                .EtPymtPmtDate = GetXMLVal(Nds.Item(i), "Payment/PmtDate")
                .EtPymtLateReason = GetXMLVal(Nds.Item(i), "Payment/LateReason")
                .EtPymtWeekNo = GetXMLVal(Nds.Item(i), "Payment/WeekNo")
                .EtPymtMonthNo = GetXMLVal(Nds.Item(i), "Payment/MonthNo")
                .EtPymtPeriodsCovered = GetXMLVal(Nds.Item(i), "Payment/PeriodsCovered")
                .EtPymtAggregatedEarnings = GetXMLVal(Nds.Item(i), "Payment/AggregatedEarnings")
                .EtPymtPmtAfterLeaving = GetXMLVal(Nds.Item(i), "Payment/PmtAfterLeaving")
                ' The raw HoursWorked text is passed through GetHoursWorkedCode before it is
                ' stored, so this field holds that function's result rather than the XML text.
                .EtPymtHoursWorked = GetHoursWorkedCode(GetXMLVal(Nds.Item(i), "Payment/HoursWorked"))
                .EtPymtTaxCode = GetXMLVal(Nds.Item(i), "Payment/TaxCode")
                ' The @ path reads an attribute of the TaxCode element through GetXMLAttr, not an
                ' element value.
                .EtPymtTaxCodeBasisNonCumulative = GetXMLAttr(Nds.Item(i), "Payment/TaxCode/@BasisNonCumulative")
                If UseTaxYearEnd >= 2017 Then
                    .EtPymtTaxRegime = GetXMLAttr(Nds.Item(i), "Payment/TaxCode/@TaxRegime")
                End If
                .EtPymtTaxablePay = GetXMLVal(Nds.Item(i), "Payment/TaxablePay")
                .EtPymtNonTaxOrNICPmt = GetXMLVal(Nds.Item(i), "Payment/NonTaxOrNICPmt")
                .EtPymtDednsFromNetPay = GetXMLVal(Nds.Item(i), "Payment/DednsFromNetPay")
                .EtPymtPayAfterStatDedns = GetXMLVal(Nds.Item(i), "Payment/PayAfterStatDedns")
                .EtPymtBenefitsTaxedViaPayroll = GetXMLVal(Nds.Item(i), "Payment/BenefitsTaxedViaPayroll")
                If UseTaxYearEnd >= 2021 Then
                    .EtPymtClass1ANICsYTD = GetXMLVal(Nds.Item(i), "Payment/Class1ANICsYTD")
                End If
                .EtPymtEmpeePenContribnsPaid = GetXMLVal(Nds.Item(i), "Payment/EmpeePenContribnsPaid")
                .EtPymtEmpeePenContribnsNotPaid = GetXMLVal(Nds.Item(i), "Payment/EmpeePenContribnsNotPaid")
                .EtPymtItemsSubjectToClass1NIC = GetXMLVal(Nds.Item(i), "Payment/ItemsSubjectToClass1NIC")
                .EtPymtStudentLoanRecovered = GetXMLVal(Nds.Item(i), "Payment/StudentLoanRecovered")
                If UseTaxYearEnd >= 2019 Then
                    .EtPymtStudentLoanPlanType = GetXMLAttr(Nds.Item(i), "Payment/StudentLoanRecovered/@PlanType")
                End If
                .EtPymtTaxDeductedOrRefunded = GetXMLVal(Nds.Item(i), "Payment/TaxDeductedOrRefunded")
                .EtPymtOnStrike = GetXMLVal(Nds.Item(i), "Payment/OnStrike")
                .EtPymtUnpaidAbsence = GetXMLVal(Nds.Item(i), "Payment/UnpaidAbsence")
                .EtPymtSSPYTD = ""      ' added 06/08/2012 - removed from spec - forces warning message
                .EtPymtSMPYTD = GetXMLVal(Nds.Item(i), "Payment/SMPYTD")
                ' The SPPYTD name is tried first, and OSPPYTD is read only when that gives an
                ' empty string, so if both are present the SPPYTD value wins.
                .EtPymtOSPPYTD = GetXMLVal(Nds.Item(i), "Payment/SPPYTD")       ' new OK agreed name 08/01/2013
                If .EtPymtOSPPYTD = "" Then
                    .EtPymtOSPPYTD = GetXMLVal(Nds.Item(i), "Payment/OSPPYTD")      ' really check old name
                End If
                .EtPymtSAPYTD = GetXMLVal(Nds.Item(i), "Payment/SAPYTD")
                ' ShPPYTD takes precedence in the same way, and ASPPYTD is only a fallback when
                ' the first read is empty.
                .EtPymtASPPYTD = GetXMLVal(Nds.Item(i), "Payment/ShPPYTD")      ' mis-spelt - but worked - new name agreed 08/01/2013
                If .EtPymtASPPYTD = "" Then
                    .EtPymtASPPYTD = GetXMLVal(Nds.Item(i), "Payment/ASPPYTD")
                End If
                If UseTaxYearEnd >= 2021 Then
                    .EtPymtSPBPYTD = GetXMLVal(Nds.Item(i), "Payment/SPBPYTD")
                End If
                If UseTaxYearEnd >= 2026 Then
                    .SNCPYTD = GetXMLVal(Nds.Item(i), "Payment/SNCPYTD")
                End If
                ' Up to three commutation amounts and their type attributes are read. The code
                ' below indexes 0 to 2 on both arrays, so it relies on GetXMLVals returning at
                ' least three entries for each call.
                Dim C() As String = GetXMLVals(Nds.Item(i), "Payment/TrivialCommutationPayment", 3)
                Dim CT() As String = GetXMLVals(Nds.Item(i), "Payment/TrivialCommutationPayment/@type", 3)

                ' Amounts and types are paired by position: the nth TrivialCommutationPayment
                ' value goes with the nth type attribute.
                .EtPymtTrivialCommutationPayment1 = C(0)
                .EtPymtTrivialCommutationPaymentType1 = CT(0)
                .EtPymtTrivialCommutationPayment2 = C(1)
                .EtPymtTrivialCommutationPaymentType2 = CT(1)
                .EtPymtTrivialCommutationPayment3 = C(2)
                .EtPymtTrivialCommutationPaymentType3 = CT(2)


                ' Before 2017 the flag sits directly under Payment. From 2017 it and the other
                ' drawdown amounts are read from under a FlexibleDrawdown element.
                If UseTaxYearEnd < 2017 Then
                    .FlexiblyAccessingPensionRights = GetXMLVal(Nds.Item(i), "Payment/FlexiblyAccessingPensionRights")
                Else
                    .FlexiblyAccessingPensionRights = GetXMLVal(Nds.Item(i), "Payment/FlexibleDrawdown/FlexiblyAccessingPensionRights")       ' changed 16/17
                    .PensionDeathBenefit = GetXMLVal(Nds.Item(i), "Payment/FlexibleDrawdown/PensionDeathBenefit")
                    .FlexibleDrawDownTaxablePayment = GetXMLVal(Nds.Item(i), "Payment/FlexibleDrawdown/TaxablePayment")
                    .FlexibleDrawDownNonTaxablePayment = GetXMLVal(Nds.Item(i), "Payment/FlexibleDrawdown/NontaxablePayment")
                    If UseTaxYearEnd >= 2018 Then
                        .SerIllHlthLS = GetXMLVal(Nds.Item(i), "Payment/FlexibleDrawdown/SeriousIllHealthLumpSum")
                    End If
                    If UseTaxYearEnd >= 2026 Then
                        .PCELS = GetXMLVal(Nds.Item(i), "Payment/FlexibleDrawdown/PensionCommencementExcessLumpSum")
                        .SALS = GetXMLVal(Nds.Item(i), "Payment/FlexibleDrawdown/StandAloneLumpSum")
                    End If
                End If

                ' Unlike the other gates, this one is an upper bound, so DRincome is read only for
                ' years up to and including 2021.
                If UseTaxYearEnd <= 2021 Then
                    .DRincome = GetXMLVal(Nds.Item(i), "Payment/DRincome")
                End If
                ' Cars are reset first, so a year before 2018, or an employment with no Car
                ' elements, leaves NoCars at 0 and Cars as Nothing rather than an empty array.
                .NoCars = 0
                .Cars = Nothing
                If UseTaxYearEnd >= 2018 Then
                    Dim Cars As XmlNodeList
                    Cars = Nds.Item(i).SelectNodes("Payment/Benefits/Car")
                    Dim X As Integer
                    X = Cars.Count
                    If X > 0 Then
                        ' Only the first 15 Car elements in document order are kept, and NoCars
                        ' matches the array length. Any further cars are ignored.
                        If X > 15 Then X = 15

                        ReDim .Cars(X - 1)
                        .NoCars = X
                        For j = 0 To X - 1
                            .Cars(j) = New CarBenefits
                            .Cars(j).Make = GetXMLVal(Cars(j), "Make")
                            If UseTaxYearEnd >= 2021 Then
                                .Cars(j).DateFirstRegistered = GetXMLVal(Cars(j), "FirstRegd")
                            End If
                            ' CO2 and Fuel are upper-cased as they are read, so later comparisons
                            ' see a single case.
                            .Cars(j).CO2 = UCase(GetXMLVal(Cars(j), "CO2"))
                            If UseTaxYearEnd >= 2021 Then
                                .Cars(j).ZeroEmissionsMileage = GetXMLVal(Cars(j), "ZeroEmissionsMileage")
                            End If
                            .Cars(j).Fuel = UCase(GetXMLVal(Cars(j), "Fuel"))
                            .Cars(j).ID = GetXMLVal(Cars(j), "ID")
                            .Cars(j).Amendment = GetXMLVal(Cars(j), "Amendment")
                            .Cars(j).Price = GetXMLVal(Cars(j), "Price")
                            .Cars(j).AvailFrom = GetXMLVal(Cars(j), "AvailFrom")
                            .Cars(j).CashEquiv = GetXMLVal(Cars(j), "CashEquiv")
                            .Cars(j).AvailTo = GetXMLVal(Cars(j), "AvailTo")
                            .Cars(j).FreeFuelProv = GetXMLVal(Cars(j), "FreeFuel/Provided")
                            .Cars(j).FreeFuelCashEquiv = GetXMLVal(Cars(j), "FreeFuel/CashEquiv")
                            .Cars(j).FreeFromWithD = GetXMLVal(Cars(j), "FreeFuel/Withdrawn")
                        Next
                    End If
                End If
                If UseTaxYearEnd >= 2019 Then
                    .C1ANICtermination = GetXMLVal(Nds.Item(i), "Payment/C1ANICtermination")        'added for 18/19
                    .C1ANICterminationYTD = GetXMLVal(Nds.Item(i), "Payment/C1ANICterminationYTD")  'added for 18/19
                End If
            Dim NINLs As XmlNodeList
            NINLs = Nds.Item(i).SelectNodes("NIlettersAndValues")

            ' All four NI slots are always written. Slots with no matching NIlettersAndValues node
            ' are cleared by calling the setter with only P and k, which lets every value take its
            ' empty default. Any NI nodes beyond the fourth are ignored.
            For k = 0 To 3
                ' For example, with two NIlettersAndValues nodes, k = 0 and 1 are filled from the
                ' XML and k = 2 and 3 are blanked.
                If k >= NINLs.Count Then
                    If UseTaxYearEnd >= 2017 Then
                        SetNIL1617(SavePDets(i), k)
                    Else
                        SetNIL(SavePDets(i), k)
                    End If
                Else
                    ' From 2017 the band values use a single PT-to-UEL figure and no SCON. Earlier
                    ' years also read SCON and split the band at UAP, through SetNIL.
                    If UseTaxYearEnd >= 2017 Then
                        SetNIL1617(SavePDets(i), k, GetXMLVal(NINLs(k), "NIletter"),
                                GetXMLVal(NINLs(k), "GrossEarningsForNICsInPd"),
                                GetXMLVal(NINLs(k), "GrossEarningsForNICsYTD"),
                                GetXMLVal(NINLs(k), "AtLELYTD"), GetXMLVal(NINLs(k), "LELtoPTYTD"),
                                GetXMLVal(NINLs(k), "PTtoUELYTD"),
                                GetXMLVal(NINLs(k), "TotalEmpNICInPd"), GetXMLVal(NINLs(k), "TotalEmpNICYTD"),
                                GetXMLVal(NINLs(k), "EmpeeContribnsInPd"), GetXMLVal(NINLs(k), "EmpeeContribnsYTD"))
                    Else
                        SetNIL(SavePDets(i), k, GetXMLVal(NINLs(k), "NIletter"), GetXMLVal(NINLs(k), "SCON"),
                                GetXMLVal(NINLs(k), "GrossEarningsForNICsInPd"),
                                GetXMLVal(NINLs(k), "GrossEarningsForNICsYTD"),
                                GetXMLVal(NINLs(k), "AtLELYTD"), GetXMLVal(NINLs(k), "LELtoPTYTD"),
                                GetXMLVal(NINLs(k), "PTtoUAPYTD"), GetXMLVal(NINLs(k), "UAPtoUELYTD"),
                                GetXMLVal(NINLs(k), "TotalEmpNICInPd"), GetXMLVal(NINLs(k), "TotalEmpNICYTD"),
                                GetXMLVal(NINLs(k), "EmpeeContribnsInPd"), GetXMLVal(NINLs(k), "EmpeeContribnsYTD"))
                    End If
                End If
            Next

        End With
        Next
        Return SavePDets

    End Function


    ''' <summary>
    ''' Clears the employee detail strings and drops the payment array. R is passed ByRef, so the
    ''' caller's own variable is reset even if FPSRow is a value type.
    ''' </summary>
    Private Sub InitR(ByRef R As FPSRow)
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
        R.Payts = Nothing
    End Sub

    ''' <summary>
    ''' Returns the first non-empty EtStrStartDate in array order. It returns an empty string when P
    ''' is Nothing or when no record has a start date.
    ''' </summary>
    Private Function GetStartDate(P As PDETS()) As String
        GetStartDate = ""
        If P Is Nothing Then Exit Function
        For i = 0 To P.Length - 1
            If P(i).EtStrStartDate <> "" Then
                GetStartDate = P(i).EtStrStartDate
                Exit For
            End If
        Next
    End Function
#Region "SetNIL"
    ''' <summary>
    ''' Stores one NI letter entry for 2017 onwards. PS receives the in-period gross earnings and
    ''' goes to EtNILnVPaySubjectToNIC, GE receives the year-to-date gross, and UEL receives the
    ''' PT-to-UEL figure.
    ''' </summary>
    Private Sub SetNIL1617(ByRef P As PDETS, i As Long, Optional ltr As String = "",
                            Optional PS As String = "", Optional GE As String = "",
                            Optional LEL As String = "", Optional PT As String = "",
                            Optional UEL As String = "", Optional TE As String = "",
                            Optional TEYTD As String = "", Optional EC As String = "",
                            Optional ECYTD As String = "")
        ' Slot numbers outside 0 to 3 are ignored without error. Valid slots are written to the
        ' 1-based arrays at i + 1, so slot 0 lands in element 1.
        If i >= 0 And i <= 3 Then
            P.EtNILnVNIletter(i + 1) = ltr
            P.EtNILnVPaySubjectToNIC(i + 1) = PS
            P.EtNILnVGEForNICsYTD(i + 1) = GE
            P.EtNILnVAtLEL(i + 1) = LEL
            P.EtNILnVLELtoPT(i + 1) = PT
            P.EtNILnVPTtoUEL(i + 1) = UEL
            P.EtNILnVTotalEmpNIC(i + 1) = TE
            P.EtNILnVTotalEmpNICYTD(i + 1) = TEYTD
            P.EtNILnVEmpeeContribns(i + 1) = EC
            P.EtNILnVEmpeeContribnsYTD(i + 1) = ECYTD
        End If
    End Sub

    ''' <summary>
    ''' Stores one NI letter entry for years before 2017. It writes the same fields as SetNIL1617
    ''' plus SCON, with the band above PT split into PT-to-UAP (the UAP parameter) and UAP-to-UEL
    ''' (the UEL parameter).
    ''' </summary>
    Private Sub SetNIL(ByRef P As PDETS, i As Long, Optional ltr As String = "", Optional scon As String = "",
                       Optional PS As String = "", Optional GE As String = "",
                       Optional LEL As String = "", Optional PT As String = "",
                       Optional UAP As String = "", Optional UEL As String = "",
                       Optional TE As String = "", Optional TEYTD As String = "",
                       Optional EC As String = "", Optional ECYTD As String = "")
        ' The same 0 to 3 guard and +1 shift apply as in SetNIL1617.
        If i >= 0 And i <= 3 Then
            P.EtNILnVNIletter(i + 1) = ltr
            P.ETNILnVSCON(i + 1) = scon
            P.EtNILnVPaySubjectToNIC(i + 1) = PS
            P.EtNILnVGEForNICsYTD(i + 1) = GE
            P.EtNILnVAtLEL(i + 1) = LEL
            P.EtNILnVLELtoPT(i + 1) = PT
            P.EtNILnVPTtoUAP(i + 1) = UAP
            P.EtNILnVUAPtoUEL(i + 1) = UEL
            P.EtNILnVTotalEmpNIC(i + 1) = TE
            P.EtNILnVTotalEmpNICYTD(i + 1) = TEYTD
            P.EtNILnVEmpeeContribns(i + 1) = EC
            P.EtNILnVEmpeeContribnsYTD(i + 1) = ECYTD
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Checks the class's own Rows against the tax year of RetDate.
    ''' </summary>
    Public Function ValidatePaymentDates(RetDate As Date) As Boolean
        Return ValidatePaymentDates(RetDate, Rows)
    End Function
    ''' <summary>
    ''' Returns False if any non-empty payment date in R falls outside the tax year that contains
    ''' RetDate, and True otherwise, including when R is Nothing. Empty payment dates are skipped.
    ''' </summary>
    Public Function ValidatePaymentDates(RetDate As Date, R() As FPSRow) As Boolean
        ValidatePaymentDates = True
        Dim St As Date, ED As Date
        ' St and Ed are filled ByRef with the first and last day of the tax year, and both bounds
        ' are inclusive in the comparison below.
        GetTaxYearDates(RetDate, St, ED)

        If R IsNot Nothing Then
            For i = 0 To R.Length - 1
                ' Each row's Payts array is iterated directly, so every row must have Payts
                ' assigned before this is called.
                For j = 0 To R(i).Payts.Length - 1
                    If R(i).Payts(j).EtPymtPmtDate <> "" Then
                        Dim D As Date
                        D = CDate(R(i).Payts(j).EtPymtPmtDate)
                        ' A non-empty date that CDate cannot parse raises an exception here rather
                        ' than returning False.
                        If D < St Or D > ED Then
                            ValidatePaymentDates = False
                            Exit For
                        End If
                    End If
                Next
                ' Exit For only leaves the inner payment loop, so this second check is what stops
                ' the scan at the first failing row.
                If ValidatePaymentDates = False Then Exit For
            Next
        End If

    End Function

    ''' <summary>
    ''' Sets S and E to the 6 April to 5 April tax year that contains D. For example, a May date
    ''' gets 6 April of its own year through 5 April of the next year. A February date moves S back
    ''' to 6 April of the previous year, and E stays 5 April of its own year.
    ''' </summary>
    Private Sub GetTaxYearDates(D As Date, ByRef S As Date, ByRef E As Date)
        S = New Date(D.Year, 4, 6)
        E = New Date(D.Year, 4, 5)
        If D < S Then
            S = S.AddYears(-1)
        End If
        If D > E Then
            E = E.AddYears(1)
        End If
    End Sub
    ''' <summary>
    ''' Returns True when any element of A satisfies the Matcher of a StringFdr built from S. The
    ''' matching rule itself belongs to StringFdr.
    ''' </summary>
    Private Function IsInArr(A() As String, S As String) As Boolean

        Dim SF As StringFdr = New StringFdr(S)
        IsInArr = Array.Exists(Of String)(A, AddressOf SF.Matcher)

    End Function

    ''' <summary>
    ''' Returns False as soon as any payment in Rows has an NI letter in slots 1 to 4 that matches
    ''' the pattern. It returns True only when no payment has such a letter.
    ''' </summary>
    Public Function HasDELNONILetter() As Boolean
        Dim Match As String = "^[DELNO]$"
        ' From tax year end 2016 the accepted letters widen from D E L N O to D E I K L N O V.
        If UseTaxYearEnd >= 2016 Then
            Match = "^[DEIKLNOV]$"
        End If
        HasDELNONILetter = True     ' assume has
        For i = 0 To Rows.Length - 1
            For j = 0 To Rows(i).Payts.Length - 1
                With Rows(i).Payts(j)
                    ' Appending an empty string turns a missing letter into an empty string, which
                    ' never matches. The anchored, case-sensitive pattern matches only a single
                    ' upper-case letter, so "d" or "DE" do not count.
                    If Regex.IsMatch(.EtNILnVNIletter(1) & "", Match) OrElse
                            Regex.IsMatch(.EtNILnVNIletter(2) & "", Match) OrElse
                            Regex.IsMatch(.EtNILnVNIletter(3) & "", Match) OrElse
                            Regex.IsMatch(.EtNILnVNIletter(4) & "", Match) Then
                        ' Exit For here only ends the payment loop, and the check after the loop
                        ' ends the row loop.
                        HasDELNONILetter = False
                        Exit For
                    End If
                End With
            Next
            If HasDELNONILetter = False Then Exit For
        Next
    End Function

    ''' <summary>
    ''' Returns False only when S is a non-empty valid date outside the window that runs from more
    ''' than Y years before fDT up to fDT's own day. Empty or invalid input returns True.
    ''' </summary>
    Public Function ValidateDateRngV2(S As String, fDT As Date, Y As Short) As Boolean

        ValidateDateRngV2 = True
        Dim Isokay As Boolean = True
        ' And does not short-circuit, so ValidateDate is called even when S is empty. Both time
        ' parts are then dropped, so only calendar days are compared.
        If ValidateDate(S, Isokay) = True And S <> "" Then
            Dim E As Date
            E = CDate(S)
            E = E.Date
            Dim NowDt As Date
            NowDt = fDT.Date
            Dim ST As Date
            ST = fDT.Date.AddYears(-Y)
            ' The lower bound is exclusive and the upper bound is inclusive. For example, with Y =
            ' 2 a date exactly two years before fDT is rejected, fDT's own day is accepted, and
            ' the next day is rejected.
            If E <= ST Or NowDt < E Then
                ValidateDateRngV2 = False
            End If
        End If

    End Function
    ' returns amount in pence EXCLUDES Student Loan recovered 21/2/11
    Private Function CalcAmtInPence(ET As Employment) As String

        Dim Paid As Decimal = CDecS(ET.EmpeeContribnsPaid)
        Dim Class1 As Decimal = CDecS(ET.ItemsSubjectToClass1NIC)
        CDecS(ET.StudentLoanRecovered)
        Dim Dedns As Decimal = CDecS(ET.DednsFromNetPay)
        Dim NotPaid As Decimal = CDecS(ET.EmpeeContribnsNotPaid)
        Dim net As Decimal = CDecS(ET.PayAfterStatDedns)
        Dim nontaxornic As Decimal = CDecS(ET.NonTaxOrNICPmt)
        ' Net pay less pension contributions paid and not paid, Class 1 items and deductions, plus
        ' non-tax-or-NIC payments, scaled to pence. For example, 500 - 20 - 0 - 10 - 0 + 5 gives
        ' 475, which becomes "47500". Fractional pence are rounded by the "0" format.
        CalcAmtInPence = Format((net - Paid - Class1 - Dedns - NotPaid + nontaxornic) * 100, "0")
    End Function
    ''' <summary>
    ''' Predicate for Array.FindAll: it is True for records whose Submitted flag is False.
    ''' </summary>
    Private Function findNotSub(ByVal P As PRecs) As Boolean
        findNotSub = Not P.Submitted
    End Function

    ''' <summary>
    ''' Returns S as a two-decimal string when IsNumeric accepts it, for example "12.5" becomes
    ''' "12.50". Otherwise it returns an empty string, and any exception from the Decimal conversion
    ''' also leaves it empty.
    ''' </summary>
    Private Function FormatCS(S As String) As String
        FormatCS = ""
        If IsNumeric(S) Then
            Try
                FormatCS = Format(CType(S, Decimal), "0.00")
            Catch ex As Exception

            End Try
        End If
    End Function
    ''' <summary>
    ''' Builds year-to-date totals by passing every PRecs to the tally's AddVals. When the
    ''' employee's PFTD tax year end date lies inside the tax year containing Dt, the PFTD amounts
    ''' are added on top.
    ''' </summary>
    Private Function GetFTD(PR() As PRecs, Dt As Date, i As Integer, Emp As Employee) As CalcHdrYTD

        Dim Tly As CalcHdrYTD = New CalcHdrYTD(Dt, i)

        If PR IsNot Nothing Then
            ' PR may be Nothing, in which case the tally keeps whatever it was constructed with
            ' from Dt and i.
            Array.ForEach(PR, AddressOf Tly.AddVals)
        End If

        Dim S As Date, E As Date
        ' A missing or unparseable PFTDTaxYearEndDate skips all previous figures, including the NI
        ' values set by SetPrevFTDNI.
        If IsDate(Emp.PFTDTaxYearEndDate) Then
            GetTaxYearDates(Dt, S, E)       ' uses date of this ret
            Dim FTD As Date
            FTD = CDate(Emp.PFTDTaxYearEndDate)
            ' Both ends of the range are inclusive, so an end date of exactly 5 April or 6 April
            ' of the return's tax year still counts.
            If FTD >= S And FTD <= E Then   ' then there is data to use
                With Tly
                    .TaxablePay += CDecS(Emp.PFTDGross)
                    .TotalTax += CDecS(Emp.PFTDTax)
                    .SMPYTD += CDecS(Emp.PFTDSMP)
                    .OSPPYTD += CDecS(Emp.PFTDSPP)
                    .SAPYTD += CDecS(Emp.PFTDSAP)
                    .ASPPYTD += CDecS(Emp.PFTDShPP)
                    .StudentLoans += CDecS(Emp.PFTDSL)
                    .SPBPYTD += CDecS(Emp.PFTDSPBP)
                    .SNCPYTD += CDecS(Emp.PFTDSNCP)
                    .BenefitsTaxedViaPayroll += CDecS(Emp.PFTDBenTaxedViaPR)
                    .EmpeePenContribnsPaid += CDecS(Emp.PFTDEmpeePenContsUPNA)
                    .EmpeePenContribnsNotPaid += CDecS(Emp.PFTDEmpeePenContsNUPNA)
                    .PostGradLoans += CDecS(Emp.PFTDPGLoan)                             'added for 2020
                    .Class1ANNICsYTD += CDecS(Emp.PNonNICTermPayt)
                End With
                ' The NI figures are added only inside the same in-year check as the money totals,
                ' so the two always come from the same previous record.
                Tly.SetPrevFTDNI(Emp, Dt)
            End If
        End If
        Return Tly

    End Function

    ''' <summary>
    ''' Returns how many records in R have Submitted = False, using findNotSub as the predicate. It
    ''' returns 0 when R is Nothing.
    ''' </summary>
    Private Function GetNoSubmitted(R() As PRecs) As Integer
        GetNoSubmitted = 0
        If R IsNot Nothing Then GetNoSubmitted = Array.FindAll(Of PRecs)(R, AddressOf findNotSub).Length
    End Function

End Class
