Imports VELROLIXDataClasses.ToolsModule

''' <summary>
''' Holds one payee's earlier-year-update record as strings, with no parsing or validation. Each
''' field has a current value (m_) and a baseline (o_). Old_ returns the baseline and Touched_
''' reports whether the current value differs from it. National Insurance lines are held separately
''' as cNILtr rows in m_NILs.
''' </summary>
Public Class cEYUData

    ''' <summary>
    ''' Fields come in m_/o_ pairs. A new field needs the pair, its three properties, a blanking
    ''' line in Init and a copy line in SetOrigs. If the copy line is left out, the baseline stays
    ''' Nothing, and Touched_ then reports True for any loaded non-empty value, even before an edit.
    ''' </summary>
    Protected m_EtPaymentToANonIndividual As String
    Protected o_EtPaymentToANonIndividual As String
    Protected m_EDNINO As String
    ''' <summary>
    ''' The NINO is stored exactly as given. WizardValidation.WizValidNINO ignores spaces and letter
    ''' case when it checks a number, but this field keeps both, so the same number entered once
    ''' with spaces and once without compares unequal, and Touched_EDNINO reports an edit.
    ''' </summary>
    Protected o_EDNINO As String
    Protected m_EDTtl As String
    ''' <summary>
    ''' The title is held and change-tracked like every other field, but EmployeeName never reads
    ''' it, so setting, changing or clearing a title leaves the display name exactly as it was.
    ''' </summary>
    Protected o_EDTtl As String
    Protected m_EDFore1 As String
    ''' <summary>
    ''' The first forename. In EmployeeName it follows "Surname, " directly, and EDFore2 is appended
    ''' after a single space when both forenames hold text.
    ''' </summary>
    Protected o_EDFore1 As String
    Protected m_EDFore2 As String
    Protected o_EDFore2 As String
    Protected m_EDInitials As String
    ''' <summary>
    ''' The initials appear in EmployeeName only when EDFore1 and EDFore2 are both empty. Whenever
    ''' any forename holds text, the initials are still stored and tracked but are never shown.
    ''' </summary>
    Protected o_EDInitials As String
    Protected m_EDSur As String
    ''' <summary>
    ''' The surname is the only name field used when the non-individual flag holds. In the personal
    ''' form of EmployeeName it comes first, before the comma.
    ''' </summary>
    Protected o_EDSur As String
    Protected m_EDAddLine1 As String
    ''' <summary>
    ''' There are four fixed address lines. Nothing here joins, trims or packs them, so a blank
    ''' second line between a filled first line and a filled third line stays blank, and the later
    ''' lines do not move up.
    ''' </summary>
    Protected o_EDAddLine1 As String
    Protected m_EDAddLine2 As String
    Protected o_EDAddLine2 As String
    Protected m_EDAddLine3 As String
    Protected o_EDAddLine3 As String
    Protected m_EDAddLine4 As String
    Protected o_EDAddLine4 As String
    Protected m_EDAddUKPostcode As String
    ''' <summary>
    ''' The UK postcode and the foreign country are separate fields. Nothing here clears one when
    ''' the other is set, so both can hold values at once, and any rule between them has to be kept
    ''' by the caller.
    ''' </summary>
    Protected o_EDAddUKPostcode As String
    Protected m_EDAddForeignCountry As String
    Protected o_EDAddForeignCountry As String
    Protected m_EDBirthDate As String
    ''' <summary>
    ''' The birth date is plain text and is never parsed. The wizard's date box rewrites a valid
    ''' entry as dd/MM/yyyy, but this field accepts any layout, so "1/2/2000" against a baseline of
    ''' "01/02/2000" counts as touched even though it is the same date.
    ''' </summary>
    Protected o_EDBirthDate As String
    Protected m_EDGender As String
    ''' <summary>
    ''' Gender can hold any string. The wizard form's Gender property gives "M", "F" or "", and its
    ''' setter looks only at the first letter, but this class applies neither rule to what it
    ''' stores.
    ''' </summary>
    Protected o_EDGender As String
    Protected m_EDPassportNumber As String
    ''' <summary>
    ''' The passport number is free text here. This class puts no limit on its length or its
    ''' characters, and it keeps leading and trailing spaces as part of the value.
    ''' </summary>
    Protected o_EDPassportNumber As String
    Protected m_EtPayId As String
    ''' <summary>
    ''' EtPayId is tracked like the other identity fields. Nothing in this class uses it to tell one
    ''' record from another or to look a record up.
    ''' </summary>
    Protected o_EtPayId As String
    Protected m_EDPtnrNINO As String
    ''' <summary>
    ''' The partner fields are a second set of identity values held alongside the payee's own.
    ''' EmployeeName never reads them, and Init and SetOrigs treat them exactly like every other
    ''' scalar field.
    ''' </summary>
    Protected o_EDPtnrNINO As String
    Protected m_EDPtnrFore1 As String
    Protected o_EDPtnrFore1 As String
    Protected m_EDPtnrFore2 As String
    Protected o_EDPtnrFore2 As String
    Protected m_EDPtnrInitials As String
    Protected o_EDPtnrInitials As String
    Protected m_EDPtnrSur As String
    Protected o_EDPtnrSur As String
    Protected m_EtStrStartDate As String
    ''' <summary>
    ''' The start date and EtStrStartDec are separate strings. Setting one does not set or clear the
    ''' other, so code that needs them to agree must write both.
    ''' </summary>
    Protected o_EtStrStartDate As String
    Protected m_EtStrStartDec As String
    Protected o_EtStrStartDec As String
    Protected m_EtStrStudentLoan As String
    ''' <summary>
    ''' EtStrStudentLoan has no link in this class to the StudentLoanRecovered triple further down.
    ''' Changing one never changes the other, and each keeps its own Touched_ flag.
    ''' </summary>
    Protected o_EtStrStudentLoan As String
    Protected m_EtStrSecondedStayOver6Months As String
    ''' <summary>
    ''' Five secondment values follow, each one a separate string. Nothing makes them mutually
    ''' exclusive, so setting one leaves the other four as they were. A caller that allows only one
    ''' must clear the rest itself.
    ''' </summary>
    Protected o_EtStrSecondedStayOver6Months As String
    Protected m_EtStrSecondedStayLessThan6Months As String
    Protected o_EtStrSecondedStayLessThan6Months As String
    Protected m_EtStrSecondedInOutUK As String
    Protected o_EtStrSecondedInOutUK As String
    Protected m_EtStrSecondedEEACommCit As String
    Protected o_EtStrSecondedEEACommCit As String
    Protected m_EtStrSecondedEPM6 As String
    Protected o_EtStrSecondedEPM6 As String
    Protected m_EtStrOccPensionBereaved As String
    ''' <summary>
    ''' The bereaved value and the occupational pension amount are independent strings. A blank
    ''' amount together with a filled bereaved value, or the other way round, is accepted here
    ''' without complaint.
    ''' </summary>
    Protected o_EtStrOccPensionBereaved As String
    Protected m_EtStrOccPensionAmount As String
    Protected o_EtStrOccPensionAmount As String
    Protected m_EtLeavingDate As String
    ''' <summary>
    ''' The leaving date is text, just like the birth date, so a change of layout on its own, such
    ''' as "05/04/2020" becoming "5/4/2020", shows up as an edit.
    ''' </summary>
    Protected o_EtLeavingDate As String
    Protected m_EtPymtTaxCode As String
    ''' <summary>
    ''' The tax code and its non-cumulative basis are separate fields. Changing the code does not
    ''' reset the basis, and Touched_ reports each of the two independently.
    ''' </summary>
    Protected o_EtPymtTaxCode As String
    Protected m_EtPymtTaxCodeBasisNonCumulative As String
    Protected o_EtPymtTaxCodeBasisNonCumulative As String
    ''' <summary>
    ''' The Prev, Curr and unprefixed members of each triple are stored and change-tracked on their
    ''' own. Nothing in this class works one out from the others, so code that edits one must keep
    ''' the other two in step itself.
    ''' </summary>
    Protected m_PrevEtPymtTaxablePay As String
    ''' <summary>
    ''' Ten Prev/Curr/unprefixed triples follow, and every member has its own baseline. Take Prev
    ''' "1000.00" and an unprefixed value of "1000.00": setting Curr to "1200.00" marks only
    ''' Touched_CurrEtPymtTaxablePay, and the unprefixed value stays "1000.00" until the caller sets
    ''' it.
    ''' </summary>
    Protected o_PrevEtPymtTaxablePay As String
    Protected m_CurrEtPymtTaxablePay As String
    Protected o_CurrEtPymtTaxablePay As String
    Protected m_EtPymtTaxablePay As String
    Protected o_EtPymtTaxablePay As String
    Protected m_PrevEtPymtStudentLoanRecovered As String
    Protected o_PrevEtPymtStudentLoanRecovered As String
    Protected m_CurrEtPymtStudentLoanRecovered As String
    Protected o_CurrEtPymtStudentLoanRecovered As String
    Protected m_EtPymtStudentLoanRecovered As String
    Protected o_EtPymtStudentLoanRecovered As String
    Protected m_PrevEtPymtTaxDeductedOrRefunded As String
    ''' <summary>
    ''' Tax deducted or refunded is held as text, so any sign is simply part of the string. "-50.00"
    ''' and "50.00" are just two different values here, and nothing converts them or checks them.
    ''' </summary>
    Protected o_PrevEtPymtTaxDeductedOrRefunded As String
    Protected m_CurrEtPymtTaxDeductedOrRefunded As String
    Protected o_CurrEtPymtTaxDeductedOrRefunded As String
    Protected m_EtPymtTaxDeductedOrRefunded As String
    Protected o_EtPymtTaxDeductedOrRefunded As String
    Protected m_PrevEtPymtBenefitsTaxedViaPayroll As String
    Protected o_PrevEtPymtBenefitsTaxedViaPayroll As String
    Protected m_CurrEtPymtBenefitsTaxedViaPayroll As String
    Protected o_CurrEtPymtBenefitsTaxedViaPayroll As String
    Protected m_EtPymtBenefitsTaxedViaPayroll As String
    Protected o_EtPymtBenefitsTaxedViaPayroll As String
    Protected m_PrevEtPymtEmpeePenContribnsPaid As String
    ''' <summary>
    ''' The paid and not-paid pension contribution triples are separate. Nothing here moves an
    ''' amount from one to the other, and nothing checks that they agree with each other or with the
    ''' taxable pay.
    ''' </summary>
    Protected o_PrevEtPymtEmpeePenContribnsPaid As String
    Protected m_CurrEtPymtEmpeePenContribnsPaid As String
    Protected o_CurrEtPymtEmpeePenContribnsPaid As String
    Protected m_EtPymtEmpeePenContribnsPaid As String
    Protected o_EtPymtEmpeePenContribnsPaid As String
    Protected m_PrevEtPymtEmpeePenContribnsNotPaid As String
    Protected o_PrevEtPymtEmpeePenContribnsNotPaid As String
    Protected m_CurrEtPymtEmpeePenContribnsNotPaid As String
    Protected o_CurrEtPymtEmpeePenContribnsNotPaid As String
    Protected m_EtPymtEmpeePenContribnsNotPaid As String
    Protected o_EtPymtEmpeePenContribnsNotPaid As String
    Protected m_PrevEtPymtSMPYTD As String
    ''' <summary>
    ''' The SMP, OSPP, SAP and ASPP triples are stored the same way as the others. Init blanks all
    ''' twelve of their fields and SetOrigs copies all twelve.
    ''' </summary>
    Protected o_PrevEtPymtSMPYTD As String
    Protected m_CurrEtPymtSMPYTD As String
    Protected o_CurrEtPymtSMPYTD As String
    Protected m_EtPymtSMPYTD As String
    Protected o_EtPymtSMPYTD As String
    Protected m_PrevEtPymtOSPPYTD As String
    Protected o_PrevEtPymtOSPPYTD As String
    Protected m_CurrEtPymtOSPPYTD As String
    Protected o_CurrEtPymtOSPPYTD As String
    Protected m_EtPymtOSPPYTD As String
    Protected o_EtPymtOSPPYTD As String
    Protected m_PrevEtPymtSAPYTD As String
    Protected o_PrevEtPymtSAPYTD As String
    Protected m_CurrEtPymtSAPYTD As String
    Protected o_CurrEtPymtSAPYTD As String
    Protected m_EtPymtSAPYTD As String
    Protected o_EtPymtSAPYTD As String
    Protected m_PrevEtPymtASPPYTD As String
    Protected o_PrevEtPymtASPPYTD As String
    Protected m_CurrEtPymtASPPYTD As String
    Protected o_CurrEtPymtASPPYTD As String
    Protected m_EtPymtASPPYTD As String
    Protected o_EtPymtASPPYTD As String
    ''' <summary>
    ''' There are three fixed payment/type slots rather than a list. A fourth would need new fields,
    ''' properties, and lines in Init and SetOrigs, in the same pattern.
    ''' </summary>
    Protected m_EtPymtTrivialCommutationPayment1 As String
    ''' <summary>
    ''' Each slot pairs a payment with its type. Nothing here requires a type once a payment is
    ''' filled, and the slots are never compacted, so a filled slot 3 with empty slots 1 and 2 is
    ''' kept exactly as it is.
    ''' </summary>
    Protected o_EtPymtTrivialCommutationPayment1 As String
    Protected m_EtPymtTrivialCommutationPaymentType1 As String
    Protected o_EtPymtTrivialCommutationPaymentType1 As String
    Protected m_EtPymtTrivialCommutationPayment2 As String
    Protected o_EtPymtTrivialCommutationPayment2 As String
    Protected m_EtPymtTrivialCommutationPaymentType2 As String
    Protected o_EtPymtTrivialCommutationPaymentType2 As String
    Protected m_EtPymtTrivialCommutationPayment3 As String
    Protected o_EtPymtTrivialCommutationPayment3 As String
    Protected m_EtPymtTrivialCommutationPaymentType3 As String
    Protected o_EtPymtTrivialCommutationPaymentType3 As String
    ''' <summary>
    ''' One National Insurance line, keyed by its letter, with the same current/baseline tracking as
    ''' the outer class. Each row keeps its own baseline, which the outer SetOrigs does not reset.
    ''' </summary>
    Public Class cNILtr
        Protected m_EtNILnVNIletter As String
        ''' <summary>
        ''' The NI letter identifies a line to callers, but nothing in this class checks it. AddNIL
        ''' does not look for an existing line with the same letter, so two lines in one record can
        ''' carry the same letter.
        ''' </summary>
        Protected o_EtNILnVNIletter As String
        Protected m_PrevEtNILnVAtLEL As String
        ''' <summary>
        ''' Each earnings band below has a Prev, a Curr and an unprefixed value. They are held and
        ''' tracked separately, as with the outer payment triples, and no band is computed from
        ''' another.
        ''' </summary>
        Protected o_PrevEtNILnVAtLEL As String
        Protected m_CurrEtNILnVAtLEL As String
        Protected o_CurrEtNILnVAtLEL As String
        Protected m_EtNILnVAtLEL As String
        Protected o_EtNILnVAtLEL As String
        Protected m_PrevEtNILnVLELtoPT As String
        Protected o_PrevEtNILnVLELtoPT As String
        Protected m_CurrEtNILnVLELtoPT As String
        Protected o_CurrEtNILnVLELtoPT As String
        Protected m_EtNILnVLELtoPT As String
        Protected o_EtNILnVLELtoPT As String
        Protected m_PrevEtNILnVPTtoUAP As String
        Protected o_PrevEtNILnVPTtoUAP As String
        Protected m_CurrEtNILnVPTtoUAP As String
        Protected o_CurrEtNILnVPTtoUAP As String
        Protected m_EtNILnVPTtoUAP As String
        Protected o_EtNILnVPTtoUAP As String
        Protected m_PrevEtNILnVUAPtoUEL As String
        Protected o_PrevEtNILnVUAPtoUEL As String
        Protected m_CurrEtNILnVUAPtoUEL As String
        Protected o_CurrEtNILnVUAPtoUEL As String
        Protected m_EtNILnVUAPtoUEL As String
        Protected o_EtNILnVUAPtoUEL As String
        Protected m_PrevEtNILnVTotalEmpNIC As String
        Protected o_PrevEtNILnVTotalEmpNIC As String
        Protected m_CurrEtNILnVTotalEmpNIC As String
        Protected o_CurrEtNILnVTotalEmpNIC As String
        Protected m_EtNILnVTotalEmpNIC As String
        Protected o_EtNILnVTotalEmpNIC As String
        Protected m_PrevEtNILnVEmpeeContribns As String
        Protected o_PrevEtNILnVEmpeeContribns As String
        Protected m_CurrEtNILnVEmpeeContribns As String
        Protected o_CurrEtNILnVEmpeeContribns As String
        Protected m_EtNILnVEmpeeContribns As String
        Protected o_EtNILnVEmpeeContribns As String
        Protected m_EtNILnVNICRefund As String
        ''' <summary>
        ''' The NIC refund and the SCON value are single fields with no Prev or Curr versions. Each
        ''' therefore has one Touched_ flag rather than three.
        ''' </summary>
        Protected o_EtNILnVNICRefund As String
        Protected m_ETNILnVSCON As String
        Protected o_ETNILnVSCON As String
        Protected m_PrevEtNILnVGEForNICsYTD As String
        ''' <summary>
        ''' The GEForNICsYTD and PTtoUEL triples are the last fields of the line. Init blanks all 27
        ''' current values and SetOrigs copies all 27 into their baselines.
        ''' </summary>
        Protected o_PrevEtNILnVGEForNICsYTD As String
        Protected m_CurrEtNILnVGEForNICsYTD As String
        Protected o_CurrEtNILnVGEForNICsYTD As String
        Protected m_EtNILnVGEForNICsYTD As String
        Protected o_EtNILnVGEForNICsYTD As String
        Protected m_PrevEtNILnVPTtoUEL As String
        Protected o_PrevEtNILnVPTtoUEL As String
        Protected m_CurrEtNILnVPTtoUEL As String
        Protected o_CurrEtNILnVPTtoUEL As String
        Protected m_EtNILnVPTtoUEL As String
        Protected o_EtNILnVPTtoUEL As String

        ''' <summary>
        ''' Setters store the value as given. No trimming, case change or number formatting happens
        ''' here, so the stored text is exactly what the caller passed.
        ''' </summary>
        Public Property EtNILnVNIletter As String
            Get
                ' After New or Init the getter returns "" rather than Nothing. Callers can compare
                ' or join the value without a Nothing check, unless Nothing has since been stored
                ' through the setter.
                Return m_EtNILnVNIletter
            End Get
            Set(value As String)
                ' Changing the letter does not move, re-sort or merge the line. It keeps its index
                ' in the outer array, and the letter it had at the last SetOrigs stays readable
                ' through Old_EtNILnVNIletter.
                m_EtNILnVNIletter = value
            End Set
        End Property
        ''' <summary>
        ''' Old_ returns what the field held at the last SetOrigs, whether that call was made
        ''' directly or through Init. For a brand-new line this is "", because New runs Init.
        ''' </summary>
        Public ReadOnly Property Old_EtNILnVNIletter As String
            Get
                Return o_EtNILnVNIletter
            End Get
        End Property
        ''' <summary>
        ''' This is a string comparison, not a numeric one. A baseline of "0" edited to "0.00"
        ''' counts as touched even though the amount is the same. VB string equality treats Nothing
        ''' and "" as equal, so switching between them does not count. Letter case is compared
        ''' according to the project's Option Compare setting.
        ''' </summary>
        Public ReadOnly Property Touched_EtNILnVNIletter As Boolean
            Get
                Return Not (o_EtNILnVNIletter = m_EtNILnVNIletter)
            End Get
        End Property
        Public Property PrevEtNILnVAtLEL As String
            Get
                ' Prev, Curr and unprefixed AtLEL are three unrelated fields as far as this class
                ' is concerned. Setting CurrEtNILnVAtLEL leaves Touched_PrevEtNILnVAtLEL and
                ' Touched_EtNILnVAtLEL False.
                Return m_PrevEtNILnVAtLEL
            End Get
            Set(value As String)
                m_PrevEtNILnVAtLEL = value
            End Set
        End Property
        Public ReadOnly Property Old_PrevEtNILnVAtLEL As String
            Get
                Return o_PrevEtNILnVAtLEL
            End Get
        End Property
        Public ReadOnly Property Touched_PrevEtNILnVAtLEL As Boolean
            Get
                ' This reports a difference from the baseline, not whether an edit ever happened.
                ' If a value is changed and then set back to its original text, the flag returns
                ' to False.
                Return Not (o_PrevEtNILnVAtLEL = m_PrevEtNILnVAtLEL)
            End Get
        End Property
        Public Property CurrEtNILnVAtLEL As String
            Get
                Return m_CurrEtNILnVAtLEL
            End Get
            Set(value As String)
                m_CurrEtNILnVAtLEL = value
            End Set
        End Property
        Public ReadOnly Property Old_CurrEtNILnVAtLEL As String
            Get
                Return o_CurrEtNILnVAtLEL
            End Get
        End Property
        Public ReadOnly Property Touched_CurrEtNILnVAtLEL As Boolean
            Get
                Return Not (o_CurrEtNILnVAtLEL = m_CurrEtNILnVAtLEL)
            End Get
        End Property
        Public Property EtNILnVAtLEL As String
            Get
                ' The unprefixed value is never worked out from Prev and Curr. For example, Prev
                ' "10.00" with Curr "15.00" leaves it at whatever was last stored, which is "" on
                ' a fresh line.
                Return m_EtNILnVAtLEL
            End Get
            Set(value As String)
                m_EtNILnVAtLEL = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVAtLEL As String
            Get
                Return o_EtNILnVAtLEL
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVAtLEL As Boolean
            Get
                Return Not (o_EtNILnVAtLEL = m_EtNILnVAtLEL)
            End Get
        End Property
        Public Property PrevEtNILnVLELtoPT As String
            Get
                Return m_PrevEtNILnVLELtoPT
            End Get
            Set(value As String)
                m_PrevEtNILnVLELtoPT = value
            End Set
        End Property
        Public ReadOnly Property Old_PrevEtNILnVLELtoPT As String
            Get
                Return o_PrevEtNILnVLELtoPT
            End Get
        End Property
        Public ReadOnly Property Touched_PrevEtNILnVLELtoPT As Boolean
            Get
                Return Not (o_PrevEtNILnVLELtoPT = m_PrevEtNILnVLELtoPT)
            End Get
        End Property
        Public Property CurrEtNILnVLELtoPT As String
            Get
                Return m_CurrEtNILnVLELtoPT
            End Get
            Set(value As String)
                m_CurrEtNILnVLELtoPT = value
            End Set
        End Property
        Public ReadOnly Property Old_CurrEtNILnVLELtoPT As String
            Get
                Return o_CurrEtNILnVLELtoPT
            End Get
        End Property
        Public ReadOnly Property Touched_CurrEtNILnVLELtoPT As Boolean
            Get
                Return Not (o_CurrEtNILnVLELtoPT = m_CurrEtNILnVLELtoPT)
            End Get
        End Property
        Public Property EtNILnVLELtoPT As String
            Get
                Return m_EtNILnVLELtoPT
            End Get
            Set(value As String)
                m_EtNILnVLELtoPT = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVLELtoPT As String
            Get
                Return o_EtNILnVLELtoPT
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVLELtoPT As Boolean
            Get
                Return Not (o_EtNILnVLELtoPT = m_EtNILnVLELtoPT)
            End Get
        End Property
        Public Property PrevEtNILnVPTtoUAP As String
            Get
                Return m_PrevEtNILnVPTtoUAP
            End Get
            Set(value As String)
                m_PrevEtNILnVPTtoUAP = value
            End Set
        End Property
        Public ReadOnly Property Old_PrevEtNILnVPTtoUAP As String
            Get
                Return o_PrevEtNILnVPTtoUAP
            End Get
        End Property
        Public ReadOnly Property Touched_PrevEtNILnVPTtoUAP As Boolean
            Get
                Return Not (o_PrevEtNILnVPTtoUAP = m_PrevEtNILnVPTtoUAP)
            End Get
        End Property
        Public Property CurrEtNILnVPTtoUAP As String
            Get
                Return m_CurrEtNILnVPTtoUAP
            End Get
            Set(value As String)
                m_CurrEtNILnVPTtoUAP = value
            End Set
        End Property
        Public ReadOnly Property Old_CurrEtNILnVPTtoUAP As String
            Get
                Return o_CurrEtNILnVPTtoUAP
            End Get
        End Property
        Public ReadOnly Property Touched_CurrEtNILnVPTtoUAP As Boolean
            Get
                Return Not (o_CurrEtNILnVPTtoUAP = m_CurrEtNILnVPTtoUAP)
            End Get
        End Property
        Public Property EtNILnVPTtoUAP As String
            Get
                Return m_EtNILnVPTtoUAP
            End Get
            Set(value As String)
                m_EtNILnVPTtoUAP = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVPTtoUAP As String
            Get
                Return o_EtNILnVPTtoUAP
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVPTtoUAP As Boolean
            Get
                Return Not (o_EtNILnVPTtoUAP = m_EtNILnVPTtoUAP)
            End Get
        End Property
        Public Property PrevEtNILnVUAPtoUEL As String
            Get
                Return m_PrevEtNILnVUAPtoUEL
            End Get
            Set(value As String)
                m_PrevEtNILnVUAPtoUEL = value
            End Set
        End Property
        Public ReadOnly Property Old_PrevEtNILnVUAPtoUEL As String
            Get
                Return o_PrevEtNILnVUAPtoUEL
            End Get
        End Property
        Public ReadOnly Property Touched_PrevEtNILnVUAPtoUEL As Boolean
            Get
                Return Not (o_PrevEtNILnVUAPtoUEL = m_PrevEtNILnVUAPtoUEL)
            End Get
        End Property
        Public Property CurrEtNILnVUAPtoUEL As String
            Get
                Return m_CurrEtNILnVUAPtoUEL
            End Get
            Set(value As String)
                m_CurrEtNILnVUAPtoUEL = value
            End Set
        End Property
        Public ReadOnly Property Old_CurrEtNILnVUAPtoUEL As String
            Get
                Return o_CurrEtNILnVUAPtoUEL
            End Get
        End Property
        Public ReadOnly Property Touched_CurrEtNILnVUAPtoUEL As Boolean
            Get
                Return Not (o_CurrEtNILnVUAPtoUEL = m_CurrEtNILnVUAPtoUEL)
            End Get
        End Property
        Public Property EtNILnVUAPtoUEL As String
            Get
                Return m_EtNILnVUAPtoUEL
            End Get
            Set(value As String)
                m_EtNILnVUAPtoUEL = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVUAPtoUEL As String
            Get
                Return o_EtNILnVUAPtoUEL
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVUAPtoUEL As Boolean
            Get
                Return Not (o_EtNILnVUAPtoUEL = m_EtNILnVUAPtoUEL)
            End Get
        End Property
        Public Property PrevEtNILnVTotalEmpNIC As String
            Get
                ' The TotalEmpNIC triple is not summed from the band values. It holds only what
                ' the caller stores, so band edits do not change it, and it does not change the
                ' bands.
                Return m_PrevEtNILnVTotalEmpNIC
            End Get
            Set(value As String)
                m_PrevEtNILnVTotalEmpNIC = value
            End Set
        End Property
        Public ReadOnly Property Old_PrevEtNILnVTotalEmpNIC As String
            Get
                Return o_PrevEtNILnVTotalEmpNIC
            End Get
        End Property
        Public ReadOnly Property Touched_PrevEtNILnVTotalEmpNIC As Boolean
            Get
                Return Not (o_PrevEtNILnVTotalEmpNIC = m_PrevEtNILnVTotalEmpNIC)
            End Get
        End Property
        Public Property CurrEtNILnVTotalEmpNIC As String
            Get
                Return m_CurrEtNILnVTotalEmpNIC
            End Get
            Set(value As String)
                m_CurrEtNILnVTotalEmpNIC = value
            End Set
        End Property
        Public ReadOnly Property Old_CurrEtNILnVTotalEmpNIC As String
            Get
                Return o_CurrEtNILnVTotalEmpNIC
            End Get
        End Property
        Public ReadOnly Property Touched_CurrEtNILnVTotalEmpNIC As Boolean
            Get
                Return Not (o_CurrEtNILnVTotalEmpNIC = m_CurrEtNILnVTotalEmpNIC)
            End Get
        End Property
        Public Property EtNILnVTotalEmpNIC As String
            Get
                Return m_EtNILnVTotalEmpNIC
            End Get
            Set(value As String)
                m_EtNILnVTotalEmpNIC = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVTotalEmpNIC As String
            Get
                Return o_EtNILnVTotalEmpNIC
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVTotalEmpNIC As Boolean
            Get
                Return Not (o_EtNILnVTotalEmpNIC = m_EtNILnVTotalEmpNIC)
            End Get
        End Property
        Public Property PrevEtNILnVEmpeeContribns As String
            Get
                ' The employee contributions triple is stored independently of the band amounts
                ' and of the total. A change to any band leaves all three of these values as they
                ' were.
                Return m_PrevEtNILnVEmpeeContribns
            End Get
            Set(value As String)
                m_PrevEtNILnVEmpeeContribns = value
            End Set
        End Property
        Public ReadOnly Property Old_PrevEtNILnVEmpeeContribns As String
            Get
                Return o_PrevEtNILnVEmpeeContribns
            End Get
        End Property
        Public ReadOnly Property Touched_PrevEtNILnVEmpeeContribns As Boolean
            Get
                Return Not (o_PrevEtNILnVEmpeeContribns = m_PrevEtNILnVEmpeeContribns)
            End Get
        End Property
        Public Property CurrEtNILnVEmpeeContribns As String
            Get
                Return m_CurrEtNILnVEmpeeContribns
            End Get
            Set(value As String)
                m_CurrEtNILnVEmpeeContribns = value
            End Set
        End Property
        Public ReadOnly Property Old_CurrEtNILnVEmpeeContribns As String
            Get
                Return o_CurrEtNILnVEmpeeContribns
            End Get
        End Property
        Public ReadOnly Property Touched_CurrEtNILnVEmpeeContribns As Boolean
            Get
                Return Not (o_CurrEtNILnVEmpeeContribns = m_CurrEtNILnVEmpeeContribns)
            End Get
        End Property
        Public Property EtNILnVEmpeeContribns As String
            Get
                Return m_EtNILnVEmpeeContribns
            End Get
            Set(value As String)
                m_EtNILnVEmpeeContribns = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVEmpeeContribns As String
            Get
                Return o_EtNILnVEmpeeContribns
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVEmpeeContribns As Boolean
            Get
                Return Not (o_EtNILnVEmpeeContribns = m_EtNILnVEmpeeContribns)
            End Get
        End Property
        Public Property EtNILnVNICRefund As String
            Get
                ' The refund has a single value with no Prev or Curr version, so a caller that
                ' keeps the triples in step has nothing to match here.
                Return m_EtNILnVNICRefund
            End Get
            Set(value As String)
                m_EtNILnVNICRefund = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVNICRefund As String
            Get
                Return o_EtNILnVNICRefund
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVNICRefund As Boolean
            Get
                Return Not (o_EtNILnVNICRefund = m_EtNILnVNICRefund)
            End Get
        End Property
        ''' <summary>
        ''' The property name begins with "ET" where its neighbours use "Et". VB names are not
        ''' case-sensitive, so callers may spell it either way and still reach this member.
        ''' </summary>
        Public Property ETNILnVSCON As String
            Get
                Return m_ETNILnVSCON
            End Get
            Set(value As String)
                m_ETNILnVSCON = value
            End Set
        End Property
        Public ReadOnly Property Old_ETNILnVSCON As String
            Get
                Return o_ETNILnVSCON
            End Get
        End Property
        Public ReadOnly Property Touched_ETNILnVSCON As Boolean
            Get
                Return Not (o_ETNILnVSCON = m_ETNILnVSCON)
            End Get
        End Property
        Public Property PrevEtNILnVGEForNICsYTD As String
            Get
                ' Like the other NI triples, the three GEForNICsYTD values are separate, and each
                ' one is blanked by Init and copied by SetOrigs.
                Return m_PrevEtNILnVGEForNICsYTD
            End Get
            Set(value As String)
                m_PrevEtNILnVGEForNICsYTD = value
            End Set
        End Property
        Public ReadOnly Property Old_PrevEtNILnVGEForNICsYTD As String
            Get
                Return o_PrevEtNILnVGEForNICsYTD
            End Get
        End Property
        Public ReadOnly Property Touched_PrevEtNILnVGEForNICsYTD As Boolean
            Get
                Return Not (o_PrevEtNILnVGEForNICsYTD = m_PrevEtNILnVGEForNICsYTD)
            End Get
        End Property
        Public Property CurrEtNILnVGEForNICsYTD As String
            Get
                Return m_CurrEtNILnVGEForNICsYTD
            End Get
            Set(value As String)
                m_CurrEtNILnVGEForNICsYTD = value
            End Set
        End Property
        Public ReadOnly Property Old_CurrEtNILnVGEForNICsYTD As String
            Get
                Return o_CurrEtNILnVGEForNICsYTD
            End Get
        End Property
        Public ReadOnly Property Touched_CurrEtNILnVGEForNICsYTD As Boolean
            Get
                Return Not (o_CurrEtNILnVGEForNICsYTD = m_CurrEtNILnVGEForNICsYTD)
            End Get
        End Property
        Public Property EtNILnVGEForNICsYTD As String
            Get
                Return m_EtNILnVGEForNICsYTD
            End Get
            Set(value As String)
                m_EtNILnVGEForNICsYTD = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVGEForNICsYTD As String
            Get
                Return o_EtNILnVGEForNICsYTD
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVGEForNICsYTD As Boolean
            Get
                Return Not (o_EtNILnVGEForNICsYTD = m_EtNILnVGEForNICsYTD)
            End Get
        End Property
        Public Property PrevEtNILnVPTtoUEL As String
            Get
                ' The PTtoUEL triple follows the same store-and-track pattern. Its three fields
                ' are blanked by Init and copied by SetOrigs like the rest.
                Return m_PrevEtNILnVPTtoUEL
            End Get
            Set(value As String)
                m_PrevEtNILnVPTtoUEL = value
            End Set
        End Property
        Public ReadOnly Property Old_PrevEtNILnVPTtoUEL As String
            Get
                Return o_PrevEtNILnVPTtoUEL
            End Get
        End Property
        Public ReadOnly Property Touched_PrevEtNILnVPTtoUEL As Boolean
            Get
                Return Not (o_PrevEtNILnVPTtoUEL = m_PrevEtNILnVPTtoUEL)
            End Get
        End Property
        Public Property CurrEtNILnVPTtoUEL As String
            Get
                Return m_CurrEtNILnVPTtoUEL
            End Get
            Set(value As String)
                m_CurrEtNILnVPTtoUEL = value
            End Set
        End Property
        Public ReadOnly Property Old_CurrEtNILnVPTtoUEL As String
            Get
                Return o_CurrEtNILnVPTtoUEL
            End Get
        End Property
        Public ReadOnly Property Touched_CurrEtNILnVPTtoUEL As Boolean
            Get
                Return Not (o_CurrEtNILnVPTtoUEL = m_CurrEtNILnVPTtoUEL)
            End Get
        End Property
        Public Property EtNILnVPTtoUEL As String
            Get
                Return m_EtNILnVPTtoUEL
            End Get
            Set(value As String)
                m_EtNILnVPTtoUEL = value
            End Set
        End Property
        Public ReadOnly Property Old_EtNILnVPTtoUEL As String
            Get
                Return o_EtNILnVPTtoUEL
            End Get
        End Property
        Public ReadOnly Property Touched_EtNILnVPTtoUEL As Boolean
            Get
                Return Not (o_EtNILnVPTtoUEL = m_EtNILnVPTtoUEL)
            End Get
        End Property

        ''' <summary>
        ''' A new line starts blank, with its baseline equal to those blanks, so no Touched_
        ''' property reports True.
        ''' </summary>
        Public Sub New()
            ' Going through Init means a line made by AddNIL or ChekcNIL is identical to one that
            ' has just been reset, with all 27 fields "" and matching baselines.
            Call Init()
        End Sub
        ''' <summary>
        ''' This discards any edits and resets the baseline to blanks, so Old_ values from before
        ''' the call are lost.
        ''' </summary>
        Public Sub Init()
            ' Every one of the 27 current values on the line is blanked, and none is left out. The
            ' NI letter goes with the rest, so after Init the line no longer identifies itself.
            m_EtNILnVNIletter = ""
            m_PrevEtNILnVAtLEL = ""
            m_CurrEtNILnVAtLEL = ""
            m_EtNILnVAtLEL = ""
            m_PrevEtNILnVLELtoPT = ""
            m_CurrEtNILnVLELtoPT = ""
            m_EtNILnVLELtoPT = ""
            m_PrevEtNILnVPTtoUAP = ""
            m_CurrEtNILnVPTtoUAP = ""
            m_EtNILnVPTtoUAP = ""
            m_PrevEtNILnVUAPtoUEL = ""
            m_CurrEtNILnVUAPtoUEL = ""
            m_EtNILnVUAPtoUEL = ""
            m_PrevEtNILnVTotalEmpNIC = ""
            m_CurrEtNILnVTotalEmpNIC = ""
            m_EtNILnVTotalEmpNIC = ""
            m_PrevEtNILnVEmpeeContribns = ""
            m_CurrEtNILnVEmpeeContribns = ""
            m_EtNILnVEmpeeContribns = ""
            m_EtNILnVNICRefund = ""
            m_ETNILnVSCON = ""
            m_PrevEtNILnVGEForNICsYTD = ""
            m_CurrEtNILnVGEForNICsYTD = ""
            m_EtNILnVGEForNICsYTD = ""
            m_PrevEtNILnVPTtoUEL = ""
            m_CurrEtNILnVPTtoUEL = ""
            ' Once the last value is blank, the order of the assignments above makes no
            ' difference, because none of them reads another field.
            m_EtNILnVPTtoUEL = ""
            ' The baseline is taken after blanking, so the line reads as untouched right after
            ' Init.
            Call SetOrigs()
        End Sub
        ''' <summary>
        ''' Call this after loading stored values, so that later edits are measured against the
        ''' loaded data. Calling it again, for example after saving, makes the current values the
        ''' new baseline and clears every Touched_ flag on this line.
        ''' </summary>
        Public Sub SetOrigs()
            ' Each baseline is a reference copy of the current string. Strings are immutable, so
            ' later edits through the setters replace m_ and leave o_ unchanged.
            o_EtNILnVNIletter = m_EtNILnVNIletter
            o_PrevEtNILnVAtLEL = m_PrevEtNILnVAtLEL
            o_CurrEtNILnVAtLEL = m_CurrEtNILnVAtLEL
            o_EtNILnVAtLEL = m_EtNILnVAtLEL
            o_PrevEtNILnVLELtoPT = m_PrevEtNILnVLELtoPT
            o_CurrEtNILnVLELtoPT = m_CurrEtNILnVLELtoPT
            o_EtNILnVLELtoPT = m_EtNILnVLELtoPT
            o_PrevEtNILnVPTtoUAP = m_PrevEtNILnVPTtoUAP
            o_CurrEtNILnVPTtoUAP = m_CurrEtNILnVPTtoUAP
            o_EtNILnVPTtoUAP = m_EtNILnVPTtoUAP
            o_PrevEtNILnVUAPtoUEL = m_PrevEtNILnVUAPtoUEL
            o_CurrEtNILnVUAPtoUEL = m_CurrEtNILnVUAPtoUEL
            o_EtNILnVUAPtoUEL = m_EtNILnVUAPtoUEL
            o_PrevEtNILnVTotalEmpNIC = m_PrevEtNILnVTotalEmpNIC
            o_CurrEtNILnVTotalEmpNIC = m_CurrEtNILnVTotalEmpNIC
            o_EtNILnVTotalEmpNIC = m_EtNILnVTotalEmpNIC
            o_PrevEtNILnVEmpeeContribns = m_PrevEtNILnVEmpeeContribns
            o_CurrEtNILnVEmpeeContribns = m_CurrEtNILnVEmpeeContribns
            o_EtNILnVEmpeeContribns = m_EtNILnVEmpeeContribns
            o_EtNILnVNICRefund = m_EtNILnVNICRefund
            o_ETNILnVSCON = m_ETNILnVSCON
            o_PrevEtNILnVGEForNICsYTD = m_PrevEtNILnVGEForNICsYTD
            o_CurrEtNILnVGEForNICsYTD = m_CurrEtNILnVGEForNICsYTD
            o_EtNILnVGEForNICsYTD = m_EtNILnVGEForNICsYTD
            o_PrevEtNILnVPTtoUEL = m_PrevEtNILnVPTtoUEL
            o_CurrEtNILnVPTtoUEL = m_CurrEtNILnVPTtoUEL
            ' After the last copy every Touched_ property on this line reads False, until the next
            ' setter call stores a different string.
            o_EtNILnVPTtoUEL = m_EtNILnVPTtoUEL
        End Sub
        ''' <summary>
        ''' True when the NI letter and each amount tested below are empty. A field holding Nothing
        ''' also counts as empty, because VB string equality treats Nothing as "". A field holding
        ''' "0" is not blank.
        ''' </summary>
        Public ReadOnly Property IsBlank As Boolean
            Get
                ' And evaluates every comparison rather than stopping at the first False. The
                ' comparisons have no side effects, so the result is the same as with AndAlso.
                If m_EtNILnVNIletter = "" _
                        And m_PrevEtNILnVAtLEL = "" _
                        And m_CurrEtNILnVAtLEL = "" _
                        And m_EtNILnVAtLEL = "" _
                        And m_PrevEtNILnVLELtoPT = "" _
                        And m_CurrEtNILnVLELtoPT = "" _
                        And m_EtNILnVLELtoPT = "" _
                        And m_PrevEtNILnVPTtoUAP = "" _
                        And m_CurrEtNILnVPTtoUAP = "" _
                        And m_EtNILnVPTtoUAP = "" _
                        And m_PrevEtNILnVUAPtoUEL = "" _
                        And m_CurrEtNILnVUAPtoUEL = "" _
                        And m_EtNILnVUAPtoUEL = "" _
                        And m_PrevEtNILnVTotalEmpNIC = "" _
                        And m_CurrEtNILnVTotalEmpNIC = "" _
                        And m_EtNILnVTotalEmpNIC = "" _
                        And m_PrevEtNILnVEmpeeContribns = "" _
                        And m_CurrEtNILnVEmpeeContribns = "" _
                        And m_EtNILnVEmpeeContribns = "" _
                        And m_EtNILnVNICRefund = "" _
                        And m_ETNILnVSCON = "" _
                        And m_PrevEtNILnVGEForNICsYTD = "" _
                        And m_CurrEtNILnVGEForNICsYTD = "" _
                        And m_EtNILnVGEForNICsYTD = "" Then
                    ' For example, a line straight from AddNIL, with every field "", lands here.
                    ' So does one whose fields were all cleared back to "" after an edit, whatever
                    ' its baselines hold.
                    Return True
                Else
                    ' A single filled tested field is enough to reach this branch. A line whose
                    ' only value is EtNILnVNIletter "A", or EtNILnVNICRefund "0", is not blank.
                    Return False
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' After this runs there is at least one NI line, and no slot in m_NILs is Nothing. An array
    ''' that already has filled slots is left unchanged.
    ''' </summary>
    Public Sub ChekcNIL()
        ' ReDim Preserve on a Nothing array creates a one-element array whose only slot is
        ' Nothing. The loop below fills that slot.
        If m_NILs Is Nothing Then
            ReDim Preserve m_NILs(0)
        End If
        ' This covers every slot, not just a new one, so any Nothing slot gets an empty line.
        ' Existing line objects are kept as they are.
        For i As Integer = 0 To UBound(m_NILs)
            ' Only Nothing slots are replaced. A line that IsBlank reports as blank is still an
            ' object, so it is kept, and ChekcNIL never removes empty lines.
            If m_NILs(i) Is Nothing Then
                ' The new line comes from New, so it starts with all fields "" and matching
                ' baselines, and it does not show as touched.
                m_NILs(i) = New cNILtr
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Nothing means "no NI lines" and is also what Init sets. Code that reads the array directly
    ''' must test for Nothing before using Length or UBound.
    ''' </summary>
    Protected m_NILs As cNILtr() = Nothing
    ''' <summary>
    ''' Returns 0 for a Nothing array, so callers can loop from 0 to NILCount - 1 without a separate
    ''' Nothing check.
    ''' </summary>
    Public ReadOnly Property NILCount As Integer
        Get
            ' Init leaves m_NILs as Nothing, so straight after New or Init this returns 0 until
            ' AddNIL or ChekcNIL creates a line.
            If m_NILs Is Nothing Then Return 0
            ' The length counts every slot, blank lines included. After two AddNIL calls this
            ' returns 2 even if neither line has been filled.
            Return m_NILs.Length
        End Get
    End Property
    ''' <summary>
    ''' This is the default property, so an instance can be indexed directly, as obj(i), to get a
    ''' line.
    ''' </summary>
    Default Public ReadOnly Property NIL(i As Integer) As cNILtr
        Get
            ' A negative or too-large index returns Nothing instead of throwing, so callers must
            ' test the result. With no lines at all, every index returns Nothing.
            If i >= 0 And i < Me.NILCount Then
                ' The returned object is the stored line itself, not a copy, so setting its
                ' properties changes this record's data directly.
                Return m_NILs(i)
            Else
                ' For example, with two lines, NIL(2) and NIL(-1) both land here. Because And does
                ' not short-circuit, both bounds are compared first, but neither comparison can
                ' throw.
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' Appends an empty NI line and returns its index. With two lines (indexes 0 and 1), the array
    ''' grows to length 3 and this returns 2.
    ''' </summary>
    Public Function AddNIL() As Integer
        ' The count is read before the resize, so it equals the index of the slot about to be
        ' created. With zero lines it is 0, and the first line lands at index 0.
        Dim thisCount As Integer = Me.NILCount
        ' ReDim Preserve copies the existing references into a new array. Line objects already
        ' handed out stay valid, but each call costs a copy proportional to the current count. On
        ' a Nothing array this creates a one-slot array.
        ReDim Preserve m_NILs(thisCount)
        ' The slot filled here is the one ReDim just added. Earlier slots keep their existing line
        ' objects, including any a caller is still holding.
        m_NILs(thisCount) = New cNILtr
        ' The returned index is only valid until Init runs again, because Init drops all lines.
        Return thisCount
    End Function

    ''' <summary>
    ''' StarterTyp is a single scalar field. It gets the same blank in Init and copy in SetOrigs as
    ''' the fields declared above.
    ''' </summary>
    Protected m_StarterTyp As String
    Protected o_StarterTyp As String

    ''' <summary>
    ''' FlexiblyAccessingPensionRights is a single string. Its Touched_ property compares the same
    ''' two fields as the others, only written in the reverse order.
    ''' </summary>
    Protected m_FlexiblyAccessingPensionRights As String
    Protected o_FlexiblyAccessingPensionRights As String

    ''' <summary>
    ''' TaxRegime is free text with no fixed set of allowed values in this class. Whatever string is
    ''' stored is returned unchanged.
    ''' </summary>
    Protected m_TaxRegime As String
    Protected o_TaxRegime As String
    Protected m_PensionDeathBenefits As String
    Protected o_PensionDeathBenefits As String
    ''' <summary>
    ''' The taxable and non-taxable FD values are separate fields. Nothing here adds them together
    ''' or checks one against the other.
    ''' </summary>
    Protected m_FDTaxable As String
    Protected o_FDTaxable As String
    Protected m_FDNonTaxable As String
    Protected o_FDNonTaxable As String
    ''' <summary>
    ''' SerIllHlthLS is a single scalar, tracked like the rest and blanked by Init.
    ''' </summary>
    Protected m_SerIllHlthLS As String
    Protected o_SerIllHlthLS As String
    ''' <summary>
    ''' The DRIncome fields form another Prev/Curr/unprefixed triple. As with the payment triples,
    ''' none of the three is derived from the other two.
    ''' </summary>
    Protected m_PrevDRIncome As String
    Protected o_PrevDRIncome As String
    Protected m_CurrDRIncome As String
    Protected o_CurrDRIncome As String
    Protected m_DRIncome As String
    Protected o_DRIncome As String

    ''' <summary>
    ''' Outer-class properties follow the same pattern as the NI line. The setter stores the value
    ''' untouched, Old_ returns the baseline, and Touched_ compares the strings.
    ''' </summary>
    Public Property EtPaymentToANonIndividual As String
        Get
            ' After New or Init this returns "". The value is only turned into a flag inside
            ' EmployeeName, through Converters.SToB.
            Return m_EtPaymentToANonIndividual
        End Get
        Set(value As String)
            ' The setter stores the text as given. EmployeeName reads this field each time it is
            ' called, so a change here alters the display name at once, with no refresh step.
            m_EtPaymentToANonIndividual = value
        End Set
    End Property
    ''' <summary>
    ''' Old_ gives the flag's text as of the last SetOrigs. Comparing it with the current value
    ''' tells a caller whether the record has switched between the individual and non-individual
    ''' name forms since loading.
    ''' </summary>
    Public ReadOnly Property Old_EtPaymentToANonIndividual As String
        Get
            Return o_EtPaymentToANonIndividual
        End Get
    End Property
    ''' <summary>
    ''' Nothing and "" compare equal here, so clearing a Nothing baseline to "" does not count as an
    ''' edit. "0" and "0.00" compare unequal.
    ''' </summary>
    Public ReadOnly Property Touched_EtPaymentToANonIndividual As Boolean
        Get
            Return Not (o_EtPaymentToANonIndividual = m_EtPaymentToANonIndividual)
        End Get
    End Property
    Public Property EDNINO As String
        Get
            Return m_EDNINO
        End Get
        Set(value As String)
            ' The setter does not uppercase the value. The wizard's NINO box uppercases letters as
            ' they are typed, but a value set from code keeps its own case.
            m_EDNINO = value
        End Set
    End Property
    Public ReadOnly Property Old_EDNINO As String
        Get
            Return o_EDNINO
        End Get
    End Property
    Public ReadOnly Property Touched_EDNINO As Boolean
        Get
            Return Not (o_EDNINO = m_EDNINO)
        End Get
    End Property
    Public Property EDTtl As String
        Get
            Return m_EDTtl
        End Get
        Set(value As String)
            ' The title is stored for callers only. No member of this class builds text from it.
            m_EDTtl = value
        End Set
    End Property
    Public ReadOnly Property Old_EDTtl As String
        Get
            Return o_EDTtl
        End Get
    End Property
    Public ReadOnly Property Touched_EDTtl As Boolean
        Get
            Return Not (o_EDTtl = m_EDTtl)
        End Get
    End Property
    Public Property EDFore1 As String
        Get
            Return m_EDFore1
        End Get
        Set(value As String)
            ' The setter keeps spaces. A forename of a single space is not "", so EmployeeName
            ' treats it as present and skips the initials, which gives "Surname,  " for a surname
            ' of "Surname".
            m_EDFore1 = value
        End Set
    End Property
    Public ReadOnly Property Old_EDFore1 As String
        Get
            Return o_EDFore1
        End Get
    End Property
    Public ReadOnly Property Touched_EDFore1 As Boolean
        Get
            Return Not (o_EDFore1 = m_EDFore1)
        End Get
    End Property
    Public Property EDFore2 As String
        Get
            Return m_EDFore2
        End Get
        Set(value As String)
            ' The second forename is used in EmployeeName even when the first is empty, so storing
            ' text here alone is enough to stop the initials being shown.
            m_EDFore2 = value
        End Set
    End Property
    Public ReadOnly Property Old_EDFore2 As String
        Get
            Return o_EDFore2
        End Get
    End Property
    Public ReadOnly Property Touched_EDFore2 As Boolean
        Get
            Return Not (o_EDFore2 = m_EDFore2)
        End Get
    End Property
    Public Property EDInitials As String
        Get
            Return m_EDInitials
        End Get
        Set(value As String)
            ' The initials are stored as given. The wizard's ValidInit accepts up to five letters
            ' and spaces, but this setter takes any length.
            m_EDInitials = value
        End Set
    End Property
    Public ReadOnly Property Old_EDInitials As String
        Get
            Return o_EDInitials
        End Get
    End Property
    Public ReadOnly Property Touched_EDInitials As Boolean
        Get
            Return Not (o_EDInitials = m_EDInitials)
        End Get
    End Property
    Public Property EDSur As String
        Get
            Return m_EDSur
        End Get
        Set(value As String)
            ' The surname setter has no trimming. Trailing spaces therefore reach EmployeeName,
            ' for example "Surname , First" from a surname of "Surname ".
            m_EDSur = value
        End Set
    End Property
    Public ReadOnly Property Old_EDSur As String
        Get
            Return o_EDSur
        End Get
    End Property
    Public ReadOnly Property Touched_EDSur As Boolean
        Get
            Return Not (o_EDSur = m_EDSur)
        End Get
    End Property
    Public Property EDAddLine1 As String
        Get
            Return m_EDAddLine1
        End Get
        Set(value As String)
            m_EDAddLine1 = value
        End Set
    End Property
    Public ReadOnly Property Old_EDAddLine1 As String
        Get
            Return o_EDAddLine1
        End Get
    End Property
    Public ReadOnly Property Touched_EDAddLine1 As Boolean
        Get
            Return Not (o_EDAddLine1 = m_EDAddLine1)
        End Get
    End Property
    Public Property EDAddLine2 As String
        Get
            Return m_EDAddLine2
        End Get
        Set(value As String)
            m_EDAddLine2 = value
        End Set
    End Property
    Public ReadOnly Property Old_EDAddLine2 As String
        Get
            Return o_EDAddLine2
        End Get
    End Property
    Public ReadOnly Property Touched_EDAddLine2 As Boolean
        Get
            Return Not (o_EDAddLine2 = m_EDAddLine2)
        End Get
    End Property
    Public Property EDAddLine3 As String
        Get
            Return m_EDAddLine3
        End Get
        Set(value As String)
            m_EDAddLine3 = value
        End Set
    End Property
    Public ReadOnly Property Old_EDAddLine3 As String
        Get
            Return o_EDAddLine3
        End Get
    End Property
    Public ReadOnly Property Touched_EDAddLine3 As Boolean
        Get
            Return Not (o_EDAddLine3 = m_EDAddLine3)
        End Get
    End Property
    Public Property EDAddLine4 As String
        Get
            Return m_EDAddLine4
        End Get
        Set(value As String)
            m_EDAddLine4 = value
        End Set
    End Property
    Public ReadOnly Property Old_EDAddLine4 As String
        Get
            Return o_EDAddLine4
        End Get
    End Property
    Public ReadOnly Property Touched_EDAddLine4 As Boolean
        Get
            Return Not (o_EDAddLine4 = m_EDAddLine4)
        End Get
    End Property
    Public Property EDAddUKPostcode As String
        Get
            Return m_EDAddUKPostcode
        End Get
        Set(value As String)
            ' The postcode is stored as typed, so "AB1 2CD" and "AB12CD" are different strings to
            ' Touched_EDAddUKPostcode.
            m_EDAddUKPostcode = value
        End Set
    End Property
    Public ReadOnly Property Old_EDAddUKPostcode As String
        Get
            Return o_EDAddUKPostcode
        End Get
    End Property
    Public ReadOnly Property Touched_EDAddUKPostcode As Boolean
        Get
            Return Not (o_EDAddUKPostcode = m_EDAddUKPostcode)
        End Get
    End Property
    Public Property EDAddForeignCountry As String
        Get
            Return m_EDAddForeignCountry
        End Get
        Set(value As String)
            ' The foreign country is kept apart from the UK address fields. Setting it leaves
            ' EDAddUKPostcode as it was.
            m_EDAddForeignCountry = value
        End Set
    End Property
    Public ReadOnly Property Old_EDAddForeignCountry As String
        Get
            Return o_EDAddForeignCountry
        End Get
    End Property
    Public ReadOnly Property Touched_EDAddForeignCountry As Boolean
        Get
            Return Not (o_EDAddForeignCountry = m_EDAddForeignCountry)
        End Get
    End Property
    Public Property EDBirthDate As String
        Get
            Return m_EDBirthDate
        End Get
        Set(value As String)
            ' No date check is made here. An impossible date such as "31/02/2000" is stored as
            ' given and read back unchanged.
            m_EDBirthDate = value
        End Set
    End Property
    Public ReadOnly Property Old_EDBirthDate As String
        Get
            Return o_EDBirthDate
        End Get
    End Property
    Public ReadOnly Property Touched_EDBirthDate As Boolean
        Get
            Return Not (o_EDBirthDate = m_EDBirthDate)
        End Get
    End Property
    Public Property EDGender As String
        Get
            Return m_EDGender
        End Get
        Set(value As String)
            ' Any text is accepted, including "Male" or "". The wizard's Gender getter would give
            ' "M" for a checked male option, but that mapping is not applied here.
            m_EDGender = value
        End Set
    End Property
    Public ReadOnly Property Old_EDGender As String
        Get
            Return o_EDGender
        End Get
    End Property
    Public ReadOnly Property Touched_EDGender As Boolean
        Get
            Return Not (o_EDGender = m_EDGender)
        End Get
    End Property
    Public Property EDPassportNumber As String
        Get
            Return m_EDPassportNumber
        End Get
        Set(value As String)
            ' The passport number setter stores the value without trimming or case change.
            m_EDPassportNumber = value
        End Set
    End Property
    Public ReadOnly Property Old_EDPassportNumber As String
        Get
            Return o_EDPassportNumber
        End Get
    End Property
    Public ReadOnly Property Touched_EDPassportNumber As Boolean
        Get
            Return Not (o_EDPassportNumber = m_EDPassportNumber)
        End Get
    End Property
    Public Property EtPayId As String
        Get
            Return m_EtPayId
        End Get
        Set(value As String)
            ' EtPayId is never consulted elsewhere in this class, so changing it has no effect
            ' beyond its own Old_ and Touched_ pair.
            m_EtPayId = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPayId As String
        Get
            Return o_EtPayId
        End Get
    End Property
    Public ReadOnly Property Touched_EtPayId As Boolean
        Get
            Return Not (o_EtPayId = m_EtPayId)
        End Get
    End Property
    Public Property EDPtnrNINO As String
        Get
            Return m_EDPtnrNINO
        End Get
        Set(value As String)
            ' The partner NINO is stored as given, just like EDNINO, and the two are never
            ' compared with each other.
            m_EDPtnrNINO = value
        End Set
    End Property
    Public ReadOnly Property Old_EDPtnrNINO As String
        Get
            Return o_EDPtnrNINO
        End Get
    End Property
    Public ReadOnly Property Touched_EDPtnrNINO As Boolean
        Get
            Return Not (o_EDPtnrNINO = m_EDPtnrNINO)
        End Get
    End Property
    Public Property EDPtnrFore1 As String
        Get
            Return m_EDPtnrFore1
        End Get
        Set(value As String)
            ' The partner's forenames and surname are kept apart from the payee's. EmployeeName
            ' uses only the payee's own name fields.
            m_EDPtnrFore1 = value
        End Set
    End Property
    Public ReadOnly Property Old_EDPtnrFore1 As String
        Get
            Return o_EDPtnrFore1
        End Get
    End Property
    Public ReadOnly Property Touched_EDPtnrFore1 As Boolean
        Get
            Return Not (o_EDPtnrFore1 = m_EDPtnrFore1)
        End Get
    End Property
    Public Property EDPtnrFore2 As String
        Get
            Return m_EDPtnrFore2
        End Get
        Set(value As String)
            m_EDPtnrFore2 = value
        End Set
    End Property
    Public ReadOnly Property Old_EDPtnrFore2 As String
        Get
            Return o_EDPtnrFore2
        End Get
    End Property
    Public ReadOnly Property Touched_EDPtnrFore2 As Boolean
        Get
            Return Not (o_EDPtnrFore2 = m_EDPtnrFore2)
        End Get
    End Property
    Public Property EDPtnrInitials As String
        Get
            Return m_EDPtnrInitials
        End Get
        Set(value As String)
            m_EDPtnrInitials = value
        End Set
    End Property
    Public ReadOnly Property Old_EDPtnrInitials As String
        Get
            Return o_EDPtnrInitials
        End Get
    End Property
    Public ReadOnly Property Touched_EDPtnrInitials As Boolean
        Get
            Return Not (o_EDPtnrInitials = m_EDPtnrInitials)
        End Get
    End Property
    Public Property EDPtnrSur As String
        Get
            Return m_EDPtnrSur
        End Get
        Set(value As String)
            m_EDPtnrSur = value
        End Set
    End Property
    Public ReadOnly Property Old_EDPtnrSur As String
        Get
            Return o_EDPtnrSur
        End Get
    End Property
    Public ReadOnly Property Touched_EDPtnrSur As Boolean
        Get
            Return Not (o_EDPtnrSur = m_EDPtnrSur)
        End Get
    End Property
    Public Property EtStrStartDate As String
        Get
            Return m_EtStrStartDate
        End Get
        Set(value As String)
            ' The start date is text. Whether it falls before the leaving date is not checked
            ' here.
            m_EtStrStartDate = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrStartDate As String
        Get
            Return o_EtStrStartDate
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrStartDate As Boolean
        Get
            Return Not (o_EtStrStartDate = m_EtStrStartDate)
        End Get
    End Property
    Public Property EtStrStartDec As String
        Get
            Return m_EtStrStartDec
        End Get
        Set(value As String)
            m_EtStrStartDec = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrStartDec As String
        Get
            Return o_EtStrStartDec
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrStartDec As Boolean
        Get
            Return Not (o_EtStrStartDec = m_EtStrStartDec)
        End Get
    End Property
    Public Property EtStrStudentLoan As String
        Get
            Return m_EtStrStudentLoan
        End Get
        Set(value As String)
            ' The student loan value is stored without interpretation. Recovered amounts live in
            ' their own triple and are never set from it.
            m_EtStrStudentLoan = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrStudentLoan As String
        Get
            Return o_EtStrStudentLoan
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrStudentLoan As Boolean
        Get
            Return Not (o_EtStrStudentLoan = m_EtStrStudentLoan)
        End Get
    End Property
    Public Property EtStrSecondedStayOver6Months As String
        Get
            Return m_EtStrSecondedStayOver6Months
        End Get
        Set(value As String)
            ' Setting one secondment value does not touch the other four, so two of them can both
            ' be filled at the same time.
            m_EtStrSecondedStayOver6Months = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrSecondedStayOver6Months As String
        Get
            Return o_EtStrSecondedStayOver6Months
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrSecondedStayOver6Months As Boolean
        Get
            Return Not (o_EtStrSecondedStayOver6Months = m_EtStrSecondedStayOver6Months)
        End Get
    End Property
    Public Property EtStrSecondedStayLessThan6Months As String
        Get
            Return m_EtStrSecondedStayLessThan6Months
        End Get
        Set(value As String)
            m_EtStrSecondedStayLessThan6Months = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrSecondedStayLessThan6Months As String
        Get
            Return o_EtStrSecondedStayLessThan6Months
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrSecondedStayLessThan6Months As Boolean
        Get
            Return Not (o_EtStrSecondedStayLessThan6Months = m_EtStrSecondedStayLessThan6Months)
        End Get
    End Property
    Public Property EtStrSecondedInOutUK As String
        Get
            Return m_EtStrSecondedInOutUK
        End Get
        Set(value As String)
            m_EtStrSecondedInOutUK = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrSecondedInOutUK As String
        Get
            Return o_EtStrSecondedInOutUK
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrSecondedInOutUK As Boolean
        Get
            Return Not (o_EtStrSecondedInOutUK = m_EtStrSecondedInOutUK)
        End Get
    End Property
    Public Property EtStrSecondedEEACommCit As String
        Get
            Return m_EtStrSecondedEEACommCit
        End Get
        Set(value As String)
            m_EtStrSecondedEEACommCit = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrSecondedEEACommCit As String
        Get
            Return o_EtStrSecondedEEACommCit
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrSecondedEEACommCit As Boolean
        Get
            Return Not (o_EtStrSecondedEEACommCit = m_EtStrSecondedEEACommCit)
        End Get
    End Property
    Public Property EtStrSecondedEPM6 As String
        Get
            Return m_EtStrSecondedEPM6
        End Get
        Set(value As String)
            m_EtStrSecondedEPM6 = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrSecondedEPM6 As String
        Get
            Return o_EtStrSecondedEPM6
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrSecondedEPM6 As Boolean
        Get
            Return Not (o_EtStrSecondedEPM6 = m_EtStrSecondedEPM6)
        End Get
    End Property
    Public Property EtStrOccPensionBereaved As String
        Get
            Return m_EtStrOccPensionBereaved
        End Get
        Set(value As String)
            ' The bereaved value is stored without interpretation and is not tied to
            ' EtStrOccPensionAmount.
            m_EtStrOccPensionBereaved = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrOccPensionBereaved As String
        Get
            Return o_EtStrOccPensionBereaved
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrOccPensionBereaved As Boolean
        Get
            Return Not (o_EtStrOccPensionBereaved = m_EtStrOccPensionBereaved)
        End Get
    End Property
    Public Property EtStrOccPensionAmount As String
        Get
            Return m_EtStrOccPensionAmount
        End Get
        Set(value As String)
            ' The pension amount is text, so "1,000.00" and "1000.00" compare unequal. Amounts
            ' with thousands separators pass WizardValidation.IsNumber, but they are stored here
            ' as written.
            m_EtStrOccPensionAmount = value
        End Set
    End Property
    Public ReadOnly Property Old_EtStrOccPensionAmount As String
        Get
            Return o_EtStrOccPensionAmount
        End Get
    End Property
    Public ReadOnly Property Touched_EtStrOccPensionAmount As Boolean
        Get
            Return Not (o_EtStrOccPensionAmount = m_EtStrOccPensionAmount)
        End Get
    End Property
    Public Property EtLeavingDate As String
        Get
            Return m_EtLeavingDate
        End Get
        Set(value As String)
            ' A leaving date can be set or cleared freely. Nothing here depends on it or checks it
            ' against the start date.
            m_EtLeavingDate = value
        End Set
    End Property
    Public ReadOnly Property Old_EtLeavingDate As String
        Get
            Return o_EtLeavingDate
        End Get
    End Property
    Public ReadOnly Property Touched_EtLeavingDate As Boolean
        Get
            Return Not (o_EtLeavingDate = m_EtLeavingDate)
        End Get
    End Property
    Public Property EtPymtTaxCode As String
        Get
            Return m_EtPymtTaxCode
        End Get
        Set(value As String)
            ' The tax code is stored as given, in whatever case the caller supplies.
            m_EtPymtTaxCode = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTaxCode As String
        Get
            Return o_EtPymtTaxCode
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTaxCode As Boolean
        Get
            Return Not (o_EtPymtTaxCode = m_EtPymtTaxCode)
        End Get
    End Property
    Public Property EtPymtTaxCodeBasisNonCumulative As String
        Get
            Return m_EtPymtTaxCodeBasisNonCumulative
        End Get
        Set(value As String)
            ' The basis value is text, not a Boolean. Any conversion to a flag happens outside
            ' this class.
            m_EtPymtTaxCodeBasisNonCumulative = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTaxCodeBasisNonCumulative As String
        Get
            Return o_EtPymtTaxCodeBasisNonCumulative
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTaxCodeBasisNonCumulative As Boolean
        Get
            Return Not (o_EtPymtTaxCodeBasisNonCumulative = m_EtPymtTaxCodeBasisNonCumulative)
        End Get
    End Property
    Public Property PrevEtPymtTaxablePay As String
        Get
            Return m_PrevEtPymtTaxablePay
        End Get
        Set(value As String)
            ' Setting the previous taxable pay does not update the current or unprefixed values in
            ' the triple.
            m_PrevEtPymtTaxablePay = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtTaxablePay As String
        Get
            Return o_PrevEtPymtTaxablePay
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtTaxablePay As Boolean
        Get
            Return Not (o_PrevEtPymtTaxablePay = m_PrevEtPymtTaxablePay)
        End Get
    End Property
    Public Property CurrEtPymtTaxablePay As String
        Get
            Return m_CurrEtPymtTaxablePay
        End Get
        Set(value As String)
            ' The current taxable pay is tracked apart from Prev, so editing only this member
            ' leaves Touched_PrevEtPymtTaxablePay False.
            m_CurrEtPymtTaxablePay = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtTaxablePay As String
        Get
            Return o_CurrEtPymtTaxablePay
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtTaxablePay As Boolean
        Get
            Return Not (o_CurrEtPymtTaxablePay = m_CurrEtPymtTaxablePay)
        End Get
    End Property
    Public Property EtPymtTaxablePay As String
        Get
            Return m_EtPymtTaxablePay
        End Get
        Set(value As String)
            ' The unprefixed taxable pay keeps its last stored text whatever Prev and Curr hold.
            m_EtPymtTaxablePay = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTaxablePay As String
        Get
            Return o_EtPymtTaxablePay
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTaxablePay As Boolean
        Get
            Return Not (o_EtPymtTaxablePay = m_EtPymtTaxablePay)
        End Get
    End Property
    Public Property PrevEtPymtStudentLoanRecovered As String
        Get
            Return m_PrevEtPymtStudentLoanRecovered
        End Get
        Set(value As String)
            m_PrevEtPymtStudentLoanRecovered = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtStudentLoanRecovered As String
        Get
            Return o_PrevEtPymtStudentLoanRecovered
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtStudentLoanRecovered As Boolean
        Get
            Return Not (o_PrevEtPymtStudentLoanRecovered = m_PrevEtPymtStudentLoanRecovered)
        End Get
    End Property
    Public Property CurrEtPymtStudentLoanRecovered As String
        Get
            Return m_CurrEtPymtStudentLoanRecovered
        End Get
        Set(value As String)
            m_CurrEtPymtStudentLoanRecovered = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtStudentLoanRecovered As String
        Get
            Return o_CurrEtPymtStudentLoanRecovered
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtStudentLoanRecovered As Boolean
        Get
            Return Not (o_CurrEtPymtStudentLoanRecovered = m_CurrEtPymtStudentLoanRecovered)
        End Get
    End Property
    Public Property EtPymtStudentLoanRecovered As String
        Get
            Return m_EtPymtStudentLoanRecovered
        End Get
        Set(value As String)
            m_EtPymtStudentLoanRecovered = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtStudentLoanRecovered As String
        Get
            Return o_EtPymtStudentLoanRecovered
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtStudentLoanRecovered As Boolean
        Get
            Return Not (o_EtPymtStudentLoanRecovered = m_EtPymtStudentLoanRecovered)
        End Get
    End Property
    Public Property PrevEtPymtTaxDeductedOrRefunded As String
        Get
            Return m_PrevEtPymtTaxDeductedOrRefunded
        End Get
        Set(value As String)
            ' A negative amount is stored with its sign as text. No numeric check is made, so any
            ' string is accepted.
            m_PrevEtPymtTaxDeductedOrRefunded = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtTaxDeductedOrRefunded As String
        Get
            Return o_PrevEtPymtTaxDeductedOrRefunded
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtTaxDeductedOrRefunded As Boolean
        Get
            Return Not (o_PrevEtPymtTaxDeductedOrRefunded = m_PrevEtPymtTaxDeductedOrRefunded)
        End Get
    End Property
    Public Property CurrEtPymtTaxDeductedOrRefunded As String
        Get
            Return m_CurrEtPymtTaxDeductedOrRefunded
        End Get
        Set(value As String)
            m_CurrEtPymtTaxDeductedOrRefunded = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtTaxDeductedOrRefunded As String
        Get
            Return o_CurrEtPymtTaxDeductedOrRefunded
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtTaxDeductedOrRefunded As Boolean
        Get
            Return Not (o_CurrEtPymtTaxDeductedOrRefunded = m_CurrEtPymtTaxDeductedOrRefunded)
        End Get
    End Property
    Public Property EtPymtTaxDeductedOrRefunded As String
        Get
            Return m_EtPymtTaxDeductedOrRefunded
        End Get
        Set(value As String)
            m_EtPymtTaxDeductedOrRefunded = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTaxDeductedOrRefunded As String
        Get
            Return o_EtPymtTaxDeductedOrRefunded
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTaxDeductedOrRefunded As Boolean
        Get
            Return Not (o_EtPymtTaxDeductedOrRefunded = m_EtPymtTaxDeductedOrRefunded)
        End Get
    End Property
    Public Property PrevEtPymtBenefitsTaxedViaPayroll As String
        Get
            Return m_PrevEtPymtBenefitsTaxedViaPayroll
        End Get
        Set(value As String)
            m_PrevEtPymtBenefitsTaxedViaPayroll = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtBenefitsTaxedViaPayroll As String
        Get
            Return o_PrevEtPymtBenefitsTaxedViaPayroll
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtBenefitsTaxedViaPayroll As Boolean
        Get
            Return Not (o_PrevEtPymtBenefitsTaxedViaPayroll = m_PrevEtPymtBenefitsTaxedViaPayroll)
        End Get
    End Property
    Public Property CurrEtPymtBenefitsTaxedViaPayroll As String
        Get
            Return m_CurrEtPymtBenefitsTaxedViaPayroll
        End Get
        Set(value As String)
            m_CurrEtPymtBenefitsTaxedViaPayroll = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtBenefitsTaxedViaPayroll As String
        Get
            Return o_CurrEtPymtBenefitsTaxedViaPayroll
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtBenefitsTaxedViaPayroll As Boolean
        Get
            Return Not (o_CurrEtPymtBenefitsTaxedViaPayroll = m_CurrEtPymtBenefitsTaxedViaPayroll)
        End Get
    End Property
    Public Property EtPymtBenefitsTaxedViaPayroll As String
        Get
            Return m_EtPymtBenefitsTaxedViaPayroll
        End Get
        Set(value As String)
            m_EtPymtBenefitsTaxedViaPayroll = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtBenefitsTaxedViaPayroll As String
        Get
            Return o_EtPymtBenefitsTaxedViaPayroll
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtBenefitsTaxedViaPayroll As Boolean
        Get
            Return Not (o_EtPymtBenefitsTaxedViaPayroll = m_EtPymtBenefitsTaxedViaPayroll)
        End Get
    End Property
    Public Property PrevEtPymtEmpeePenContribnsPaid As String
        Get
            Return m_PrevEtPymtEmpeePenContribnsPaid
        End Get
        Set(value As String)
            m_PrevEtPymtEmpeePenContribnsPaid = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtEmpeePenContribnsPaid As String
        Get
            Return o_PrevEtPymtEmpeePenContribnsPaid
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtEmpeePenContribnsPaid As Boolean
        Get
            Return Not (o_PrevEtPymtEmpeePenContribnsPaid = m_PrevEtPymtEmpeePenContribnsPaid)
        End Get
    End Property
    Public Property CurrEtPymtEmpeePenContribnsPaid As String
        Get
            Return m_CurrEtPymtEmpeePenContribnsPaid
        End Get
        Set(value As String)
            m_CurrEtPymtEmpeePenContribnsPaid = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtEmpeePenContribnsPaid As String
        Get
            Return o_CurrEtPymtEmpeePenContribnsPaid
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtEmpeePenContribnsPaid As Boolean
        Get
            Return Not (o_CurrEtPymtEmpeePenContribnsPaid = m_CurrEtPymtEmpeePenContribnsPaid)
        End Get
    End Property
    Public Property EtPymtEmpeePenContribnsPaid As String
        Get
            Return m_EtPymtEmpeePenContribnsPaid
        End Get
        Set(value As String)
            m_EtPymtEmpeePenContribnsPaid = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtEmpeePenContribnsPaid As String
        Get
            Return o_EtPymtEmpeePenContribnsPaid
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtEmpeePenContribnsPaid As Boolean
        Get
            Return Not (o_EtPymtEmpeePenContribnsPaid = m_EtPymtEmpeePenContribnsPaid)
        End Get
    End Property
    Public Property PrevEtPymtEmpeePenContribnsNotPaid As String
        Get
            Return m_PrevEtPymtEmpeePenContribnsNotPaid
        End Get
        Set(value As String)
            m_PrevEtPymtEmpeePenContribnsNotPaid = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtEmpeePenContribnsNotPaid As String
        Get
            Return o_PrevEtPymtEmpeePenContribnsNotPaid
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtEmpeePenContribnsNotPaid As Boolean
        Get
            Return Not (o_PrevEtPymtEmpeePenContribnsNotPaid = m_PrevEtPymtEmpeePenContribnsNotPaid)
        End Get
    End Property
    Public Property CurrEtPymtEmpeePenContribnsNotPaid As String
        Get
            Return m_CurrEtPymtEmpeePenContribnsNotPaid
        End Get
        Set(value As String)
            m_CurrEtPymtEmpeePenContribnsNotPaid = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtEmpeePenContribnsNotPaid As String
        Get
            Return o_CurrEtPymtEmpeePenContribnsNotPaid
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtEmpeePenContribnsNotPaid As Boolean
        Get
            Return Not (o_CurrEtPymtEmpeePenContribnsNotPaid = m_CurrEtPymtEmpeePenContribnsNotPaid)
        End Get
    End Property
    Public Property EtPymtEmpeePenContribnsNotPaid As String
        Get
            Return m_EtPymtEmpeePenContribnsNotPaid
        End Get
        Set(value As String)
            m_EtPymtEmpeePenContribnsNotPaid = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtEmpeePenContribnsNotPaid As String
        Get
            Return o_EtPymtEmpeePenContribnsNotPaid
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtEmpeePenContribnsNotPaid As Boolean
        Get
            Return Not (o_EtPymtEmpeePenContribnsNotPaid = m_EtPymtEmpeePenContribnsNotPaid)
        End Get
    End Property
    Public Property PrevEtPymtSMPYTD As String
        Get
            Return m_PrevEtPymtSMPYTD
        End Get
        Set(value As String)
            ' Each SMP value is stored as text and compared as text, as with every other triple.
            m_PrevEtPymtSMPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtSMPYTD As String
        Get
            Return o_PrevEtPymtSMPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtSMPYTD As Boolean
        Get
            Return Not (o_PrevEtPymtSMPYTD = m_PrevEtPymtSMPYTD)
        End Get
    End Property
    Public Property CurrEtPymtSMPYTD As String
        Get
            Return m_CurrEtPymtSMPYTD
        End Get
        Set(value As String)
            m_CurrEtPymtSMPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtSMPYTD As String
        Get
            Return o_CurrEtPymtSMPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtSMPYTD As Boolean
        Get
            Return Not (o_CurrEtPymtSMPYTD = m_CurrEtPymtSMPYTD)
        End Get
    End Property
    Public Property EtPymtSMPYTD As String
        Get
            Return m_EtPymtSMPYTD
        End Get
        Set(value As String)
            m_EtPymtSMPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtSMPYTD As String
        Get
            Return o_EtPymtSMPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtSMPYTD As Boolean
        Get
            Return Not (o_EtPymtSMPYTD = m_EtPymtSMPYTD)
        End Get
    End Property
    Public Property PrevEtPymtOSPPYTD As String
        Get
            Return m_PrevEtPymtOSPPYTD
        End Get
        Set(value As String)
            m_PrevEtPymtOSPPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtOSPPYTD As String
        Get
            Return o_PrevEtPymtOSPPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtOSPPYTD As Boolean
        Get
            Return Not (o_PrevEtPymtOSPPYTD = m_PrevEtPymtOSPPYTD)
        End Get
    End Property
    Public Property CurrEtPymtOSPPYTD As String
        Get
            Return m_CurrEtPymtOSPPYTD
        End Get
        Set(value As String)
            m_CurrEtPymtOSPPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtOSPPYTD As String
        Get
            Return o_CurrEtPymtOSPPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtOSPPYTD As Boolean
        Get
            Return Not (o_CurrEtPymtOSPPYTD = m_CurrEtPymtOSPPYTD)
        End Get
    End Property
    Public Property EtPymtOSPPYTD As String
        Get
            Return m_EtPymtOSPPYTD
        End Get
        Set(value As String)
            m_EtPymtOSPPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtOSPPYTD As String
        Get
            Return o_EtPymtOSPPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtOSPPYTD As Boolean
        Get
            Return Not (o_EtPymtOSPPYTD = m_EtPymtOSPPYTD)
        End Get
    End Property
    Public Property PrevEtPymtSAPYTD As String
        Get
            Return m_PrevEtPymtSAPYTD
        End Get
        Set(value As String)
            m_PrevEtPymtSAPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtSAPYTD As String
        Get
            Return o_PrevEtPymtSAPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtSAPYTD As Boolean
        Get
            Return Not (o_PrevEtPymtSAPYTD = m_PrevEtPymtSAPYTD)
        End Get
    End Property
    Public Property CurrEtPymtSAPYTD As String
        Get
            Return m_CurrEtPymtSAPYTD
        End Get
        Set(value As String)
            m_CurrEtPymtSAPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtSAPYTD As String
        Get
            Return o_CurrEtPymtSAPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtSAPYTD As Boolean
        Get
            Return Not (o_CurrEtPymtSAPYTD = m_CurrEtPymtSAPYTD)
        End Get
    End Property
    Public Property EtPymtSAPYTD As String
        Get
            Return m_EtPymtSAPYTD
        End Get
        Set(value As String)
            m_EtPymtSAPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtSAPYTD As String
        Get
            Return o_EtPymtSAPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtSAPYTD As Boolean
        Get
            Return Not (o_EtPymtSAPYTD = m_EtPymtSAPYTD)
        End Get
    End Property
    Public Property PrevEtPymtASPPYTD As String
        Get
            Return m_PrevEtPymtASPPYTD
        End Get
        Set(value As String)
            m_PrevEtPymtASPPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevEtPymtASPPYTD As String
        Get
            Return o_PrevEtPymtASPPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_PrevEtPymtASPPYTD As Boolean
        Get
            Return Not (o_PrevEtPymtASPPYTD = m_PrevEtPymtASPPYTD)
        End Get
    End Property
    Public Property CurrEtPymtASPPYTD As String
        Get
            Return m_CurrEtPymtASPPYTD
        End Get
        Set(value As String)
            m_CurrEtPymtASPPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrEtPymtASPPYTD As String
        Get
            Return o_CurrEtPymtASPPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_CurrEtPymtASPPYTD As Boolean
        Get
            Return Not (o_CurrEtPymtASPPYTD = m_CurrEtPymtASPPYTD)
        End Get
    End Property
    Public Property EtPymtASPPYTD As String
        Get
            Return m_EtPymtASPPYTD
        End Get
        Set(value As String)
            m_EtPymtASPPYTD = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtASPPYTD As String
        Get
            Return o_EtPymtASPPYTD
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtASPPYTD As Boolean
        Get
            Return Not (o_EtPymtASPPYTD = m_EtPymtASPPYTD)
        End Get
    End Property
    Public Property EtPymtTrivialCommutationPayment1 As String
        Get
            Return m_EtPymtTrivialCommutationPayment1
        End Get
        Set(value As String)
            ' Each trivial commutation payment is text. "0" counts as filled for any test against
            ' "", while "" counts as empty.
            m_EtPymtTrivialCommutationPayment1 = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTrivialCommutationPayment1 As String
        Get
            Return o_EtPymtTrivialCommutationPayment1
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTrivialCommutationPayment1 As Boolean
        Get
            Return Not (o_EtPymtTrivialCommutationPayment1 = m_EtPymtTrivialCommutationPayment1)
        End Get
    End Property
    Public Property EtPymtTrivialCommutationPaymentType1 As String
        Get
            Return m_EtPymtTrivialCommutationPaymentType1
        End Get
        Set(value As String)
            ' The type of slot 1 is stored separately from its amount. Clearing the amount leaves
            ' the type in place.
            m_EtPymtTrivialCommutationPaymentType1 = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTrivialCommutationPaymentType1 As String
        Get
            Return o_EtPymtTrivialCommutationPaymentType1
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTrivialCommutationPaymentType1 As Boolean
        Get
            Return Not (o_EtPymtTrivialCommutationPaymentType1 = m_EtPymtTrivialCommutationPaymentType1)
        End Get
    End Property
    Public Property EtPymtTrivialCommutationPayment2 As String
        Get
            Return m_EtPymtTrivialCommutationPayment2
        End Get
        Set(value As String)
            m_EtPymtTrivialCommutationPayment2 = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTrivialCommutationPayment2 As String
        Get
            Return o_EtPymtTrivialCommutationPayment2
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTrivialCommutationPayment2 As Boolean
        Get
            Return Not (o_EtPymtTrivialCommutationPayment2 = m_EtPymtTrivialCommutationPayment2)
        End Get
    End Property
    Public Property EtPymtTrivialCommutationPaymentType2 As String
        Get
            Return m_EtPymtTrivialCommutationPaymentType2
        End Get
        Set(value As String)
            m_EtPymtTrivialCommutationPaymentType2 = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTrivialCommutationPaymentType2 As String
        Get
            Return o_EtPymtTrivialCommutationPaymentType2
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTrivialCommutationPaymentType2 As Boolean
        Get
            Return Not (o_EtPymtTrivialCommutationPaymentType2 = m_EtPymtTrivialCommutationPaymentType2)
        End Get
    End Property
    Public Property EtPymtTrivialCommutationPayment3 As String
        Get
            Return m_EtPymtTrivialCommutationPayment3
        End Get
        Set(value As String)
            ' Slot 3 is the last one. This class has no place for a fourth payment and type pair.
            m_EtPymtTrivialCommutationPayment3 = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTrivialCommutationPayment3 As String
        Get
            Return o_EtPymtTrivialCommutationPayment3
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTrivialCommutationPayment3 As Boolean
        Get
            Return Not (o_EtPymtTrivialCommutationPayment3 = m_EtPymtTrivialCommutationPayment3)
        End Get
    End Property
    Public Property EtPymtTrivialCommutationPaymentType3 As String
        Get
            Return m_EtPymtTrivialCommutationPaymentType3
        End Get
        Set(value As String)
            m_EtPymtTrivialCommutationPaymentType3 = value
        End Set
    End Property
    Public ReadOnly Property Old_EtPymtTrivialCommutationPaymentType3 As String
        Get
            Return o_EtPymtTrivialCommutationPaymentType3
        End Get
    End Property
    Public ReadOnly Property Touched_EtPymtTrivialCommutationPaymentType3 As Boolean
        Get
            Return Not (o_EtPymtTrivialCommutationPaymentType3 = m_EtPymtTrivialCommutationPaymentType3)
        End Get
    End Property
    Public Property StarterTyp As String
        Get
            Return m_StarterTyp
        End Get
        Set(value As String)
            ' StarterTyp is stored as given and has no tie to the start date fields.
            m_StarterTyp = value
        End Set
    End Property
    Public ReadOnly Property Old_StarterTyp As String
        Get
            Return o_StarterTyp
        End Get
    End Property
    Public ReadOnly Property Touched_StarterTyp As Boolean
        Get
            Return Not (o_StarterTyp = m_StarterTyp)
        End Get
    End Property

    Public Property FlexiblyAccessingPensionRights As String
        Get
            Return m_FlexiblyAccessingPensionRights
        End Get
        Set(value As String)
            ' The value is text. Nothing in this class converts it to a flag or checks it against
            ' the pension fields.
            m_FlexiblyAccessingPensionRights = value
        End Set
    End Property
    Public ReadOnly Property Old_FlexiblyAccessingPensionRights As String
        Get
            Return o_FlexiblyAccessingPensionRights
        End Get
    End Property
    ''' <summary>
    ''' The operands are in the reverse order from the other Touched_ properties. Equality is
    ''' symmetric, so the result is the same.
    ''' </summary>
    Public ReadOnly Property Touched_FlexiblyAccessingPensionRights As Boolean
        Get
            Return Not (Me.m_FlexiblyAccessingPensionRights = Me.o_FlexiblyAccessingPensionRights)
        End Get
    End Property

    ''' <summary>
    ''' A display name built from the current values, not the baselines, so it changes as soon as a
    ''' name field is edited. It has no stored value and no Touched_ counterpart.
    ''' </summary>
    Public ReadOnly Property EmployeeName As String
        Get
            ' When the non-individual flag converts to True, only EDSur is shown, with forenames
            ' and initials ignored. Any other value of the flag takes the personal-name path
            ' below.
            If Converters.SToB(m_EtPaymentToANonIndividual) = True Then
                ' On this path the surname is returned exactly as stored. An empty surname gives
                ' "" even when forenames are set, and a surname set to Nothing through EDSur comes
                ' back as Nothing.
                Return m_EDSur
            Else
                ' Personal names come out as "Surname, Forenames". For example, EDSur "Surname",
                ' EDFore1 "First" and EDFore2 "Second" give "Surname, First Second".
                Dim thisName As String = m_EDSur
                ' The forename part is built here. With EDFore1 "First" and an empty EDFore2, it
                ' stays "First".
                Dim first As String = m_EDFore1
                ' The second forename is used even without a first one. EDFore1 "" with EDFore2
                ' "Second" gives "Surname, Second", with no leading space.
                If m_EDFore2 <> "" Then
                    If first <> "" Then
                        ' Both forenames are present here, joined by one space: "First" and
                        ' "Second" become "First Second".
                        first = first & " " & m_EDFore2
                    Else
                        ' This branch is reached only when EDFore1 is empty, so the second
                        ' forename stands alone, with no leading space.
                        first = m_EDFore2
                    End If
                End If
                ' Initials are used only when both forenames are empty. EDInitials "FS" with blank
                ' forenames gives "Surname, FS". When any forename is present, the initials are
                ' ignored.
                If first = "" Then
                    ' If EDInitials is also empty, the forename part stays empty, and the personal
                    ' path then returns the surname alone.
                    first = m_EDInitials
                End If
                ' The comma is added only when both parts are present. Surname alone gives
                ' "Surname", forenames alone give "First Second", and all blank gives "".
                If first <> "" Then
                    If thisName <> "" Then
                        ' For example, "Surname" with "First Second" gives "Surname, First
                        ' Second", and with initials "FS" alone it gives "Surname, FS".
                        thisName = thisName & ", " & first
                    Else
                        ' This covers a blank surname, so the result is just the forename part,
                        ' such as "First Second" or "FS".
                        thisName = first
                    End If
                End If

                ' Nothing in a name field behaves as "" in the tests and joins above, so the
                ' result is never Nothing for this path.
                Return thisName
            End If
        End Get
    End Property


    Public Property TaxRegime As String
        Get
            Return m_TaxRegime
        End Get
        Set(value As String)
            ' The tax regime is stored as given. Nothing in this class depends on its value.
            m_TaxRegime = value
        End Set
    End Property
    Public ReadOnly Property Old_TaxRegime As String
        Get
            Return o_TaxRegime
        End Get
    End Property
    Public ReadOnly Property Touched_TaxRegime As Boolean
        Get
            Return Not (o_TaxRegime = m_TaxRegime)
        End Get
    End Property

    Public Property PensionDeathBenefits As String
        Get
            Return m_PensionDeathBenefits
        End Get
        Set(value As String)
            ' PensionDeathBenefits is free text, tracked by its own Old_ and Touched_ pair.
            m_PensionDeathBenefits = value
        End Set
    End Property
    Public ReadOnly Property Old_PensionDeathBenefits As String
        Get
            Return o_PensionDeathBenefits
        End Get
    End Property
    Public ReadOnly Property Touched_PensionDeathBenefits As Boolean
        Get
            Return Not (o_PensionDeathBenefits = m_PensionDeathBenefits)
        End Get
    End Property


    Public Property FDTaxable As String
        Get
            Return m_FDTaxable
        End Get
        Set(value As String)
            ' The taxable FD value is held as text and never added to FDNonTaxable.
            m_FDTaxable = value
        End Set
    End Property
    Public ReadOnly Property Old_FDTaxable As String
        Get
            Return o_FDTaxable
        End Get
    End Property
    Public ReadOnly Property Touched_FDTaxable As Boolean
        Get
            Return Not (o_FDTaxable = m_FDTaxable)
        End Get
    End Property
    Public Property FDNonTaxable As String
        Get
            Return m_FDNonTaxable
        End Get
        Set(value As String)
            ' The non-taxable FD value is independent of FDTaxable, and each reports Touched_ on
            ' its own.
            m_FDNonTaxable = value
        End Set
    End Property
    Public ReadOnly Property Old_FDNonTaxable As String
        Get
            Return o_FDNonTaxable
        End Get
    End Property
    Public ReadOnly Property Touched_FDNonTaxable As Boolean
        Get
            Return Not (o_FDNonTaxable = m_FDNonTaxable)
        End Get
    End Property

    Public Property SerIllHlthLS As String
        Get
            Return m_SerIllHlthLS
        End Get
        Set(value As String)
            ' SerIllHlthLS is stored without interpretation.
            m_SerIllHlthLS = value
        End Set
    End Property
    Public ReadOnly Property Old_SerIllHlthLS As String
        Get
            Return o_SerIllHlthLS
        End Get
    End Property
    Public ReadOnly Property Touched_SerIllHlthLS As Boolean
        Get
            Return Not (o_SerIllHlthLS = m_SerIllHlthLS)
        End Get
    End Property

    Public Property PrevDRIncome As String
        Get
            Return m_PrevDRIncome
        End Get
        Set(value As String)
            ' The previous DR income is stored independently. The current and unprefixed DR income
            ' values are not changed by this setter.
            m_PrevDRIncome = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevDRIncome As String
        Get
            Return o_PrevDRIncome
        End Get
    End Property
    ''' <summary>
    ''' The operand order is reversed here and in the next two DRIncome properties. The result is
    ''' the same as in the rest of the class.
    ''' </summary>
    Public ReadOnly Property Touched_PrevDRIncome As Boolean
        Get
            Return Not (m_PrevDRIncome = o_PrevDRIncome)
        End Get
    End Property
    Public Property CurrDRIncome As String
        Get
            Return m_CurrDRIncome
        End Get
        Set(value As String)
            m_CurrDRIncome = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrDRIncome As String
        Get
            Return o_CurrDRIncome
        End Get
    End Property
    Public ReadOnly Property Touched_CurrDRIncome As Boolean
        Get
            Return Not (m_CurrDRIncome = o_CurrDRIncome)
        End Get
    End Property
    Public Property DRIncome As String
        Get
            Return m_DRIncome
        End Get
        Set(value As String)
            ' The unprefixed DR income keeps whatever was last stored, whatever PrevDRIncome and
            ' CurrDRIncome hold.
            m_DRIncome = value
        End Set
    End Property
    Public ReadOnly Property Old_DRIncome As String
        Get
            Return o_DRIncome
        End Get
    End Property
    Public ReadOnly Property Touched_DRIncome As Boolean
        Get
            Return Not (m_DRIncome = o_DRIncome)
        End Get
    End Property

    ''' <summary>
    ''' The post-grad fields follow the same Prev/Curr/unprefixed pattern as the payment triples,
    ''' plus a separate HasPostGrad value. None of them is derived from another in this class.
    ''' </summary>
    Protected m_HasPostGrad As String
    ''' <summary>
    ''' HasPostGrad is a separate value. Setting it to "" does not clear the three PostGrad amounts,
    ''' and filling an amount does not set it.
    ''' </summary>
    Protected o_HasPostGrad As String

    Protected m_PostGrad As String
    Protected o_PostGrad As String
    Protected m_PrevPostGrad As String
    Protected o_PrevPostGrad As String
    Protected m_CurrPostGrad As String
    Protected o_CurrPostGrad As String

    Public Property HasPostGrad As String
        Get
            Return m_HasPostGrad
        End Get
        Set(value As String)
            ' The setter stores the text as given. Any meaning of values such as "Y" or "true" is
            ' decided outside this class.
            m_HasPostGrad = value
        End Set
    End Property
    Public ReadOnly Property Old_HasPostGrad As String
        Get
            Return o_HasPostGrad
        End Get
    End Property
    Public ReadOnly Property Touched_HasPostGrad As Boolean
        Get
            ' This flag tracks HasPostGrad alone. A change to any PostGrad amount shows only in
            ' that amount's own Touched_ property.
            Return Not (o_HasPostGrad = m_HasPostGrad)
        End Get
    End Property
    Public Property PrevPostGrad As String
        Get
            Return m_PrevPostGrad
        End Get
        Set(value As String)
            ' The previous PostGrad value is tracked on its own, as in the payment triples.
            m_PrevPostGrad = value
        End Set
    End Property
    Public ReadOnly Property Old_PrevPostGrad As String
        Get
            Return o_PrevPostGrad
        End Get
    End Property
    Public ReadOnly Property Touched_PrevPostGrad As Boolean
        Get
            Return Not (o_PrevPostGrad = m_PrevPostGrad)
        End Get
    End Property
    Public Property CurrPostGrad As String
        Get
            Return m_CurrPostGrad
        End Get
        Set(value As String)
            ' The current PostGrad value is not copied into PostGrad or PrevPostGrad.
            m_CurrPostGrad = value
        End Set
    End Property
    Public ReadOnly Property Old_CurrPostGrad As String
        Get
            Return o_CurrPostGrad
        End Get
    End Property
    Public ReadOnly Property Touched_CurrPostGrad As Boolean
        Get
            Return Not (o_CurrPostGrad = m_CurrPostGrad)
        End Get
    End Property
    Public Property PostGrad As String
        Get
            Return m_PostGrad
        End Get
        Set(value As String)
            ' The unprefixed PostGrad value keeps its last stored text until a caller sets it.
            m_PostGrad = value
        End Set
    End Property
    Public ReadOnly Property Old_PostGrad As String
        Get
            Return o_PostGrad
        End Get
    End Property
    Public ReadOnly Property Touched_PostGrad As Boolean
        Get
            Return Not (o_PostGrad = m_PostGrad)
        End Get
    End Property

    ''' <summary>
    ''' A new record starts with blank fields and no NI lines. Because the baseline equals those
    ''' blanks, no Touched_ property reports True.
    ''' </summary>
    Public Sub New()
        ' Because New calls Init, a fresh record has m_NILs as Nothing, so NILCount is 0 and
        ' NIL(0) returns Nothing until a line is added.
        Call Init()
    End Sub

    ''' <summary>
    ''' Discards any edits to the fields listed here, resets their baselines, and drops every NI
    ''' line. Old_ values from before the call cannot be recovered.
    ''' </summary>
    Public Sub Init()
        ' Every scalar current value is set to "" here, and this class has no other state besides
        ' the NI lines.
        m_EtPaymentToANonIndividual = ""
        m_EDNINO = ""
        m_EDTtl = ""
        m_EDFore1 = ""
        m_EDFore2 = ""
        m_EDInitials = ""
        m_EDSur = ""
        m_EDAddLine1 = ""
        m_EDAddLine2 = ""
        m_EDAddLine3 = ""
        m_EDAddLine4 = ""
        m_EDAddUKPostcode = ""
        m_EDAddForeignCountry = ""
        m_EDBirthDate = ""
        m_EDGender = ""
        m_EDPassportNumber = ""
        m_EtPayId = ""
        m_EDPtnrNINO = ""
        m_EDPtnrFore1 = ""
        m_EDPtnrFore2 = ""
        m_EDPtnrInitials = ""
        m_EDPtnrSur = ""
        m_EtStrStartDate = ""
        m_EtStrStartDec = ""
        m_EtStrStudentLoan = ""
        m_EtStrSecondedStayOver6Months = ""
        m_EtStrSecondedStayLessThan6Months = ""
        m_EtStrSecondedInOutUK = ""
        m_EtStrSecondedEEACommCit = ""
        m_EtStrSecondedEPM6 = ""
        m_EtStrOccPensionBereaved = ""
        m_EtStrOccPensionAmount = ""
        m_EtLeavingDate = ""
        m_EtPymtTaxCode = ""
        m_EtPymtTaxCodeBasisNonCumulative = ""
        m_PrevEtPymtTaxablePay = ""
        m_CurrEtPymtTaxablePay = ""
        m_EtPymtTaxablePay = ""
        m_PrevEtPymtStudentLoanRecovered = ""
        m_CurrEtPymtStudentLoanRecovered = ""
        m_EtPymtStudentLoanRecovered = ""
        m_PrevEtPymtTaxDeductedOrRefunded = ""
        m_CurrEtPymtTaxDeductedOrRefunded = ""
        m_EtPymtTaxDeductedOrRefunded = ""
        m_PrevEtPymtBenefitsTaxedViaPayroll = ""
        m_CurrEtPymtBenefitsTaxedViaPayroll = ""
        m_EtPymtBenefitsTaxedViaPayroll = ""
        m_PrevEtPymtEmpeePenContribnsPaid = ""
        m_CurrEtPymtEmpeePenContribnsPaid = ""
        m_EtPymtEmpeePenContribnsPaid = ""
        m_PrevEtPymtEmpeePenContribnsNotPaid = ""
        m_CurrEtPymtEmpeePenContribnsNotPaid = ""
        m_EtPymtEmpeePenContribnsNotPaid = ""
        m_PrevEtPymtSMPYTD = ""
        m_CurrEtPymtSMPYTD = ""
        m_EtPymtSMPYTD = ""
        m_PrevEtPymtOSPPYTD = ""
        m_CurrEtPymtOSPPYTD = ""
        m_EtPymtOSPPYTD = ""
        m_PrevEtPymtSAPYTD = ""
        m_CurrEtPymtSAPYTD = ""
        m_EtPymtSAPYTD = ""
        m_PrevEtPymtASPPYTD = ""
        m_CurrEtPymtASPPYTD = ""
        m_EtPymtASPPYTD = ""
        m_EtPymtTrivialCommutationPayment1 = ""
        m_EtPymtTrivialCommutationPaymentType1 = ""
        m_EtPymtTrivialCommutationPayment2 = ""
        m_EtPymtTrivialCommutationPaymentType2 = ""
        m_EtPymtTrivialCommutationPayment3 = ""
        m_EtPymtTrivialCommutationPaymentType3 = ""
        ' StarterTyp is blanked before the NI array is dropped. The order makes no difference,
        ' since no assignment reads another field.
        m_StarterTyp = ""
        ' Setting the array to Nothing rather than emptying it makes NILCount 0 and every NIL(i)
        ' return Nothing. AddNIL or ChekcNIL must run before any line can be read.
        m_NILs = Nothing
        ' The scalar fields declared after m_NILs are blanked the same way, so Init covers them
        ' all.
        m_FlexiblyAccessingPensionRights = ""
        m_TaxRegime = ""
        m_PensionDeathBenefits = ""
        m_FDTaxable = ""
        m_FDNonTaxable = ""
        m_SerIllHlthLS = ""
        m_PrevDRIncome = ""
        m_CurrDRIncome = ""
        m_DRIncome = ""
        m_HasPostGrad = ""
        m_PostGrad = ""
        m_PrevPostGrad = ""
        ' After this last blank, every current value is "", and the SetOrigs call below makes each
        ' baseline "" as well.
        m_CurrPostGrad = ""

        ' The baseline is taken after blanking, so a freshly initialised record reads as
        ' untouched.
        Call SetOrigs()
    End Sub
    ''' <summary>
    ''' Call this after loading stored values, so Touched_ reflects only later edits. It copies the
    ''' scalar fields only. NI lines keep their own baselines, so each line's SetOrigs must be
    ''' called as well for a full reset.
    ''' </summary>
    Public Sub SetOrigs()
        ' m_NILs is not touched here. A line added after this call starts with its own blank
        ' baseline, and existing lines keep the baselines from their own last SetOrigs.
        o_EtPaymentToANonIndividual = m_EtPaymentToANonIndividual
        o_EDNINO = m_EDNINO
        o_EDTtl = m_EDTtl
        o_EDFore1 = m_EDFore1
        o_EDFore2 = m_EDFore2
        o_EDInitials = m_EDInitials
        o_EDSur = m_EDSur
        o_EDAddLine1 = m_EDAddLine1
        o_EDAddLine2 = m_EDAddLine2
        o_EDAddLine3 = m_EDAddLine3
        o_EDAddLine4 = m_EDAddLine4
        o_EDAddUKPostcode = m_EDAddUKPostcode
        o_EDAddForeignCountry = m_EDAddForeignCountry
        o_EDBirthDate = m_EDBirthDate
        o_EDGender = m_EDGender
        o_EDPassportNumber = m_EDPassportNumber
        o_EtPayId = m_EtPayId
        o_EDPtnrNINO = m_EDPtnrNINO
        o_EDPtnrFore1 = m_EDPtnrFore1
        o_EDPtnrFore2 = m_EDPtnrFore2
        o_EDPtnrInitials = m_EDPtnrInitials
        o_EDPtnrSur = m_EDPtnrSur
        o_EtStrStartDate = m_EtStrStartDate
        o_EtStrStartDec = m_EtStrStartDec
        o_EtStrStudentLoan = m_EtStrStudentLoan
        o_EtStrSecondedStayOver6Months = m_EtStrSecondedStayOver6Months
        o_EtStrSecondedStayLessThan6Months = m_EtStrSecondedStayLessThan6Months
        o_EtStrSecondedInOutUK = m_EtStrSecondedInOutUK
        o_EtStrSecondedEEACommCit = m_EtStrSecondedEEACommCit
        o_EtStrSecondedEPM6 = m_EtStrSecondedEPM6
        o_EtStrOccPensionBereaved = m_EtStrOccPensionBereaved
        o_EtStrOccPensionAmount = m_EtStrOccPensionAmount
        o_EtLeavingDate = m_EtLeavingDate
        o_EtPymtTaxCode = m_EtPymtTaxCode
        o_EtPymtTaxCodeBasisNonCumulative = m_EtPymtTaxCodeBasisNonCumulative
        o_PrevEtPymtTaxablePay = m_PrevEtPymtTaxablePay
        o_CurrEtPymtTaxablePay = m_CurrEtPymtTaxablePay
        o_EtPymtTaxablePay = m_EtPymtTaxablePay
        o_PrevEtPymtStudentLoanRecovered = m_PrevEtPymtStudentLoanRecovered
        o_CurrEtPymtStudentLoanRecovered = m_CurrEtPymtStudentLoanRecovered
        o_EtPymtStudentLoanRecovered = m_EtPymtStudentLoanRecovered
        o_PrevEtPymtTaxDeductedOrRefunded = m_PrevEtPymtTaxDeductedOrRefunded
        o_CurrEtPymtTaxDeductedOrRefunded = m_CurrEtPymtTaxDeductedOrRefunded
        o_EtPymtTaxDeductedOrRefunded = m_EtPymtTaxDeductedOrRefunded
        o_PrevEtPymtBenefitsTaxedViaPayroll = m_PrevEtPymtBenefitsTaxedViaPayroll
        o_CurrEtPymtBenefitsTaxedViaPayroll = m_CurrEtPymtBenefitsTaxedViaPayroll
        o_EtPymtBenefitsTaxedViaPayroll = m_EtPymtBenefitsTaxedViaPayroll
        o_PrevEtPymtEmpeePenContribnsPaid = m_PrevEtPymtEmpeePenContribnsPaid
        o_CurrEtPymtEmpeePenContribnsPaid = m_CurrEtPymtEmpeePenContribnsPaid
        o_EtPymtEmpeePenContribnsPaid = m_EtPymtEmpeePenContribnsPaid
        o_PrevEtPymtEmpeePenContribnsNotPaid = m_PrevEtPymtEmpeePenContribnsNotPaid
        o_CurrEtPymtEmpeePenContribnsNotPaid = m_CurrEtPymtEmpeePenContribnsNotPaid
        o_EtPymtEmpeePenContribnsNotPaid = m_EtPymtEmpeePenContribnsNotPaid
        o_PrevEtPymtSMPYTD = m_PrevEtPymtSMPYTD
        o_CurrEtPymtSMPYTD = m_CurrEtPymtSMPYTD
        o_EtPymtSMPYTD = m_EtPymtSMPYTD
        o_PrevEtPymtOSPPYTD = m_PrevEtPymtOSPPYTD
        o_CurrEtPymtOSPPYTD = m_CurrEtPymtOSPPYTD
        o_EtPymtOSPPYTD = m_EtPymtOSPPYTD
        o_PrevEtPymtSAPYTD = m_PrevEtPymtSAPYTD
        o_CurrEtPymtSAPYTD = m_CurrEtPymtSAPYTD
        o_EtPymtSAPYTD = m_EtPymtSAPYTD
        o_PrevEtPymtASPPYTD = m_PrevEtPymtASPPYTD
        o_CurrEtPymtASPPYTD = m_CurrEtPymtASPPYTD
        o_EtPymtASPPYTD = m_EtPymtASPPYTD
        o_EtPymtTrivialCommutationPayment1 = m_EtPymtTrivialCommutationPayment1
        o_EtPymtTrivialCommutationPaymentType1 = m_EtPymtTrivialCommutationPaymentType1
        o_EtPymtTrivialCommutationPayment2 = m_EtPymtTrivialCommutationPayment2
        o_EtPymtTrivialCommutationPaymentType2 = m_EtPymtTrivialCommutationPaymentType2
        o_EtPymtTrivialCommutationPayment3 = m_EtPymtTrivialCommutationPayment3
        o_EtPymtTrivialCommutationPaymentType3 = m_EtPymtTrivialCommutationPaymentType3
        o_StarterTyp = m_StarterTyp
        ' The baselines of the later scalar fields are copied the same way, so Touched_ on those
        ' fields resets along with the rest.
        o_FlexiblyAccessingPensionRights = m_FlexiblyAccessingPensionRights
        o_TaxRegime = m_TaxRegime
        o_PensionDeathBenefits = m_PensionDeathBenefits
        o_FDTaxable = m_FDTaxable
        o_FDNonTaxable = m_FDNonTaxable
        o_SerIllHlthLS = m_SerIllHlthLS
        o_PrevDRIncome = m_PrevDRIncome
        o_CurrDRIncome = m_CurrDRIncome
        o_DRIncome = m_DRIncome
        o_HasPostGrad = m_HasPostGrad
        o_PostGrad = m_PostGrad
        o_PrevPostGrad = m_PrevPostGrad
        ' After this last copy every outer Touched_ property reads False. No member of this class
        ' combines the flags, so callers must check each one to find edits.
        o_CurrPostGrad = m_CurrPostGrad
    End Sub

End Class
