' Defines the in-memory shapes of an FPS import and a few operations on them. Each FPSRow holds
' one employee's details and an array of PDETS payment records. ValidLateReasons walks the
' selected rows and fills in missing late reasons, asking the user through a dialog.
' DeleteImportFiles removes the folder that holds split import files. Comparers order rows by PAYE
' reference, birth date and row ID, and order payment records by date with submitted ones first.
' CalcHdrYTD sums payment records into year-to-date totals for one tax year, keeping one aggregate
' entry per NI letter.
Imports VELROLIXBase
Imports VELROLIXSubmissions
Imports AlveNia
Imports VELROLIXDataClasses

Partial Public Class cFPSImport
	Inherits _IImport

	''' <summary>
	''' Returns True straight away when SetMissingLateReason is False. Otherwise it returns True
	''' only after every qualifying payment has a late reason, and False as soon as the user cancels
	''' the dialog.
	''' </summary>
	Public Function ValidLateReasons(SetMissingLateReason As Boolean, Optional prIDS As String() = Nothing) As Boolean

		If SetMissingLateReason Then
			' These two values carry an "apply to all" answer forward, so later payments in this
			' call are filled in without asking again.
			Dim LateReasonToUse As String = ""
			Dim ApplyToAll As Boolean = False
			' If Rows is Nothing, the upper bound is -1, so the loop body never runs and the
			' function returns True.
			For PL As Int32 = 0 To If(Rows Is Nothing, -1, Rows.Length - 1)
				' The prIDS filter is passed to IsSelectedPR, and rows without a payment array are
				' skipped.
				If IsSelectedPR(prIDS, Rows(PL).PRID) AndAlso Rows(PL).Payts IsNot Nothing Then
					For PT As Int32 = 0 To Rows(PL).Payts.Length - 1
						Dim LRTypeIs As String = ""
						Dim LRDateIs As String = ""
						' A payment is treated as a late leaving case only when all of these hold:
						' the leaving date passes IsBefore, neither the leaving-submitted flag nor
						' the payment-after-leaving flag converts to True through SToB, and the
						' row's NoPayt is set.
						If IsBefore(Rows(PL).Payts(PT).EtLeavingDate) AndAlso Not SToB(Rows(PL).Payts(PT).EtLeavingDateSubmitted) AndAlso Not SToB(Rows(PL).Payts(PT).EtPymtPmtAfterLeaving) AndAlso Rows(PL).NoPayt Then
							LRTypeIs = "Leaving" : LRDateIs = Rows(PL).Payts(PT).EtLeavingDate
						End If
						' The payment date is tried only when the leaving case did not apply, so a
						' payment that qualifies both ways is reported as "Leaving".
						If LRTypeIs = "" And IsBefore(Rows(PL).Payts(PT).EtPymtPmtDate) Then LRTypeIs = "Payment" : LRDateIs = Rows(PL).Payts(PT).EtPymtPmtDate
						' A payment that already has a late reason is left as it is and never
						' prompts.
						If LRDateIs <> "" AndAlso Rows(PL).Payts(PT).EtPymtLateReason = "" Then
							' ApplyToAll only covers payments reached later in this same call,
							' because it starts as False on each call.
							If ApplyToAll Then
								Rows(PL).Payts(PT).EtPymtLateReason = LateReasonToUse
							Else
								'need to prompt user for Reason
								Using LRfrm As New frmLateReason()
								' Builds the display name for the dialog. For a PTNI row it uses
								' the surname alone; otherwise it joins title, forenames and
								' surname, adding a space only between non-empty parts.
								Dim Nm As String = "" : Dim Payid As String
								With Rows(PL)
									If .PTNI Then
										Nm = .EDSur
									Else
										' Forenames are EDFore1 and EDFore2 joined by a space,
										' with EDInitials used only when both are empty. For
										' example, an empty Fore1 and a Fore2 of "B" give "B" with
										' no leading space.
										Dim Fn As String = .EDFore1 : If .EDFore2 <> "" Then Fn &= IIf(Fn <> "", " ", "") & .EDFore2
										If Fn = "" Then Fn = .EDInitials
										' With an empty title, forenames "B" and surname "C", the
										' name comes out as "B C". The IIf tests stop a space
										' being added before an empty part.
										Nm = .EDTtl : Nm &= IIf(Nm <> "" And Fn <> "", " ", "") & Fn
										Nm &= IIf(Nm <> "" And .EDSur <> "", " ", "") & .EDSur
									End If
									Payid = .Payts(PT).EtPayId
								End With
								' The dialog receives the person's name, the payment's EtPayId,
								' the late date and the type ("Leaving" or "Payment").
								LRfrm.LoadData(Nm, Payid, LRDateIs, LRTypeIs)
								LRfrm.ShowDialog()
								' Only an OK result writes the reason back into the payment
								' record.
								If LRfrm.IsOK Then
									Rows(PL).Payts(PT).EtPymtLateReason = LRfrm.LateReason
									' When the user picks "apply to all", the chosen reason is
									' stored and reused for every later payment that needs one,
									' without showing the dialog again.
									If LRfrm.AppToAll Then ApplyToAll = True : LateReasonToUse = LRfrm.LateReason
								Else
									' Reasons already set for earlier payments stay in place after
									' a cancel. The Using block still disposes the form on this
									' early return.
									Return False 'user cancelled
								End If
								End Using
							End If
						End If
					Next
				End If
			Next
			' Reached only when no dialog was cancelled.
			Return True
		Else : Return True
		End If
	End Function

	''' <summary>
	''' Runs only when the import was split into several files and the file list exists.
	''' </summary>
	Public Sub DeleteImportFiles()
		' This uses And rather than AndAlso, so both operands are evaluated.
		If FPS_SplitFile And FPS_Files IsNot Nothing Then
			Dim TempFilePath As String = ""
			' Only the first file in the list that still exists is used to find the folder; the
			' rest are not checked.
			For K = 0 To UBound(FPS_Files)
				If My.Computer.FileSystem.FileExists(FPS_Files(K)) Then TempFilePath = My.Computer.FileSystem.GetFileInfo(FPS_Files(K)).DirectoryName : Exit For
			Next
			' Deletes that folder and everything inside it, not just the listed files. If none of
			' the files exist, nothing is deleted.
			If TempFilePath <> "" Then My.Computer.FileSystem.DeleteDirectory(TempFilePath, FileIO.DeleteDirectoryOption.DeleteAllContents)
		End If
	End Sub

	''' <summary>
	''' Pairs a payroll ID with its PAYE reference and a running Count.
	''' </summary>
	Public Class PAYERefs
		Public prID As String
		Public PayrollName As String
		Public PAYERef As String
		Public Count As Int64
		''' <summary>
		''' The payroll name is fetched from the connection at construction time, using fPRID after
		''' conversion with CDecL. Count starts at 1 for the first occurrence.
		''' </summary>
		Public Sub New(Con As DataConnection, fPRID As String, fRef As String)
			prID = fPRID
			PayrollName = Con.GetPayrollName(CDecL(fPRID), Nothing)
			PAYERef = fRef
			Count = 1
		End Sub
	End Class

	''' <summary>
	''' Every car benefit field is kept as text as read.
	''' </summary>
	Public Structure CarBenefits
		Public Make As String
		Public CO2 As String
		Public Fuel As String
		Public ID As String
		Public Amendment As String
		Public Price As String
		Public AvailFrom As String
		Public CashEquiv As String
		Public AvailTo As String
		Public FreeFuelProv As String
		Public FreeFuelCashEquiv As String
		Public FreeFromWithD As String

		Public DateFirstRegistered As String
		Public ZeroEmissionsMileage As String

		''' <summary>
		''' Returns True only when all fourteen fields are empty. In VB a Nothing string compares
		''' equal to "", so a default CarBenefits value counts as blank.
		''' </summary>
		Public ReadOnly Property IsBlank As Boolean
			Get
				If Make <> "" OrElse CO2 <> "" OrElse Fuel <> "" OrElse ID <> "" OrElse Amendment <> "" OrElse Price <> "" OrElse
				AvailFrom <> "" OrElse CashEquiv <> "" OrElse AvailTo <> "" OrElse FreeFuelProv <> "" OrElse FreeFuelCashEquiv <> "" OrElse FreeFromWithD <> "" OrElse
				DateFirstRegistered <> "" OrElse ZeroEmissionsMileage <> "" Then Return False Else Return True
			End Get
		End Property

	End Structure

	''' <summary>
	''' Each NI array is declared with bound 4, so it has elements 0 through 4.
	''' </summary>
	Public Class PDETS
		Public EtOffPayrollWorker As String

		Public EtPymtLateReason As String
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
		Public EtPayIdChgdPayrollIdChangedIndicator As String
		Public EtPayIdChgdOldPayrollId As String

		Public EtIrrEmp As String
		Public EtLeavingDate As String
		Public EtLeavingDateSubmitted As String

		Public EtFTDTaxablePay As String
		Public EtFTDTotalTax As String

		Public EtFTDStudentLoansTD As String

		Public EtPymtBacsHashCode As String
		Public EtPymtBacsString As String
		Public EtPymtBacsOrigSortCode As String
		Public EtPymtBacsRecSortCode As String
		Public EtPymtBacsAmountInPence As String

		Public EtPymtPayFreq As String
		Public EtPymtPmtDate As String
		Public EtPymtWeekNo As String
		Public EtPymtMonthNo As String
		Public EtPymtPeriodsCovered As String
		Public EtPymtAggregatedEarnings As String


		Public EtPymtPmtAfterLeaving As String
		Public EtPymtHoursWorked As String
		Public EtPymtTaxCode As String
		Public EtPymtTaxCodeBasisNonCumulative As String
		Public EtPymtTaxRegime As String
		Public EtPymtTaxablePay As String
		Public EtPymtNonTaxOrNICPmt As String
		Public EtPymtDednsFromNetPay As String
		Public EtPymtPayAfterStatDedns As String
		Public EtPymtBenefitsTaxedViaPayroll As String
		Public EtPymtBenefitsSubjectToClass1NIC As String
		Public EtPymtBenefitsNotSubjectToClass1NIC As String
		Public EtPymtEmpeePenContribnsPaid As String
		Public EtPymtItemsSubjectToClass1NIC As String
		Public EtPymtEmpeePenContribnsNotPaid As String
		Public EtPymtStudentLoanRecovered As String
		Public EtPymtClass1ANICsYTD As String
		Public EtPymtStudentLoanPlanType As String
		Public EtPymtTaxDeductedOrRefunded As String
		Public EtPymtSSPYTD As String
		Public EtPymtSMPYTD As String
		Public EtPymtOSPPYTD As String
		Public EtPymtSAPYTD As String
		Public EtPymtASPPYTD As String
		Public EtPymtSPBPYTD As String
		''' <summary>
		''' These arrays are parallel: the same index refers to the same NI letter entry across all
		''' of them.
		''' </summary>
		Public EtNILnVNIletter(4) As String
		Public EtNILnVPaySubjectToNIC(4) As String
		Public EtNILnVAtLEL(4) As String
		Public EtNILnVLELtoPT(4) As String
		Public EtNILnVPTtoUAP(4) As String
		Public EtNILnVUAPtoUEL(4) As String
		Public EtNILnVPTtoUEL(4) As String
		Public EtNILnVTotalEmpNIC(4) As String
		Public EtNILnVTotalEmpNICYTD(4) As String
		Public EtNILnVEmpeeContribns(4) As String
		Public EtNILnVEmpeeContribnsYTD(4) As String
		Public ETNILnVSCON(4) As String
		Public EtNILnVGEForNICsYTD(4) As String
		Public PrevGrossEarningsForNICsYTD(4) As String
		Public PrevEmployerNICToDate(4) As String
		Public PrevEmployeeNICToDate(4) As String
		Public PrevLELYTD(4) As String
		Public PrevLELtoPTYTD(4) As String
		Public PrevPTtoUELYTD(4) As String
		Public EtNIliabDirectorsNIC As String
		Public EtNIliabTaxWkOfApptOfDirector As String
		Public EtOccPenInd As String
		Public EtStrStatePensionBereaved As String
		Public EtStrStatePensionAmount As String
		Public EtPaymentToANonIndividual As String
		Public EtFTDBenefitsTaxedViaPayrollYTD As String
		Public EtFTDEmpeePenContribnsPaidYTD As String
		Public EtFTDEmpeePenContribnsNotPaidYTD As String
		Public EtPymtOnStrike As String
		Public EtPymtUnpaidAbsence As String
		Public EtPymtTrivialCommutationPayment1 As String
		Public EtPymtTrivialCommutationPaymentType1 As String
		Public EtPymtTrivialCommutationPayment2 As String
		Public EtPymtTrivialCommutationPaymentType2 As String
		Public EtPymtTrivialCommutationPayment3 As String
		Public EtPymtTrivialCommutationPaymentType3 As String
		Public HashedBacsHashCode As String
		Public FlexiblyAccessingPensionRights As String
		Public PensionDeathBenefit As String
		Public FlexibleDrawDownTaxablePayment As String
		Public FlexibleDrawDownNonTaxablePayment As String
		Public SerIllHlthLS As String
		Public PrevPayInEmp As String
		Public PrevTaxInEmp As String
		Public PrevPayInPrevEmp As String
		Public PrevTaxInPrevEmp As String
		Public PrevPaymentDate As String
		Public PrevStudLoanRec As String
		Public CalcStudLoanDeds As String
		Public DirectEarningsAttachment As String
		Public DEARate As String
		Public GrossEarningsforDEA As String
		Public DEADeductions As String
		Public C1ANICtermination As String
		Public C1ANICterminationYTD As String
		Public DRincome As String
		''' <summary>
		''' NoCars is kept separately from the Cars array length.
		''' </summary>
		Public Cars() As CarBenefits
		Public NoCars As Int32

		Public HasPostGrad As String
		Public PostGrad As String
		Public PostGradTD As String
		Public IsRefund As Boolean
		Public WorkplacePostcode As String

		Public SNCPYTD As String

		''' <summary>
		''' Sums only indices 1 to 4, so any value in element 0 is not included. Each element is
		''' converted with CDecS before it is added.
		''' </summary>
		Public ReadOnly Property AllEtNILnVPaySubjectToNIC As Decimal
			Get
				Dim ret As Decimal = 0
				For L As Int32 = 1 To 4
					ret += CDecS(EtNILnVPaySubjectToNIC(L))
				Next
				Return ret
			End Get
		End Property

		Public PCELS As String
		Public SALS As String

		''' <summary>
		''' Adds two numeric strings while keeping blanks blank. Two empty strings give "", one
		''' empty string gives the other string unchanged, and two values are added and formatted to
		''' two decimals, so "1.5" and "2" give "3.50".
		''' </summary>
		Private Function addValStrings(S1 As String, S2 As String) As String
			Dim Ret As String = ""
			If S1 = "" And S2 <> "" Then
				Ret = S2
			ElseIf S1 <> "" And S2 = "" Then
				Ret = S1
			ElseIf S1 <> "" And S2 <> "" Then
				' Formatting happens only in the two-value case; a single value passes through
				' exactly as given.
				Ret = Format(CDecS(S1) + CDecS(S2), "0.00")
			End If
			Return Ret
		End Function
	End Class

	''' <summary>
	''' RowID is the final tie-breaker when sorting rows with FPSComp.
	''' </summary>
	Public Class FPSRow
		Public RowID As Int64
		Public PRID As String
		Public File As String
		Public PAYEREF As String
		Public PTNI As Boolean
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
		''' One entry per payment reported for this employee. ValidLateReasons reads and updates
		''' these entries in place.
		''' </summary>
		Public Payts As PDETS()
		Public NeedPD As Boolean
		''' <summary>
		''' ValidLateReasons checks NoPayt when deciding whether a payment counts as a late leaving
		''' case.
		''' </summary>
		Public NoPayt As Boolean
	End Class

	''' <summary>
	''' Sorts rows by PAYE reference, then birth date, then RowID, so rows with the same reference
	''' and birth date keep their RowID order.
	''' </summary>
	Private Class FPSComp
		Inherits Generic.Comparer(Of FPSRow)

		Public Overrides Function Compare(x As FPSRow, y As FPSRow) As Integer
			Dim C = String.Compare(x.PAYEREF, y.PAYEREF)
			If C = 0 Then
				' Equal references fall through to the birth date, and equal birth dates fall
				' through to RowID.
				C = CompareDates(x.EDBirthDate, y.EDBirthDate)
				If C = 0 Then
					If x.RowID < y.RowID Then
						C = -1
					ElseIf x.RowID = y.RowID Then
						C = 0
					Else
						C = 1
					End If
				End If
			End If
			Return C
		End Function
		''' <summary>
		''' When both strings parse as dates, they are compared by calendar value; otherwise both
		''' are compared as text. A birth date that does not parse therefore changes the comparison
		''' for that pair.
		''' </summary>
		Private Function CompareDates(D1 As String, D2 As String) As Int32
			' IsDate and CDate both use the current culture's date format.
			If IsDate(D1) And IsDate(D2) Then
				Return Date.Compare(CDate(D1), CDate(D2))
			Else : Return String.Compare(D1, D2)
			End If
		End Function
	End Class

	''' <summary>
	''' Wraps one string so that Matcher can be passed where a Predicate(Of String) is expected.
	''' </summary>
	Private Class StringFdr
		Public Str As String
		Sub New(S As String)
			Str = S
		End Sub
		''' <summary>
		''' Uses VB's = operator, under which Nothing and "" count as equal.
		''' </summary>
		Function Matcher(S As String) As Boolean
			Return S = Str
		End Function
	End Class

	''' <summary>
	''' Orders payment records by payment date. For two records on the same calendar day, a
	''' submitted one comes first, whatever the time of day.
	''' </summary>
	Public Class PRecComp
		Implements Generic.IComparer(Of PRecs)
		Public Function Compare(x As PRecs, y As PRecs) As Int32 Implements IComparer(Of PRecs).Compare
			' Only the date part is tested for equality here, but records on different days are
			' compared by their full date-time value.
			If x.PmtDate.Date = y.PmtDate.Date Then
				If x.Submitted = y.Submitted Then Return 0
				If x.Submitted Then Return -1 Else Return 1
			Else : Return Date.Compare(x.PmtDate, y.PmtDate)
			End If
		End Function
	End Class


	''' <summary>
	''' Orders NIV entries by PDt, earliest first.
	''' </summary>
	Public Class NIVComp
		Implements Generic.IComparer(Of cFPSImport.NIV)
		Public Function Compare(x As cFPSImport.NIV, y As cFPSImport.NIV) As Integer Implements IComparer(Of cFPSImport.NIV).Compare
			Return Date.Compare(x.PDt, y.PDt)
		End Function
	End Class
	Partial Public Class CalcHdrYTD
		'used for NI liab details
		Private m_ID As Int32
		''' <summary>
		''' The tax year bounds are set in the constructors and used by AddVals to filter records.
		''' The Decimal totals build up across AddVals calls until ResetVals clears them.
		''' </summary>
		Private m_TaxYearStart As Date
		Private m_TaxYearEnd As Date
		Private m_TaxablePay As Decimal
		Private m_TotalTax As Decimal
		Private m_StudentLoans As Decimal
		Private m_PostGradLoans As Decimal
		Private m_BenefitsTaxedViaPayroll As Decimal
		Private m_EmpeePenContribnsPaid As Decimal
		Private m_EmpeePenContribnsNotPaid As Decimal
		Private m_Class1ANNICsYTD As Decimal
		Private m_SSPYTD As Decimal
		Private m_SMPYTD As Decimal
		Private m_OSPPYTD As Decimal
		Private m_SAPYTD As Decimal
		Private m_ASPPYTD As Decimal
		Private m_SPBPYTD As Decimal
		Private m_SNCPYTD As Decimal
		''' <summary>
		''' Holds one entry per NI letter. Only the first m_NILnVC entries are used, and the array
		''' grows by one each time a new letter appears.
		''' </summary>
		Private m_NILandVals() As LnV
		Private m_NILnVC As Int32
		Private m_NIV() As NIV
		Private m_NIVC As Int32 = 0

		Public Property ID As Int32
			Get
				Return m_ID
			End Get
			Set(value As Int32)
				m_ID = value
			End Set
		End Property
		Public Property TaxYearStart As Date
			Get
				Return m_TaxYearStart
			End Get
			Set(value As Date)
				m_TaxYearStart = value
			End Set
		End Property
		Public Property TaxYearEnd As Date
			Get
				Return m_TaxYearEnd
			End Get
			Set(value As Date)
				m_TaxYearEnd = value
			End Set
		End Property
		Public Property TaxablePay As Decimal
			Get
				Return m_TaxablePay
			End Get
			Set(value As Decimal)
				m_TaxablePay = value
			End Set
		End Property
		Public Property TotalTax As Decimal
			Get
				Return m_TotalTax
			End Get
			Set(value As Decimal)
				m_TotalTax = value
			End Set
		End Property
		Public Property StudentLoans As Decimal
			Get
				Return m_StudentLoans
			End Get
			Set(value As Decimal)
				m_StudentLoans = value
			End Set
		End Property
		Public Property PostGradLoans As Decimal
			Get
				Return m_PostGradLoans
			End Get
			Set(value As Decimal)
				m_PostGradLoans = value
			End Set
		End Property
		Public Property BenefitsTaxedViaPayroll As Decimal
			Get
				Return m_BenefitsTaxedViaPayroll
			End Get
			Set(value As Decimal)
				m_BenefitsTaxedViaPayroll = value
			End Set
		End Property
		Public Property EmpeePenContribnsPaid As Decimal
			Get
				Return m_EmpeePenContribnsPaid
			End Get
			Set(value As Decimal)
				m_EmpeePenContribnsPaid = value
			End Set
		End Property
		Public Property EmpeePenContribnsNotPaid As Decimal
			Get
				Return m_EmpeePenContribnsNotPaid
			End Get
			Set(value As Decimal)
				m_EmpeePenContribnsNotPaid = value
			End Set
		End Property
		Public Property Class1ANNICsYTD As Decimal
			Get
				Return m_Class1ANNICsYTD
			End Get
			Set(value As Decimal)
				m_Class1ANNICsYTD = value
			End Set
		End Property
		Public Property SSPYTD As Decimal
			Get
				Return m_SSPYTD
			End Get
			Set(value As Decimal)
				m_SSPYTD = value
			End Set
		End Property
		Public Property SMPYTD As Decimal
			Get
				Return m_SMPYTD
			End Get
			Set(value As Decimal)
				m_SMPYTD = value
			End Set
		End Property
		Public Property OSPPYTD As Decimal
			Get
				Return m_OSPPYTD
			End Get
			Set(value As Decimal)
				m_OSPPYTD = value
			End Set
		End Property
		Public Property SAPYTD As Decimal
			Get
				Return m_SAPYTD
			End Get
			Set(value As Decimal)
				m_SAPYTD = value
			End Set
		End Property
		Public Property ASPPYTD As Decimal
			Get
				Return m_ASPPYTD
			End Get
			Set(value As Decimal)
				m_ASPPYTD = value
			End Set
		End Property
		Public Property SPBPYTD As Decimal
			Get
				Return m_SPBPYTD
			End Get
			Set(value As Decimal)
				m_SPBPYTD = value
			End Set
		End Property
		Public Property SNCPYTD As Decimal
			Get
				Return m_SNCPYTD
			End Get
			Set(value As Decimal)
				m_SNCPYTD = value
			End Set
		End Property

		''' <summary>
		''' Indexes the per-letter entries and returns Nothing for an index outside 0 to NILnVC-1
		''' instead of throwing.
		''' </summary>
		Default Public ReadOnly Property NILtrAndVl(index As Int32) As LnV
			Get
				' This uses And, so both comparisons are always evaluated.
				If Not index < 0 And index < m_NILnVC Then Return m_NILandVals(index) Else Return Nothing
			End Get
		End Property
		Public ReadOnly Property NILnVC As Int32
			Get
				Return m_NILnVC
			End Get
		End Property

		''' <summary>
		''' Assigning Nothing to a Decimal sets it to 0. The per-letter array is dropped and its
		''' count reset, so the next AddVals starts a fresh list.
		''' </summary>
		Public Sub ResetVals()
			m_TaxablePay = Nothing
			m_TotalTax = Nothing
			m_StudentLoans = Nothing
			m_PostGradLoans = Nothing
			m_BenefitsTaxedViaPayroll = Nothing
			m_EmpeePenContribnsPaid = Nothing
			m_EmpeePenContribnsNotPaid = Nothing
			m_Class1ANNICsYTD = Nothing
			m_SSPYTD = Nothing
			m_SMPYTD = Nothing
			m_OSPPYTD = Nothing
			m_SAPYTD = Nothing
			m_ASPPYTD = Nothing
			m_SPBPYTD = Nothing
			m_SNCPYTD = Nothing
			m_NILandVals = Nothing
			m_NILnVC = Nothing
		End Sub

		''' <summary>
		''' Each constructor works out the tax year containing the given date, then sets the ID and
		''' zeroes the totals. An ID of -1 means AddVals does not filter records by I.
		''' </summary>
		Public Sub New(PD As Date, I As Int32)
			GetTaxYearDates(PD, m_TaxYearStart, m_TaxYearEnd)
			m_ID = I
			ResetVals()
		End Sub
		Public Sub New(Dt As Date)
			GetTaxYearDates(Dt, m_TaxYearStart, m_TaxYearEnd)
			m_ID = -1
			ResetVals()
		End Sub
		Public Sub New()
			GetTaxYearDates(Now, m_TaxYearStart, m_TaxYearEnd)
			m_ID = -1
			ResetVals()
		End Sub

		Dim Ref As Int64 = 0

		Public Sub AddVals(PR As PRecs)
			' Both the start and end dates are inclusive.
			If (m_ID = -1 Or PR.I <= m_ID) And PR.PmtDate >= TaxYearStart And PR.PmtDate <= TaxYearEnd Then
				m_TaxablePay += CDecS(PR.EtPymtTaxablePay)
				m_TotalTax += CDecS(PR.EtPymtTaxDeductedOrRefunded)
				m_StudentLoans += CDecS(PR.EtPymtStudentLoanRecovered)
				m_PostGradLoans += CDecS(PR.EtPymtPostGradLoanRecovered)
				m_BenefitsTaxedViaPayroll += CDecS(PR.EtPymtBenefitsTaxedViaPayroll)
				m_EmpeePenContribnsPaid += CDecS(PR.EtPymtEmpeePenContribnsPaid)
				m_EmpeePenContribnsNotPaid += CDecS(PR.EtPymtEmpeePenContribnsNotPaid)
				m_Class1ANNICsYTD += CDecS(PR.EtPymtBenefitsClass1ANNICsYTD)
				m_SPBPYTD += CDecS(PR.EtPymtSPBPYTD)
				m_SSPYTD += CDecS(PR.EtPymtSSPYTD)
				m_SMPYTD += CDecS(PR.EtPymtSMPYTD)
				m_OSPPYTD += CDecS(PR.EtPymtOSPPYTD)
				m_SAPYTD += CDecS(PR.EtPymtSAPYTD)
				m_ASPPYTD += CDecS(PR.EtPymtASPPYTD)
				m_SNCPYTD += CDecS(PR.EtPymtSNCPYTD)
				' NIS entries with an empty NI letter are skipped and add nothing to the
				' per-letter totals.
				If PR.NIS IsNot Nothing Then
					For NL As Integer = 0 To UBound(PR.NIS)
						If PR.NIS(NL).EtNILnVNIletter <> "" Then SetPRDets(PR, PR.NIS(NL)) : SetNIV(PR, PR.NIS(NL))
					Next
				End If
			End If
		End Sub
		''' <summary>
		''' Finds the tax year that contains D, running from 6 April to the following 5 April. For a
		''' date in May, S stays at 6 April of that year and E moves to 5 April of the next year.
		''' For a date in February, S moves back to 6 April of the previous year and E stays at 5
		''' April of the same year.
		''' </summary>
		Private Sub GetTaxYearDates(D As Date, ByRef S As Date, ByRef E As Date)
			' Both bounds start in D's calendar year, and the two checks below move each one at
			' most a year.
			S = New Date(D.Year, 4, 6) : E = New Date(D.Year, 4, 5)
			If D.Date < S Then S = S.AddYears(-1)
			If D.Date > E Then E = E.AddYears(1)
		End Sub
		''' <summary>
		''' Adds one NI record into the aggregate entry for its letter, creating the entry first
		''' when the letter is new.
		''' </summary>
		Private Sub SetPRDets(PR As PRecs, R As NIRec)
			Dim I As Int32 = m_NILnVC
			Dim L As Int32
			For L = 0 To m_NILnVC - 1
				' The search is by NI letter alone; the SCON is taken only from the first record
				' seen for that letter.
				If R.EtNILnVNIletter = m_NILandVals(L).EtNILnVNIletter Then I = L : Exit For
			Next
			If m_NILnVC = I Then
				ReDim Preserve m_NILandVals(I) : m_NILnVC += 1
				With m_NILandVals(I)
					.EtNILnVNIletter = R.EtNILnVNIletter
					.EtNILnVSCON = R.EtNILnVNISCON
				End With
			End If
			If PR.I = m_ID Then
				m_NILandVals(I).EtNILnVPaySubjectToNIC += CDecS(R.EtNILnVPaySubjectToNIC)
				m_NILandVals(I).EtNILnVTotalEmpNIC += CDecS(R.EtNILnVTotalEmpNIC)
				m_NILandVals(I).EtNILnVEmpeeContribns += CDecS(R.EtNILnVEmpeeContribns)
			End If
			' Every record that AddVals passes through adds to these sums, which build the
			' year-to-date figures for the letter.
			m_NILandVals(I).EtNILnVAtLEL += CDecS(R.EtNILnVAtLEL)
			m_NILandVals(I).EtNILnVLELtoPT += CDecS(R.EtNILnVLELtoPT)
			m_NILandVals(I).EtNILnVPTtoUEL += CDecS(R.EtNILnVPTtoUEL)
			m_NILandVals(I).EtNILnVTotalEmpNICYTD += CDecS(R.EtNILnVTotalEmpNIC)
			m_NILandVals(I).EtNILnVEmpeeContribnsYTD += CDecS(R.EtNILnVEmpeeContribns)
			m_NILandVals(I).EtNILnVGEForNICsYTD += CDecS(R.EtNILnVPaySubjectToNIC)
		End Sub
		Private Function Val(S As String) As Decimal
			Return CDecS(S)
		End Function
	End Class
End Class
