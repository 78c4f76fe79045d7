' Collects NI band figures for one employee's tax year and turns cumulative values into per-letter
' amounts. SetNIV appends one entry per payment NI line to m_NIV. SetPrevFTDNI adds the employee's
' PFTD figures onto the per-letter totals in m_NILandVals when they fall in the same tax year.
' TotalNIs then replaces the three band fields of those totals with values from GetNIC. GetNIC
' sorts the payment entries, sums them per letter and subtracts each letter's total from the one
' before it, so the order in which letters are first met decides the split.
Option Strict Off
Option Explicit On
Imports VELROLIXBase.Logit


Partial Public Class cFPSImport
    Inherits VELROLIXBase._IImport

    Partial Class CalcHdrYTD

        ''' <summary>
        ''' Keeps m_NIVC equal to the length of m_NIV. The date comes from the payment record; the
        ''' letter, SCON and band amounts come from the NI line. CDate and CDec raise an exception
        ''' if a field is empty or is not a valid date or number.
        ''' </summary>
        Private Sub SetNIV(ByVal PR As PRecs, ByVal R As NIRec)
            Dim J As Integer
            ' The old count is the new index: with m_NIVC at 3, the entry goes at index 3, the
            ' array grows to 4 elements and the count becomes 4.
            J = m_NIVC
            m_NIVC += 1
            ReDim Preserve m_NIV(J)
            m_NIV(J).SCON = R.EtNILnVNISCON
            m_NIV(J).PDt = CDate(PR.EtPymtPmtDate)
            m_NIV(J).Ltr = R.EtNILnVNIletter
            m_NIV(J).LEL = CDec(R.EtNILnVAtLEL)
            m_NIV(J).PT = CDec(R.EtNILnVLELtoPT)
            m_NIV(J).PTtoUEL = CDec(R.EtNILnVPTtoUEL)
        End Sub

        ''' <summary>
        ''' Acts only when the PFTD tax-year end date parses, falls inside the tax year containing
        ''' Dt, and at least one PFTD field is filled. Those figures are then added onto the
        ''' m_NILandVals entry with the same letter, creating that entry if none exists.
        ''' </summary>
        Public Sub SetPrevFTDNI(ByVal Emp As VELROLIXDataClasses.Employee, ByVal Dt As Date)
            Dim TYD, TYE As Date
            Dim J As Integer
            Dim L As Integer
            Dim LTR As String
            Dim D As Date

            With Emp
                If IsDate(.PFTDTaxYearEndDate) Then
                    ' TYD and TYE are used as the start and end of the tax year containing Dt, and
                    ' both bounds count as inside.
                    GetTaxYearDates(Dt, TYD, TYE)
                    D = CDate(.PFTDTaxYearEndDate)

                    If (D >= TYD And D <= TYE) Then
                        If .PFTDNILetter <> "" Or
                                .PFTDLEL <> "" Or
                                .PFTDLELToPT <> "" Or
                                .PFTDPTToUEL <> "" Or
                                .PFTDEmployerNI <> "" Or
                                .PFTDEmployeeNI <> "" Or
                                .PFTDGrossForNI <> "" Then

                            LTR = .PFTDNILetter
                            ' L starts at the count, so it still equals m_NILnVC after the search
                            ' only when no existing entry has this letter.
                            L = m_NILnVC
                            For J = 0 To m_NILnVC - 1
                                If LTR = m_NILandVals(J).EtNILnVNIletter Then
                                    L = J
                                    Exit For
                                End If
                            Next

                            ' The new entry goes at index L, the old count. Its letter and SCON
                            ' are set only here, and later calls only add to its amounts.
                            If m_NILnVC = L Then
                                'new balance!
                                ReDim Preserve m_NILandVals(L)
                                m_NILnVC += 1
                                m_NILandVals(L).EtNILnVNIletter = .PFTDNILetter
                                m_NILandVals(L).EtNILnVSCON = .SCON
                            End If

                            ' Amounts are added rather than assigned, so the PFTD figures combine
                            ' with whatever the entry already held.
                            m_NILandVals(L).EtNILnVAtLEL += CDecS(.PFTDLEL)
                            m_NILandVals(L).EtNILnVLELtoPT += CDecS(.PFTDLELToPT)
                            m_NILandVals(L).EtNILnVPTtoUEL += CDecS(.PFTDPTToUEL)
                            m_NILandVals(L).EtNILnVTotalEmpNICYTD += CDecS(.PFTDEmployerNI)
                            m_NILandVals(L).EtNILnVEmpeeContribnsYTD += CDecS(.PFTDEmployeeNI)
                            m_NILandVals(L).EtNILnVGEForNICsYTD += CDecS(.PFTDGrossForNI)

                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Run this after the payment entries are in m_NIV. An entry whose letter GetNIC returns
        ''' has its three band fields overwritten, which discards anything SetPrevFTDNI added to
        ''' them. Other entries, and the contribution and gross fields, are left as they were.
        ''' </summary>
        Public Sub TotalNIs()
            Dim J As Integer
            Dim L As Integer
            Dim NIC() As NIVCalcs


            ' NIC is Nothing when m_NIV is empty, and then nothing is changed.
            NIC = GetNIC()
            If NIC IsNot Nothing Then

                For J = 0 To m_NILnVC - 1
                    L = NIVCID(NIC, m_NILandVals(J).EtNILnVNIletter)
                    If L >= 0 Then
                        m_NILandVals(J).EtNILnVAtLEL = NIC(L).LEL
                        m_NILandVals(J).EtNILnVLELtoPT = NIC(L).PT
                        m_NILandVals(J).EtNILnVPTtoUEL = NIC(L).PTtoUEL
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Sums m_NIV per letter, then converts those totals into differences between consecutive
        ''' letters.
        ''' </summary>
        Private Function GetNIC() As NIVCalcs()
            Dim V() As NIV
            Dim NIC() As NIVCalcs
            Dim J As Integer
            Dim NICC As Integer

            Dim MSLEL As Decimal
            Dim MSPT As Decimal
            Dim MSPTUEL As Decimal


            MSLEL = 0
            MSPT = 0
            MSPTUEL = 0
            NIC = Nothing
            NICC = 0

            ' V refers to the same array as m_NIV, so the sort reorders m_NIV itself. Array.Sort
            ' raises an exception if m_NIV is Nothing, so SetNIV must have run at least once.
            V = Me.m_NIV

            Array.Sort(V, New NIVComp)

            Dim NCN As Integer
            Dim NC As Integer
            ' Walking the sorted entries backwards puts letters into NIC in the order they are met
            ' from the end, and that order drives the subtraction below.
            For NC = UBound(V) To 0 Step -1
                NCN = -1
                For J = 0 To NICC - 1
                    If NIC(J).Ltr = V(NC).Ltr Then
                        NCN = J
                        Exit For
                    End If
                Next
                If NCN < 0 Then
                    NCN = NICC
                    NICC += 1
                    ReDim Preserve NIC(NCN)
                    NIC(NCN).Ltr = V(NC).Ltr
                End If

                NIC(NCN).tLEL += V(NC).LEL
                NIC(NCN).tPT += V(NC).PT
                NIC(NCN).tPTtoUEL += V(NC).PTtoUEL

                ' These start values are overwritten in the next loop.
                NIC(NCN).sLEL = 0
                NIC(NCN).sPT = 0
                NIC(NCN).sPTtoUEL = 0

            Next

            ' MSLEL and its partners end each pass equal to the current letter's total, because
            ' they add the unclamped difference. For example, letters A then M with LEL totals 500
            ' and 1200 give A 500 and M 700. The s fields keep the amount that was subtracted.
            For J = 0 To NICC - 1
                NIC(J).sLEL = (MSLEL)
                NIC(J).sPT = (MSPT)
                NIC(J).sPTtoUEL = (MSPTUEL)

                NIC(J).LEL = (NIC(J).tLEL - MSLEL)
                MSLEL += NIC(J).LEL
                NIC(J).PT = (NIC(J).tPT - MSPT)
                MSPT += NIC(J).PT
                NIC(J).PTtoUEL = (NIC(J).tPTtoUEL - MSPTUEL)
                MSPTUEL += NIC(J).PTtoUEL

                ' A negative difference is clamped to zero only after the running sum is updated.
                ' If M's total were 300, M gets 0, but the next letter still has 300 subtracted.
                If NIC(J).LEL < 0 Then
                    NIC(J).LEL = 0
                End If
                If NIC(J).PT < 0 Then
                    NIC(J).PT = 0
                End If
                If NIC(J).PTtoUEL < 0 Then
                    NIC(J).PTtoUEL = 0
                End If
            Next
            Return NIC
        End Function

        ''' <summary>
        ''' Linear search returning the first index whose letter equals Ltr, or -1 when none matches
        ''' or the array is Nothing.
        ''' </summary>
        Private Function NIVCID(ByVal NIVC() As NIVCalcs, ByVal Ltr As String) As Integer
            Dim J As Integer
            Dim K As Integer
            K = -1
            If NIVC IsNot Nothing Then
                For J = 0 To UBound(NIVC)
                    If NIVC(J).Ltr = Ltr Then
                        K = J
                        Exit For
                    End If
                Next
            End If
            Return K
        End Function

        Private Sub TestOutput(ByVal C() As NIVCalcs, ByVal P As String)

        End Sub

    End Class

    ''' <summary>
    ''' Holds a row ID given at construction. IsMatch is true for a row whose RowID equals it, so
    ''' the method can serve as a match test over FPSRow items.
    ''' </summary>
    Private Class Finder
        Public Sub New(ByVal fs As Long)
            S = fs
        End Sub
        Private S As Long

        Public Function IsMatch(ByVal r As FPSRow) As Boolean
            Return r.RowID = S
        End Function
    End Class

    ''' <summary>
    ''' Per-letter totals held as decimals. SetPrevFTDNI adds into them, and TotalNIs overwrites the
    ''' three band fields.
    ''' </summary>
    Public Structure LnV
        Dim EtNILnVSCON As String
        Dim EtNILnVNIletter As String
        Dim EtNILnVPaySubjectToNIC As Decimal
        Dim EtNILnVAtLEL As Decimal
        Dim EtNILnVLELtoPT As Decimal
        Dim EtNILnVPTtoUEL As Decimal
        Dim EtNILnVTotalEmpNIC As Decimal
        Dim EtNILnVTotalEmpNICYTD As Decimal
        Dim EtNILnVEmpeeContribns As Decimal
        Dim EtNILnVEmpeeContribnsYTD As Decimal
        Dim EtNILnVGEForNICsYTD As Decimal
    End Structure
    ''' <summary>
    ''' One NI line of a payment as read, with every amount still a string. SetNIV converts only the
    ''' SCON, the letter and the three band fields.
    ''' </summary>
    Public Structure NIRec
        Dim EtNILnVNISCON As String
        Dim EtNILnVNIletter As String
        Dim EtNILnVPaySubjectToNIC As String
        Dim EtNILnVGEForNICsYTD As String
        Dim EtNILnVAtLEL As String
        Dim EtNILnVLELtoPT As String
        Dim EtNILnVPTtoUEL As String
        Dim EtNILnVTotalEmpNIC As String
        Dim EtNILnVEmpeeContribns As String
        Dim EtNILnVDef As Boolean
    End Structure

    ''' <summary>
    ''' One NI line reduced to its payment date, letter, SCON and three band amounts, as stored by
    ''' SetNIV and sorted by GetNIC.
    ''' </summary>
    Public Structure NIV
        Dim PDt As Date
        Dim Ltr As String
        Dim SCON As String
        Dim LEL As Decimal
        Dim PT As Decimal
        Dim PTtoUEL As Decimal


    End Structure

    ''' <summary>
    ''' GetNIC's working record per letter. The t fields are summed totals, the s fields the amounts
    ''' subtracted, and LEL, PT and PTtoUEL the clamped differences.
    ''' </summary>
    Public Structure NIVCalcs
        Dim Ltr As String
        Dim tLEL As Decimal
        Dim tPT As Decimal
        Dim tPTtoUEL As Decimal

        Dim sLEL As Decimal
        Dim sPT As Decimal
        Dim sPTtoUEL As Decimal

        Dim LEL As Decimal
        Dim PT As Decimal
        Dim PTtoUEL As Decimal

    End Structure

    ''' <summary>
    ''' One payment as read, with almost every field a string. SetNIV reads only EtPymtPmtDate from
    ''' it, and NIS holds the payment's NI lines.
    ''' </summary>
    Structure PRecs
        Dim I As Integer

        Dim Submitted As Boolean

        Dim Refunded As Boolean
        Dim PmtDate As Date
        Dim PayId As String

        Dim EtPymtBacsString As String

        Dim EtPymtBacsOrigSortCode As String
        Dim EtPymtBacsRecSortCode As String
        Dim EtPymtBacsAmountInPence As String

        Dim EtPymtPayFreq As String
        Dim EtPymtPmtDate As String
        Dim EtPymtLateReason As String
        Dim EtPymtWeekNo As String
        Dim EtPymtMonthNo As String
        Dim EtPymtPeriodsCovered As String
        Dim EtPymtAggregatedEarnings As String
        Dim EtPymtPmtAfterLeaving As String
        Dim EtPymtHoursWorked As String
        Dim EtPymtTaxCode As String
        Dim EtPymtTaxCodeBasisNonCumulative As String
        Dim EtPymtTaxablePay As String
        Dim EtPymtNonTaxOrNICPmt As String
        Dim EtPymtDednsFromNetPay As String
        Dim EtPymtPayAfterStatDedns As String
        Dim EtPymtBenefitsTaxedViaPayroll As String
        Dim EtPymtBenefitsSubjectToClass1NIC As String
        Dim EtPymtBenefitsNotSubjectToClass1NIC As String
        Dim EtPymtEmpeePenContribnsPaid As String
        Dim EtPymtItemsSubjectToClass1NIC As String
        Dim EtPymtEmpeePenContribnsNotPaid As String
        Dim EtPymtStudentLoanRecovered As String
        Dim EtPymtPostGradLoanRecovered As String
        Dim EtPymtTaxDeductedOrRefunded As String

        Dim NIS() As NIRec

        Dim HashedBacsHashCode As String


        Dim EtPymtOnStrike As String
        Dim EtPymtUnpaidAbsence As String

        Dim EtPymtTrivialCommutationPayment1 As String
        Dim EtPymtTrivialCommutationPaymentType1 As String

        Dim EtPymtTrivialCommutationPayment2 As String
        Dim EtPymtTrivialCommutationPaymentType2 As String

        Dim EtPymtTrivialCommutationPayment3 As String
        Dim EtPymtTrivialCommutationPaymentType3 As String

        Dim EtPymtSSPYTD As String
        Dim EtPymtSMPYTD As String
        Dim EtPymtOSPPYTD As String
        Dim EtPymtSAPYTD As String
        Dim EtPymtASPPYTD As String
        Dim EtPymtBenefitsClass1ANNICsYTD As String
        Dim EtPymtSPBPYTD As String
        Dim EtPymtSNCPYTD As String

        Dim EtNIliabDirectorsNIC As String
        Dim EtNIliabTaxWkOfApptOfDirector As String

        Dim SCON As String

        Dim FAPR As String
        Dim DEA As String
        Dim PenDthBen As String
        Dim FDTaxPaymt As String
        Dim FDNonTaxPaymt As String
        Dim SerIllHealth As String
        Dim slPlanType As String
        Dim DRIncome As String

    End Structure

End Class
