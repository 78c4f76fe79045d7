''' <summary>
''' Builds one Full Payment Submission message for PAYE RTI in XMLDoc, using the document helpers
''' inherited from cBase. A caller runs Init, then StartDoc2013 to lay down the envelope, the header
''' and the FullPaymentSubmission root. For each employee it calls InitEmployee2013 followed by the
''' details, employment, payment, NI and car methods, and finally EndDocument2013 adds the
''' final-submission data and the IRmark. LastEmp and LastEmpt hold the current Employee and
''' Employment nodes, so each Add method writes into whichever was opened last, and element order
''' follows call order. When IsCompressed is set, each finished Employee is serialised into an
''' in-memory gzip stream, and the whole buffer is emitted as one base64 CompressedPart at the end.
''' </summary>
Public Class cFPS
    Inherits cBase

    ''' <summary>
    ''' When True, StartDoc2013 sets up the gzip buffer and employees are fed into it. It must be
    ''' set before StartDoc2013, because InitComp reads it there.
    ''' </summary>
    Public IsCompressed As Boolean
    ''' <summary>
    ''' Employee node opened by the latest InitEmployee2013. Every employee-level Add method writes
    ''' under it, and in compressed mode it is also what Comp_AppendText serialises.
    ''' </summary>
    Protected LastEmp As Xml.XmlNode
    ''' <summary>
    ''' Employment node opened by the latest AddEmployments2013. Payment, NI, car and ClosePayment
    ''' all target it, so they must come after that call.
    ''' </summary>
    Protected LastEmpt As Xml.XmlNode
    ''' <summary>
    ''' Tax-year-end number remembered from AddEmployments2013, so that AddBenefitCar, which has no
    ''' year parameter, can gate its newer fields.
    ''' </summary>
    Protected L_UseTaxYear As Long

    ''' <summary>
    ''' Set to True only once an Employee node exists in compressed mode. This stops the first
    ''' Comp_AppendText from writing anything before any employee has been built.
    ''' </summary>
    Protected AppXMLtoBuffer As Boolean
    Protected Comp_MS As IO.MemoryStream = Nothing
    Protected Comp_ZIPStrm As IO.Compression.GZipStream = Nothing
    ''' <summary>
    ''' True once at least one employee has been written to the gzip stream; EndDocument2013 emits a
    ''' CompressedPart only then.
    ''' </summary>
    Protected CompHasText As Boolean
    ''' <summary>
    ''' Closes the gzip stream before its MemoryStream, so the wrapper finishes while its target is
    ''' still open. The MemoryStream is closed separately because the GZipStream is created with
    ''' leaveOpen True.
    ''' </summary>
    Protected Sub ClearComp()
        If Comp_ZIPStrm IsNot Nothing Then Comp_ZIPStrm.Close()
        Comp_ZIPStrm = Nothing
        If Comp_MS IsNot Nothing Then Comp_MS.Close()
        Comp_MS = Nothing
        CompHasText = False
    End Sub
    ''' <summary>
    ''' Discards any earlier buffer first, so a repeated StartDoc2013 starts with an empty stream.
    ''' Outside compressed mode both stream fields stay Nothing.
    ''' </summary>
    Protected Sub InitComp()
        ClearComp()
        If IsCompressed Then
            Comp_MS = New IO.MemoryStream
            Comp_ZIPStrm = New IO.Compression.GZipStream(Comp_MS, IO.Compression.CompressionMode.Compress, True)
            CompHasText = False
        End If
    End Sub
    ''' <summary>
    ''' Writes the UTF-8 bytes of the current LastEmp's outer XML into the gzip stream. It is called
    ''' just before LastEmp is replaced and once more in EndDocument2013, so each employee is
    ''' appended only after all its child nodes are in place.
    ''' </summary>
    Protected Sub Comp_AppendText()
        Dim data As Byte()
        If IsCompressed AndAlso AppXMLtoBuffer AndAlso
            LastEmp IsNot Nothing Then
            data = System.Text.Encoding.UTF8.GetBytes(LastEmp.OuterXml)
            Comp_ZIPStrm.Write(data, 0, data.Length)
            CompHasText = True
        End If

    End Sub
    ''' <summary>
    ''' Closing the GZipStream writes its final block and trailer, which must happen before ToArray,
    ''' or the base64 text would hold incomplete gzip data. Both fields are then set to Nothing, so
    ''' this can run only once per StartDoc2013; outside compressed mode it returns an empty string.
    ''' </summary>
    Protected Function GetCompressed() As String
        GetCompressed = ""
        If IsCompressed Then
            Comp_ZIPStrm.Close()
            GetCompressed = Convert.ToBase64String(Comp_MS.ToArray())
            Comp_ZIPStrm = Nothing
            Comp_MS = Nothing
        End If
    End Function

    ''' <summary>
    ''' Widens the GenMinDate/GenMaxDate range to include dt. Dates are compared with CDate rather
    ''' than as text, so different formats order correctly, but the string is stored as given. A
    ''' string that IsDate rejects leaves the range unchanged, and a bound still holding "" is
    ''' replaced by the first valid date.
    ''' </summary>
    Protected Sub SetDT(ByRef dt As String)
        If IsDate(dt) Then
            If GenMinDate = "" Then
                GenMinDate = dt
            ElseIf CDate(dt) < CDate(GenMinDate) Then
                GenMinDate = dt
            End If
            If GenMaxDate = "" Then
                GenMaxDate = dt
            ElseIf CDate(dt) > CDate(GenMaxDate) Then
                GenMaxDate = dt
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds the -TIL suffix when StringToBool reads m_TESTINLIVE as true; otherwise the plain FPS
    ''' message class is returned.
    ''' </summary>
    Protected Overrides ReadOnly Property msgClass As String
        Get
            If StringToBool(m_TESTINLIVE) Then Return "HMRC-PAYE-RTI-FPS-TIL"
            Return "HMRC-PAYE-RTI-FPS"
        End Get
    End Property
    ''' <summary>
    ''' Looked up by path on every access rather than cached, so it returns Nothing until
    ''' StartDoc2013 has built the FullPaymentSubmission element, and it always reflects the current
    ''' XMLDoc.
    ''' </summary>
    Protected ReadOnly Property FPSNodes2013 As Xml.XmlNode
        Get
            FPSNodes2013 = XMLDoc.SelectSingleNode("GovTalkMessage/Body/IRenvelope/FullPaymentSubmission")
        End Get
    End Property

    ''' <summary>
    ''' Stored here and reset by Init, but EndDocument2013 decides on the FinalSubmission element
    ''' from m_BecauseSchemeCeased and m_ForYear alone.
    ''' </summary>
    Protected m_FinalSubmission As Boolean
    Public Property FinalSubmission() As Boolean
        Get
            FinalSubmission = m_FinalSubmission
        End Get
        Set(ByVal value As Boolean)
            m_FinalSubmission = value
        End Set
    End Property
    Protected m_BecauseSchemeCeased As Boolean
    Public Property BecauseSchemeCeased() As Boolean
        Get
            BecauseSchemeCeased = m_BecauseSchemeCeased
        End Get
        Set(ByVal value As Boolean)
            m_BecauseSchemeCeased = value
        End Set
    End Property
    Protected m_ForYear As Boolean
    Public Property ForYear() As Boolean
        Get
            ForYear = m_ForYear
        End Get
        Set(ByVal value As Boolean)
            m_ForYear = value
        End Set
    End Property
    ''' <summary>
    ''' Written out only when EndDocument2013 builds the FinalSubmission element, that is when
    ''' BecauseSchemeCeased or ForYear is set.
    ''' </summary>
    Protected m_DateSchemeCeased As String
    Public Property DateSchemeCeased() As String
        Get
            DateSchemeCeased = m_DateSchemeCeased
        End Get
        Set(ByVal value As String)
            m_DateSchemeCeased = value
        End Set
    End Property
    ''' <summary>
    ''' Creates a fresh XMLDoc and blanks the sender, contact, reference and final-submission
    ''' settings, so one instance can be reused. Compression state, LastEmp and LastEmpt are not
    ''' touched here; StartDoc2013 and the later calls replace them.
    ''' </summary>
    Public Sub Init()
        XMLDoc = New Xml.XmlDocument
        SetDefs()
        m_SenderType = ""
        m_SndrName = ""
        m_SndrPassword = ""
        m_HMRCOfficeRef = ""
        m_HMRCOfficeNo = ""
        m_PayRollName = ""
        m_URI = ""
        m_PROD = ""
        m_VER = ""
        m_TS = ""
        m_TESTINLIVE = ""
        m_sndrEmail = ""
        m_TIMESTAMP = ""
        m_Namespace = ""
        m_PeriodEnd = ""
        m_ContTtl = ""
        m_ContFore1 = ""
        m_ContFore2 = ""
        m_ContSur = ""
        m_ContTelNo = ""
        m_TaxRef = ""
        m_FinalSubmission = False
        m_BecauseSchemeCeased = False
        m_ForYear = False
        m_ECON = ""
        m_SAUTR = ""
        m_COTAXRef = ""
        m_DateSchemeCeased = ""
    End Sub
    ''' <summary>
    ''' Drops the document and node references and closes any open compression streams. ClearComp
    ''' copes with stream fields that are already Nothing.
    ''' </summary>
    Protected Sub Class_Terminate_Renamed()
        LastEmp = Nothing
        LastEmpt = Nothing
        XMLDoc = Nothing
        ClearComp()
    End Sub
    ''' <summary>
    ''' Builds the envelope in order: EnvelopeVersion, then the header and GovTalkDetails, then Body
    ''' with IRenvelope, IRheader and FullPaymentSubmission. AppendGovTalkDetails must come before
    ''' CreateFPSIRHeader, because the header copies the Keys node from it. The employer reference
    ''' and RelatedTaxYear are added before any Employee, so they lead the FullPaymentSubmission.
    ''' </summary>
    Public Sub StartDoc2013()
        SetDefs()
        ' Cleared so that the first InitEmployee2013 in compressed mode has no previous employee
        ' to flush.
        AppXMLtoBuffer = False
        InitComp()
        Dim p As Xml.XmlNode
        p = CreateRoot("GovTalkMessage", "")
        AddNode(p, "EnvelopeVersion", "2.0", False)
        AppendHeader(p)
        AppendGovTalkDetails(p)
        GenNode(p, "Body", "")
        CreateFPSIREnv(BodyNode)
        CreateFPSIRHeader(IREnvNode)
        CreateFPSRet(IREnvNode)
        AddEmpRefElement2013(FPSNodes2013, False)
        AddNodeV3(FPSNodes2013, "RelatedTaxYear", m_RelatedTaxYear)
        p = Nothing
    End Sub
    ''' <summary>
    ''' In compressed mode the previous employee, now complete, is flushed to the gzip stream, and
    ''' the new Employee comes from GenNodeNoAdd instead of GenNode. AppXMLtoBuffer is then set, so
    ''' the next flush picks up the new employee. Without compression, the Employee is created with
    ''' GenNode under FPSNodes2013.
    ''' </summary>
    Public Sub InitEmployee2013()
        If IsCompressed Then
            Comp_AppendText()
            LastEmp = GenNodeNoAdd(FPSNodes2013, "Employee", "")
            AppXMLtoBuffer = True
        Else
            LastEmp = GenNode(FPSNodes2013, "Employee", "")
        End If
    End Sub
    ''' <summary>
    ''' Requires InitEmployee2013 first, since everything goes under LastEmp. Both NINO values are
    ''' upper-cased before AddNINode, and the partner title is always passed empty.
    ''' </summary>
    Public Sub AddFullEmploymentDetails2013(ByRef EDNINO As String,
            ByRef EDTtl As String,
            ByRef EDFore1 As String,
            ByRef EDFore2 As String,
            ByRef EDInitials As String,
            ByRef EDSur As String,
            ByRef EDAddLine1 As String,
            ByRef EDAddLine2 As String,
            ByRef EDAddLine3 As String,
            ByRef EDAddLine4 As String,
            ByRef EDAddUKPostcode As String,
            ByRef EDAddForeignCountry As String,
            ByRef EDBirthDate As String,
            ByRef EDGender As String,
            ByRef EDPassportNumber As String,
            ByRef EDPtnrNINO As String,
            ByRef EDPtnrFore1 As String,
            ByRef EDPtnrFore2 As String,
            ByRef EDPtnrInitials As String,
            ByRef EDPtnrSur As String)

        Dim p As Xml.XmlNode
        Dim q As String

        p = GenNode(LastEmp, "EmployeeDetails", "")
        AddNINode(p, "NINO", UCase(EDNINO))
        AddNameV2(p, EDTtl, EDFore1, EDFore2, EDSur, EDInitials)
        AddAddressV2(p,
                EDAddLine1,
                EDAddLine2,
                EDAddLine3,
                EDAddLine4,
                EDAddUKPostcode,
                EDAddForeignCountry)
        AddNode(p, "BirthDate", EDBirthDate, True)
        ' Only the first letter counts, whatever its case. "male" gives M and "f" gives F; any
        ' other value, including an empty one, leaves Gender out.
        q = UCase(Left(EDGender, 1))
        If q = "M" Or q = "F" Then
            AddNode(p, "Gender", q, False)
        End If
        AddNode(p, "PassportNumber", EDPassportNumber, False)
        ' PartnerDetails is created only when at least one partner field is non-empty, so an
        ' employee without partner data gets no partner element.
        If EDPtnrNINO <> "" Or EDPtnrFore1 <> "" Or EDPtnrFore2 <> "" Or
                EDPtnrInitials <> "" Or EDPtnrSur <> "" Then
            Dim x As Xml.XmlNode
            x = GenNode(p, "PartnerDetails", "")
            AddNINode(x, "NINO", UCase(EDPtnrNINO))
            AddNameV2(x, "", EDPtnrFore1, EDPtnrFore2, EDPtnrSur, EDPtnrInitials)
            x = Nothing
        End If
        p = Nothing
    End Sub
    ''' <summary>
    ''' Opens a new Employment under LastEmp and fills it in element order. The later payment, NI
    ''' and car calls attach to this Employment, so each Employment must be finished before the next
    ''' call replaces LastEmpt.
    ''' </summary>
    Public Sub AddEmployments2013(TaxYearEnd As Integer,
            ByRef OccPenInd As String,
            ByRef DirectorsNIC As String,
            ByRef TaxWkOfAppt As String,
            ByRef StartDate As String,
            ByRef StartDec As String,
            ByRef StudentLoan As String,
            ByRef StayOver183Days As String,
            ByRef StayLessThan183Days As String,
            ByRef InOutUK As String,
            ByRef EEACitizen As String,
            ByRef EPM6 As String,
            ByRef OccPensionBereaved As String,
            ByRef OccPensionAmount As String,
            ByRef StatePensionBereaved As String,
            ByRef StatePensionAmount As String,
            ByRef PayID As String,
            ByRef PayIdChgdPayrollIdChangedIndicator As String,
            ByRef PayIdChgdOldPayrollId As String,
            ByRef PaymentToANonIndividual As String,
            ByRef IrrEmp As String,
            ByRef LeavingDate As String,
            ByRef FTDTaxablePay As String,
            ByRef FTDTotalTax As String,
            ByRef FTDStudentLoansTD As String,
            ByRef FTDBenefitsTaxedViaPayrollYTD As String,
            ByRef FTDEmpeePenContribnsPaidYTD As String,
            ByRef FTDEmpeePenContribnsNotPaidYTD As String,
            HasPGLoan As String,
            PGLoanTD As String,
            Optional OffPayrollWorker As String = "",
            Optional WorkplacePostcode As String = "")
        Dim PGL As String = ""
        Dim PGLTD As String = ""
        Dim OPW As String = ""
        ' Newer inputs are kept only from the year they apply. For TaxYearEnd 2019 both loan
        ' fields and OffPayrollWorker are blanked; for 2020 the loan fields pass but
        ' OffPayrollWorker does not; from 2021 all three pass.
        If TaxYearEnd >= 2020 Then
            PGL = HasPGLoan
            PGLTD = PGLoanTD
        End If
        If TaxYearEnd >= 2021 Then
            OPW = OffPayrollWorker
        End If
        ' Stored for AddBenefitCar, which reads it when a car is later added to this employment.
        L_UseTaxYear = TaxYearEnd
        LastEmpt = GenNode(LastEmp, "Employment", "")
        If StringToBool(OPW) Then
            AddNode(LastEmpt, "OffPayrollWorker", "yes", False)
        End If
        If StringToBool(OccPenInd) Then
            AddNode(LastEmpt, "OccPenInd", "yes", False)
        End If
        AddNode(LastEmpt, "DirectorsNIC", DirectorsNIC, False)
        AddNode(LastEmpt, "TaxWkOfApptOfDirector", TaxWkOfAppt, False)
        ' AddFPSEmpStart, AddSeconded2013 and the two pension helpers all feed one Starter
        ' element. The first may create it and the others reuse it through SelectSingleNode, so
        ' the order of these calls fixes the child order inside Starter.
        AddFPSEmpStart(LastEmpt, StartDate, StartDec, StudentLoan, PGL)
        AddSeconded2013(LastEmpt,
                StayOver183Days, StayLessThan183Days, InOutUK, EEACitizen, EPM6)
        ' The occupational pension goes through AddPensionR, which accepts an amount of zero,
        ' while the state pension goes through AddPension, which needs a positive amount. With
        ' both amounts "0", only OccPension is written.
        AddPensionR(LastEmpt,
                "OccPension", OccPensionBereaved, OccPensionAmount)
        AddPension(LastEmpt,
                "StatePension", StatePensionBereaved, StatePensionAmount)
        ' Runs after every Starter contributor and before the workplace postcode and PayId are
        ' appended, so an empty Starter is removed while later siblings are still to come.
        RemoverStarter(LastEmpt)
        ' The employee's workplace postcode (freeport and investment zone letters) is in the schema
        ' from 2026, between Starter and PayId.
        If TaxYearEnd >= 2026 Then AddNode(LastEmpt, "EmployeeWorkplacePostcode", WorkplacePostcode, False)
        AddPayID(LastEmpt, PayID, PayIdChgdPayrollIdChangedIndicator, PayIdChgdOldPayrollId)
        If StringToBool(PaymentToANonIndividual) Then AddNode(LastEmpt, "PaymentToANonIndividual", "yes", False)
        If StringToBool(IrrEmp) Then AddNode(LastEmpt, "IrrEmp", "yes", False)
        AddNode(LastEmpt, "LeavingDate", LeavingDate, True)
        AddFPSFTD2013(LastEmpt,
                FTDTaxablePay, FTDTotalTax, FTDStudentLoansTD,
                FTDBenefitsTaxedViaPayrollYTD,
                FTDEmpeePenContribnsPaidYTD,
                FTDEmpeePenContribnsNotPaidYTD,
                PGLTD)
    End Sub
    ''' <summary>
    ''' Removes a Starter that ended up with no children. This happens when a helper created it for
    ''' non-empty inputs that then added nothing. A Starter with content, or no Starter at all, is
    ''' left as it is.
    ''' </summary>
    Protected Sub RemoverStarter(ByRef Obj As Xml.XmlNode)
        Dim s As Xml.XmlNode

        s = Obj.SelectSingleNode("Starter")
        If s IsNot Nothing Then
            If s.ChildNodes.Count = 0 Then Obj.RemoveChild(s)
        End If
        s = Nothing
    End Sub
    ''' <summary>
    ''' Records the payment date in the min/max range, filters the year-dependent inputs and hands
    ''' everything to AddFullFPSPayt, which builds a Payment under LastEmpt. AddEmployments2013 must
    ''' therefore have run for this employee first.
    ''' </summary>
    Public Sub AddEmploymentPayt(TaxYearEnd As Integer,
            ByRef BacsHashCode As String,
            BHCIsHashed As Boolean,
            ByRef PayFreq As String,
            ByRef PmtDate As String,
            ByRef LateReason As String,
            ByRef WeekNo As String,
            ByRef MonthNo As String,
            ByRef PeriodsCovered As String,
            ByRef AggregatedEarnings As String,
            ByRef PmtAfterLeaving As String,
            ByRef HoursWorked As String,
            ByRef TaxCode As String,
            ByRef TaxCodeSVR As String,
            ByRef TaxCodeBasisNonCumulative As String,
            ByRef TaxablePay As String,
            ByRef NonTaxOrNICPmt As String,
            ByRef DednsFromNetPay As String,
            ByRef PayAfterStatDedns As String,
            ByRef BenefitsTaxedViaPayroll As String,
            ByRef EmpeePenContribnsPaid As String,
            ByRef ItemsSubjectToClass1NIC As String,
            ByRef EmpeePenContribnsNotPaid As String,
            ByRef StudentLoanRecovered As String,
            ByRef TaxDeductedOrRefunded As String,
            ByRef OnStrike As String,
            ByRef UnpaidAbsence As String,
            ByRef SMPYTD As String,
            ByRef SPPYTD As String,
            ByRef SAPYTD As String,
            ByRef ShPPYTD As String,
            ByRef TCP1 As String,
            ByRef TCP1Typ As String,
            ByRef TCP2 As String,
            ByRef TCP2Typ As String,
            ByRef TCP3 As String,
            ByRef TCP3Typ As String,
            ByRef FPAR As Boolean,
            ByRef TCR As String,
            ByRef PDB As Boolean,
            ByRef FDTP As String,
            ByRef FDNTP As String,
            ByRef SerIllHlthLS As Boolean,
            SLPlanTyp As String,
            C1ANNICTerm As String,
            C1ANNICTermYTD As String,
            DRincome As String,
            PGLoan As String,
            Optional Class1ANICsYTD As String = "",
            Optional SPBPYTD As String = "",
            Optional IsRefund As Boolean = False,
            Optional PCELS As Boolean = False,
            Optional SALS As Boolean = False,
            Optional SNCPYTD As String = "")
        SetDT(PmtDate)
        Dim SLPtyp As String = ""
        Dim C1_ANIC_Term As String = ""
        Dim C1_ANIC_TY As String = ""
        Dim C1ANICs As String = ""
        Dim SPBP As String = ""
        Dim PGL As String = ""
        Dim DRI As String = ""
        ' Year gates: SLPlanTyp and the C1ANNICTerm pair from 2019, PGLoan from 2020,
        ' Class1ANICsYTD and SPBPYTD from 2021, and DRincome only up to 2021. For TaxYearEnd 2021
        ' all of them pass; for 2022 DRincome is blanked, and AddFullFPSPayt then omits it.
        If TaxYearEnd >= 2019 Then
            SLPtyp = SLPlanTyp
            C1_ANIC_Term = C1ANNICTerm
            C1_ANIC_TY = C1ANNICTermYTD
        End If
        If TaxYearEnd >= 2020 Then
            PGL = PGLoan
        End If
        If TaxYearEnd >= 2021 Then
            C1ANICs = Class1ANICsYTD
            SPBP = SPBPYTD
        End If
        If TaxYearEnd <= 2021 Then
            DRI = DRincome
        End If
        ' The pension commencement excess and stand-alone lump sum flags and SNCPYTD apply from 2026.
        If TaxYearEnd < 2026 Then
            ' These optional parameters are ByVal, so clearing them here does not change the
            ' caller's values.
            PCELS = False
            SALS = False
            SNCPYTD = ""
        End If
        AddFullFPSPayt(LastEmpt,
                BacsHashCode, BHCIsHashed, PayFreq,
                PmtDate, LateReason,
                WeekNo, MonthNo, PeriodsCovered,
                AggregatedEarnings, PmtAfterLeaving,
                HoursWorked, TaxCode, TaxCodeSVR, TaxCodeBasisNonCumulative, TaxablePay,
                NonTaxOrNICPmt,
                DednsFromNetPay, PayAfterStatDedns, BenefitsTaxedViaPayroll,
                EmpeePenContribnsPaid, ItemsSubjectToClass1NIC,
                EmpeePenContribnsNotPaid, StudentLoanRecovered, TaxDeductedOrRefunded,
                OnStrike, UnpaidAbsence, SMPYTD, SPPYTD, SAPYTD, ShPPYTD,
                TCP1, TCP1Typ, TCP2, TCP2Typ, TCP3, TCP3Typ, FPAR, TCR, PDB,
                FDTP, FDNTP, SerIllHlthLS, SLPtyp, C1_ANIC_Term, C1_ANIC_TY, DRI, PGL, C1ANICs, SPBP, IsRefund, PCELS, SALS, SNCPYTD)
    End Sub
    ''' <summary>
    ''' Adds one NIlettersAndValues group to the current Employment, so each call adds another
    ''' group. When all ten inputs are empty nothing is written. The letter is cut to its
    ''' upper-cased first character, so "a" and "A1" both give A.
    ''' </summary>
    Public Sub AddEmptNIRec2016(ByRef NIletter As String,
            ByRef GrossEarningsForNICsInPd As String,
            ByRef GrossEarningsForNICsYTD As String,
            ByRef AtLELYTD As String,
            ByRef LELtoPTYTD As String,
            ByRef PTtoUELYTD As String,
            ByRef TotalEmpNIC As String,
            ByRef TotalEmpNICYTD As String,
            ByRef EmpeeContribns As String,
            ByRef EmpeeContribnsYTD As String)
        Dim t As Xml.XmlNode
        If NIletter <> "" Or
                GrossEarningsForNICsInPd <> "" Or
                GrossEarningsForNICsYTD <> "" Or
                AtLELYTD <> "" Or
                LELtoPTYTD <> "" Or
                PTtoUELYTD <> "" Or
                TotalEmpNIC <> "" Or
                TotalEmpNICYTD <> "" Or
                EmpeeContribns <> "" Or
                EmpeeContribnsYTD <> "" Then
            t = GenNode(LastEmpt, "NIlettersAndValues", "")
            AddNode(t, "NIletter", UCase(Left(NIletter, 1)), False)
            AddNodeAmt2(t, "GrossEarningsForNICsInPd", GrossEarningsForNICsInPd, "A", False)
            AddNodeAmt2(t, "GrossEarningsForNICsYTD", GrossEarningsForNICsYTD, "PZ", False)
            AddNodeAmt2(t, "AtLELYTD", AtLELYTD, "PZ", True)
            AddNodeAmt2(t, "LELtoPTYTD", LELtoPTYTD, "PZ", False)
            AddNodeAmt2(t, "PTtoUELYTD", PTtoUELYTD, "PZ", False)
            AddNodeAmt2(t, "TotalEmpNICInPd", TotalEmpNIC, "A", False)
            AddNodeAmt2(t, "TotalEmpNICYTD", TotalEmpNICYTD, "A", False)
            AddNodeAmt2(t, "EmpeeContribnsInPd", EmpeeContribns, "A", False)
            AddNodeAmt2(t, "EmpeeContribnsYTD", EmpeeContribnsYTD, "A", False)
            t = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Finishes the message. The last employee is flushed to the gzip buffer, and the buffer
    ''' becomes a CompressedPart typed gzip. The FinalSubmission block is added if requested, and
    ''' the IRmark is added last so that it sees the complete document. With compression on but no
    ''' employee written, no CompressedPart is added.
    ''' </summary>
    Public Sub EndDocument2013(MaxSL As Long)
        Dim X As Xml.XmlNode
        If IsCompressed Then
            Comp_AppendText()
            If CompHasText Then
                X = GenNode(FPSNodes2013, "CompressedPart", GetCompressed())
                AddAttribute(XMLDoc, X, "Type", "gzip")
                X = Nothing
            End If
        End If
        ' Either flag alone creates FinalSubmission. BecauseSchemeCeased and ForYear are each
        ' written only when their own flag is set, while DateSchemeCeased goes through AddNode in
        ' both cases.
        If m_BecauseSchemeCeased Or m_ForYear Then
            Dim p As Xml.XmlNode
            p = GenNode(FPSNodes2013, "FinalSubmission", "")
            If m_BecauseSchemeCeased Then AddNode(p, "BecauseSchemeCeased", "yes", False)
            AddNode(p, "DateSchemeCeased", m_DateSchemeCeased, True)
            If m_ForYear Then AddNode(p, "ForYear", "yes", False)
            p = Nothing
        End If
        AddIRMark(XMLDoc, GenIRMArk, MaxSL)
    End Sub
    ''' <summary>
    ''' Gives the IRenvelope element an xmlns attribute taken from DocumentNS.
    ''' </summary>
    Protected Function CreateFPSIREnv(ByRef Obj As Xml.XmlNode) As Xml.XmlNode
        CreateFPSIREnv = GenNode(Obj, "IRenvelope", "")
        AddAttribute(XMLDoc, CreateFPSIREnv, "xmlns", DocumentNS)
    End Function
    ''' <summary>
    ''' Depends on GovTalkDetails/Keys already existing; otherwise SelectSingleNode returns Nothing
    ''' and CloneNode throws. The deep clone gives IRheader its own copy of the keys. Sender falls
    ''' back to Employer when m_SenderType is empty.
    ''' </summary>
    Protected Sub CreateFPSIRHeader(ByRef Obj As Xml.XmlNode)
        Dim f As Xml.XmlNode
        f = GenNode(Obj, "IRheader", "")
        f.AppendChild(XMLDoc.SelectSingleNode(
                    "GovTalkMessage/GovTalkDetails/Keys").CloneNode(True))
        AddNode(f, "PeriodEnd", m_PeriodEnd, True)
        GenPRCont(f, m_ContTtl, m_ContFore1, m_ContFore2, m_ContSur, m_ContTelNo)
        AddNode(f, "DefaultCurrency", "GBP", False)
        AddNode(f, "Sender", CStr(IIf(m_SenderType <> "", m_SenderType, "Employer")), False)
        f = Nothing
    End Sub
    Public Function CreateRTIRet(ByRef Obj As Xml.XmlNode) As Xml.XmlNode
        CreateRTIRet = GenNode(Obj, "RTI", "")
    End Function
    Protected Function CreateFPSRet(ByRef Obj As Xml.XmlNode) As Xml.XmlNode
        CreateFPSRet = GenNode(Obj, "FullPaymentSubmission", "")
    End Function
    ''' <summary>
    ''' Creates Starter only when some starter input is non-empty. StudentLoan and PostgradLoan are
    ''' written as yes only when StringToBool reads the flag as true, so a non-empty false flag adds
    ''' no child for it.
    ''' </summary>
    Protected Sub AddFPSEmpStart(ByRef Obj As Xml.XmlNode, ByRef StDt As String, ByRef StDec As String, ByRef SL As String, PGL As String)
        If StDt <> "" Or StDec <> "" Or SL <> "" Or PGL <> "" Then
            Dim s As Xml.XmlNode
            s = GenNode(Obj, "Starter", "")
            AddNode(s, "StartDate", StDt, True)
            AddNode(s, "StartDec", StDec, False)
            If StringToBool(SL) Then AddNode(s, "StudentLoan", "yes", False)
            If StringToBool(PGL) Then AddNode(s, "PostgradLoan", "yes", False)
            s = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The three stay flags are checked in priority order, and only the first true one is written:
    ''' if Stay183DaysOrMore applies, the other two are ignored. EEACitizen and EPM6 can be added
    ''' alongside it, reusing the Seconded node when one exists. When inputs are non-empty but no
    ''' flag reads true, Starter may be created without children.
    ''' </summary>
    Protected Sub AddSeconded2013(ByRef Obj As Xml.XmlNode,
            ByRef O6M As String,
            ByRef LT6M As String,
            ByRef IOUK As String,
            ByRef EEACC As String,
            ByRef EPM6 As String)
        Dim s As Xml.XmlNode = Nothing
        Dim o As Xml.XmlNode = Nothing
        If O6M <> "" Or LT6M <> "" Or IOUK <> "" Or EEACC <> "" Or EPM6 <> "" Then
            s = Obj.SelectSingleNode("Starter")
            If s Is Nothing Then s = GenNode(Obj, "Starter", "")
            If StringToBool(O6M) Then
                o = GenNode(s, "Seconded", "")
                AddNode(o, "Stay183DaysOrMore", "yes", False)
            ElseIf StringToBool(LT6M) Then
                o = GenNode(s, "Seconded", "")
                AddNode(o, "StayLessThan183Days", "yes", False)
            ElseIf StringToBool(IOUK) Then
                o = GenNode(s, "Seconded", "")
                AddNode(o, "InOutUK", "yes", False)
            End If
            If StringToBool(EEACC) Then
                If o Is Nothing Then o = GenNode(s, "Seconded", "")
                AddNode(o, "EEACitizen", "yes", False)
            End If
            If StringToBool(EPM6) Then
                If o Is Nothing Then o = GenNode(s, "Seconded", "")
                AddNode(o, "EPM6", "yes", False)
            End If
        End If
        s = Nothing
        o = Nothing
    End Sub
    ''' <summary>
    ''' Commas are stripped before Val, so "1,250.00" is read as 1250 and written without the comma.
    ''' An amount of zero, an empty amount, or text that Val reads as 0 writes nothing, even when
    ''' the bereaved flag is set.
    ''' </summary>
    Protected Sub AddPension(ByRef Obj As Xml.XmlNode,
            ByRef Typ As String,
            ByRef B As String,
            ByRef a As String)
        Dim s As Xml.XmlNode
        Dim P As Xml.XmlNode
        If B <> "" Or a <> "" Then
            If Val(Replace(a, ",", "")) > 0 Then
                s = Obj.SelectSingleNode("Starter")
                If s Is Nothing Then
                    s = GenNode(Obj, "Starter", "")
                End If
                P = GenNode(s, Typ, "")
                If StringToBool(B) Then AddNode(P, "Bereaved", "yes", False)
                AddNodeAmt(P, "Amount", Replace(a, ",", ""), "PZ", False)
                P = Nothing
                s = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like AddPension, except that the amount test is &gt;= 0. Zero or an empty amount still
    ''' creates the element once the flag or the amount is non-empty; only a negative amount is
    ''' skipped.
    ''' </summary>
    Protected Sub AddPensionR(ByRef Obj As Xml.XmlNode,
            ByRef Typ As String,
            ByRef B As String,
            ByRef a As String)
        Dim s As Xml.XmlNode
        Dim P As Xml.XmlNode
        If B <> "" Or a <> "" Then
            If Val(Replace(a, ",", "")) >= 0 Then
                s = Obj.SelectSingleNode("Starter")
                If s Is Nothing Then s = GenNode(Obj, "Starter", "")
                P = GenNode(s, Typ, "")
                If StringToBool(B) Then AddNode(P, "Bereaved", "yes", False)
                AddNodeAmt(P, "Amount", Replace(a, ",", ""), "PZ", False)
                s = Nothing
                P = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' PayId is passed to AddNode every time. PayIdChgd, with its indicator and old id, is added
    ''' only when StringToBool reads Chnged as true.
    ''' </summary>
    Protected Sub AddPayID(ByRef Obj As Xml.XmlNode, ByRef ID As String, ByRef Chnged As String, ByRef Old As String)
        Dim p As Xml.XmlNode
        AddNode(Obj, "PayId", ID, False)
        If StringToBool(Chnged) Then
            p = GenNode(Obj, "PayIdChgd", "")
            AddNode(p, "PayrollIdChangedIndicator", "yes", False)
            AddNode(p, "OldPayrollId", Old, False)
            p = Nothing
        End If
    End Sub
    ''' <summary>
    ''' FiguresToDate is created on every call. The two loan totals are added only when non-empty,
    ''' and the caller blanks PGLoanTD before 2020, so earlier years never get PostgradLoansTD.
    ''' </summary>
    Protected Sub AddFPSFTD2013(ByRef Obj As Xml.XmlNode,
            ByRef tp As String,
            ByRef TT As String,
            ByRef SL As String,
            ByRef EtFTDBenefitsTaxedViaPayrollYTD As String,
            ByRef EtFTDEmpeePenContribnsPaidYTD As String,
            ByRef EtFTDEmpeePenContribnsNotPaidYTD As String,
            PGLoanTD As String)
        Dim f As Xml.XmlNode
        f = GenNode(Obj, "FiguresToDate", "")
        AddNodeAmt(f, "TaxablePay", tp, "ZP", False)
        AddNodeAmt(f, "TotalTax", TT, "A", False)
        If SL <> "" Then AddNodeAmt(f, "StudentLoansTD", SL, "ZP", True)
        If PGLoanTD <> "" Then AddNodeAmt(f, "PostgradLoansTD", PGLoanTD, "ZP", True)
        AddNodeAmt(f, "BenefitsTaxedViaPayrollYTD", EtFTDBenefitsTaxedViaPayrollYTD, "ZP", False)
        AddNodeAmt(f, "EmpeePenContribnsPaidYTD", EtFTDEmpeePenContribnsPaidYTD, "ZP", False)
        AddNodeAmt(f, "EmpeePenContribnsNotPaidYTD", EtFTDEmpeePenContribnsNotPaidYTD, "ZP", False)
        f = Nothing
    End Sub

    ''' <summary>
    ''' Builds the Payment element in a fixed element order from year-filtered values. Several
    ''' optional elements are skipped simply because their string is empty.
    ''' </summary>
    Protected Sub AddFullFPSPayt(ByRef Obj As Xml.XmlNode,
            ByRef BHC As String,
            BHCIsHashed As Boolean,
            ByRef PF As String,
            ByRef PD As String,
            ByRef LR As String,
            ByRef WN As String,
            ByRef MN As String,
            ByRef PC As String,
            ByRef AE As String,
            ByRef PAL As String,
            ByRef HW As String,
            ByRef TC As String,
            ByRef SVR As String,
            ByRef BNC As String,
            ByRef tp As String,
            ByRef NTONP As String,
            ByRef DFNP As String,
            ByRef PASTD As String,
            ByRef BTVP As String,
            ByRef EPCP As String,
            ByRef ISTC1N As String,
            ByRef EPCNP As String,
            ByRef SLR As String,
            ByRef TDOR As String,
            ByRef OS As String,
            ByRef UA As String,
            ByRef SMP As String,
            ByRef SPP As String,
            ByRef SAP As String,
            ByRef ShPP As String,
            ByRef TCP1 As String,
            ByRef TCP1T As String,
            ByRef TCP2 As String,
            ByRef TCP2T As String,
            ByRef TCP3 As String,
            ByRef TCP3T As String,
            ByRef FPAR As Boolean,
            ByRef TR As String,
            ByRef PDB As Boolean,
            ByRef FDTP As String,
            ByRef FDNTP As String,
            ByRef SerIllHlthLS As Boolean,
            SLPlanTyp As String,
            C1ANNICTerm As String,
            C1ANNICTermYTD As String,
            DRIncome As String,
            PGLoan As String,
            Class1ANICsYTD As String,
            SPBPYTD As String,
            IsRefund As Boolean,
            PCELS As Boolean,
            SALS As Boolean,
            SNCPYTD As String)
        Dim P As Xml.XmlNode
        Dim q As Xml.XmlNode
        Dim SMPSP As String

        P = GenNode(Obj, "Payment", "")
        ' A value marked as already hashed is written as given. Otherwise a non-empty value is
        ' passed through SHA256Hash first, and an empty unhashed value gives no BacsHashCode.
        If BHCIsHashed Then
            AddNode(P, "BacsHashCode", BHC, False)
        ElseIf BHC <> "" Then
            AddNode(P, "BacsHashCode", HashRoutines.SHA256Hash(BHC), False)
        End If
        AddNode(P, "PayFreq", PF, False)
        AddNode(P, "PmtDate", PD, True)
        AddNode(P, "LateReason", LR, False)
        ' WeekNo takes precedence: with WN "12" and MN "3" only WeekNo 12 is written. MonthNo is
        ' used only when WN is empty.
        If WN <> "" Then
            AddNode(P, "WeekNo", WN, False)
        Else
            AddNode(P, "MonthNo", MN, False)
        End If
        AddNode(P, "PeriodsCovered", PC, False)
        If StringToBool(AE) Then AddNode(P, "AggregatedEarnings", "yes", False)
        If StringToBool(PAL) Then AddNode(P, "PmtAfterLeaving", "yes", False)
        AddNode(P, "HoursWorked", HW, False)
        AddTaxCodeElemTR(P, "TaxCode", TC, StringToBool(BNC), TR, "")
        AddNodeAmt(P, "TaxablePay", tp, "A", False)
        AddNodeAmt(P, "NonTaxOrNICPmt", NTONP, "A", False)
        AddNodeAmt(P, "DednsFromNetPay", DFNP, "A", False)
        AddNodeAmt(P, "PayAfterStatDedns", PASTD, "A", False)
        AddNodeAmt(P, "BenefitsTaxedViaPayroll", BTVP, "A", False)
        If Class1ANICsYTD <> "" Then AddNodeAmt(P, "Class1ANICsYTD", Class1ANICsYTD, "PZ", False)
        ' An empty Benefits element is created here so that AddBenefitCar can later add Car nodes
        ' at this position in the Payment. ClosePayment removes it if no car was added.
        q = GenNode(P, "Benefits", "")
        AddNodeAmt(P, "EmpeePenContribnsPaid", EPCP, "A", False)
        AddNodeAmt(P, "ItemsSubjectToClass1NIC", ISTC1N, "A", False)
        AddNodeAmt(P, "EmpeePenContribnsNotPaid", EPCNP, "A", False)
        AddSLNode(P, SLR, SLPlanTyp)
        AddPGLNode(P, PGLoan)
        AddNodeAmt(P, "TaxDeductedOrRefunded", TDOR, "A", False)
        If StringToBool(OS) Then AddNode(P, "OnStrike", "yes", False)
        If StringToBool(UA) Then AddNode(P, "UnpaidAbsence", "yes", False)

        ' The statutory payment YTD values use format code P normally and PZ when IsRefund is set.
        ' SPBPYTD and SNCPYTD use the same code, but only when they are non-empty.
        SMPSP = "P"
        If IsRefund Then SMPSP = "PZ"
        AddNodeAmt(P, "SMPYTD", SMP, SMPSP, False)
        AddNodeAmt(P, "SPPYTD", SPP, SMPSP, False)
        AddNodeAmt(P, "SAPYTD", SAP, SMPSP, False)
        AddNodeAmt(P, "ShPPYTD", ShPP, SMPSP, False)
        If SPBPYTD <> "" Then AddNodeAmt(P, "SPBPYTD", SPBPYTD, SMPSP, False)
        If SNCPYTD <> "" Then AddNodeAmt(P, "SNCPYTD", SNCPYTD, SMPSP, False)
        AddTCPNode(P, TCP1, TCP1T)
        AddTCPNode(P, TCP2, TCP2T)
        AddTCPNode(P, TCP3, TCP3T)
        AddFPNode(P, FPAR, PDB, FDTP, FDNTP, SerIllHlthLS, PCELS, SALS)
        If DRIncome <> "" Then AddNodeAmt(P, "DRincome", DRIncome, "A", False)
        P = Nothing
        q = Nothing
    End Sub

    ''' <summary>
    ''' Must follow AddEmploymentPayt and come before ClosePayment, because the Car goes under the
    ''' current Payment's Benefits. If LastEmpt, its Payment or the Benefits element is missing, the
    ''' data is dropped without error. FirstRegd and ZeroEmissionsMileage are ignored when the year
    ''' stored by AddEmployments2013 is before 2021.
    ''' </summary>
    Public Sub AddBenefitCar(ByRef Make As String,
            ByRef CO2 As String,
            ByRef Fuel As String,
            ByRef ID As String,
            ByRef Amendment As String,
            ByRef Price As String,
            ByRef AvailFrom As String,
            ByRef CashEquiv As String,
            ByRef AvailTo As String,
            ByRef FreeFuelProvided As String,
            ByRef FreeFuelCashEquiv As String,
            ByRef FreeFuelWithdrawn As String,
            Optional FirstRegd As String = "",
            Optional ZeroEmissionsMileage As String = "")
        Dim Fr As String = ""
        Dim ZM As String = ""
        If L_UseTaxYear >= 2021 Then
            Fr = FirstRegd
            ZM = ZeroEmissionsMileage
        End If
        ' If every field, including the year-gated ones, is empty, no Car element is created.
        If Make <> "" Or
                CO2 <> "" Or
                Fuel <> "" Or
                ID <> "" Or
                Amendment <> "" Or
                Price <> "" Or
                AvailFrom <> "" Or
                CashEquiv <> "" Or
                AvailTo <> "" Or
                FreeFuelProvided <> "" Or
                FreeFuelCashEquiv <> "" Or
                FreeFuelWithdrawn <> "" Or
                Fr <> "" Or ZM <> "" Then
            If LastEmpt IsNot Nothing Then
                Dim p As Xml.XmlNode
                p = LastEmpt.SelectSingleNode("Payment")
                If p IsNot Nothing Then
                    Dim b As Xml.XmlNode
                    b = p.SelectSingleNode("Benefits")
                    If b IsNot Nothing Then
                        Dim q As Xml.XmlNode
                        q = GenNode(b, "Car", "")
                        AddNode(q, "Make", Make, False)
                        If Fr <> "" Then AddNode(q, "FirstRegd", Fr, True)
                        AddNode(q, "CO2", UCase(CO2), False)
                        If ZM <> "" Then AddNode(q, "ZeroEmissionsMileage", ZeroEmissionsMileage, False)
                        AddNode(q, "Fuel", UCase(Fuel), False)
                        AddNode(q, "ID", ID, False)
                        AddYNNode(q, "Amendment", StringToBool(Amendment))
                        AddNodeAmt(q, "Price", Price, "A", False)
                        AddNode(q, "AvailFrom", AvailFrom, True)
                        AddNodeAmt(q, "CashEquiv", CashEquiv, "A", False)
                        AddNode(q, "AvailTo", AvailTo, True)
                        ' FreeFuel is created only when at least one free-fuel field is given.
                        If FreeFuelProvided <> "" Or
                                FreeFuelCashEquiv <> "" Or
                                FreeFuelWithdrawn <> "" Then
                            Dim f As Xml.XmlNode
                            f = GenNode(q, "FreeFuel", "")
                            AddNode(f, "Provided", FreeFuelProvided, True)
                            AddNodeAmt(f, "CashEquiv", FreeFuelCashEquiv, "A", False)
                            AddNode(f, "Withdrawn", FreeFuelWithdrawn, True)
                            f = Nothing
                        End If
                        q = Nothing
                    End If
                    b = Nothing
                End If
                p = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Call after all AddBenefitCar calls for the payment. It removes the Benefits element while it
    ''' still has no children, so an employee without cars gets no empty Benefits; a Benefits with
    ''' cars is left in place.
    ''' </summary>
    Public Sub ClosePayment()
        If LastEmpt IsNot Nothing Then
            Dim p As Xml.XmlNode
            p = LastEmpt.SelectSingleNode("Payment")
            If p IsNot Nothing Then
                Dim b As Xml.XmlNode
                b = p.SelectSingleNode("Benefits")
                If b IsNot Nothing Then
                    If Not b.HasChildNodes Then p.RemoveChild(b)
                End If
                b = Nothing
            End If
            p = Nothing
        End If
    End Sub
    ''' <summary>
    ''' WillAddAmtNode is asked in advance whether each amount would produce an element, so
    ''' FlexibleDrawdown is created only when it will get at least one child, flag or amount. The
    ''' flags are written in a fixed order before the two amounts.
    ''' </summary>
    Protected Sub AddFPNode(ByRef Obj As Xml.XmlNode, ByRef FPAR As Boolean, ByRef PDB As Boolean, ByRef FDTP As String, ByRef FDNTP As String, ByRef SerIllHlthLS As Boolean, PCELS As Boolean, SALS As Boolean)
        Dim w As Boolean
        Dim p As Boolean
        Dim f As Xml.XmlNode

        w = WillAddAmtNode(FDTP, "A", False)
        p = WillAddAmtNode(FDNTP, "A", False)

        If SerIllHlthLS Or FPAR Or PDB Or PCELS Or SALS Or w Or p Then
            f = GenNode(Obj, "FlexibleDrawdown", "")
            If FPAR Then
                AddNode(f, "FlexiblyAccessingPensionRights", "yes", False)
            End If
            If PDB Then
                AddNode(f, "PensionDeathBenefit", "yes", False)
            End If
            If SerIllHlthLS Then
                AddNode(f, "SeriousIllHealthLumpSum", "yes", False)
            End If
            If PCELS Then AddNode(f, "PensionCommencementExcessLumpSum", "yes", False)
            If SALS Then AddNode(f, "StandAloneLumpSum", "yes", False)
            AddNodeAmt(f, "TaxablePayment", FDTP, "A", False)
            AddNodeAmt(f, "NontaxablePayment", FDNTP, "A", False)
            f = Nothing
        End If
    End Sub
End Class
