Imports System.Text.RegularExpressions

Module Validation


    Public Function ValidNINO(ByRef S As String) As Boolean
        ValidNINO = True
        If S <> "" Then ValidNINO = Regex.IsMatch(S, Properties.RE_NINO)
    End Function

    Public Function ValidBHS(ByRef S As String) As Boolean
        ValidBHS = True
        If S <> "" Then ValidBHS = Regex.IsMatch(S, "^[0-9a-f]{64}$")
    End Function

    Public Function ValidUTR(S As String, Typ As String, ByRef Msg As String) As Boolean
        Dim MOD_RES As Integer, TST As Integer, TDN As Integer
        Dim WT() As Integer

        ValidUTR = True
        Msg = ""
        If S <> "" Then
            ValidUTR = Regex.IsMatch(S, "^[0-9]{10}$")   'UTR is 10 digits
            If ValidUTR Then
                WT = {0, 6, 7, 8, 9, 10, 5, 4, 3, 2}
                TST = 0
                For TDN = 1 To 9
                    TST += Val(S.Substring(TDN, 1)) * WT(TDN)
                Next TDN
                MOD_RES = TST Mod 11
                TST = 11 - MOD_RES
                If TST > 9 Then TST -= 9
                If CDbl(S.Substring(0, 1)) <> TST Then
                    ValidUTR = False
                    Msg = "Invalid " & Typ & "."
                End If
            Else
                Msg = "Invalid " & Typ & ".  Should Be In The Format ""9999999999""."
            End If
        End If
    End Function

    Public Function ValidECON(ByRef S As String, ByRef Msg As String) As Boolean
        ValidECON = True
        Msg = ""
        If S <> "" Then
            ValidECON = Regex.IsMatch(S, Properties.RE_ECON)   'ECON is in the format E3999999X.
            If ValidECON Then
                Dim TST As Long = 0
                Dim WT As Long = 8
                For TDN As Long = 2 To 8
                    TST += Val(Mid(S, CInt(TDN), 1)) * WT
                    WT -= 1
                Next TDN
                TST += 37
                TST = TST Mod 19
                Dim CD = "ABCDEFHJKLMNPQRTWXY"
                If Mid(S, 9, 1) <> Mid(CD, CInt(TST + 1), 1) Then
                    Msg = "Please enter a valid ECON."
                    ValidECON = False
                End If
            Else
                Msg = "Please enter a valid ECON.  This should be in the format E3999999X."
            End If
        End If
    End Function

    Public Function ValidSCON(ByRef S As String) As Boolean
        ValidSCON = False
        If S <> "" Then
            ValidSCON = Regex.IsMatch(S, Properties.RE_SCON)
            If ValidSCON Then
                Dim TST As Long = 0
                Dim WT As Long = 8
                For TDN As Long = 2 To 8
                    TST += Val(Mid(S, CInt(TDN), 1)) * WT
                    WT -= 1
                Next TDN
                TST += 51
                TST = TST Mod 19
                Dim CD = "ABCDEFHJKLMNPQRTWXY"
                If Mid(S, 9, 1) <> Mid(CD, CInt(TST + 1), 1) Then ValidSCON = False
            End If
        Else
            ValidSCON = True
        End If
    End Function

    Public Function RequiredSCON(ByRef S As String, NIL As String, UseTaxYearEnd As Integer) As Boolean   'RFI #756,758,759
        RequiredSCON = False
        If UseTaxYearEnd >= 2016 Then
            If S = "" And NIL Like "[DEIKLNOV]" Then RequiredSCON = True
        Else
            If S = "" And NIL Like "[DELNO]" Then RequiredSCON = True
        End If
    End Function

    Public Function NonAllowedSCON(S As String) As Boolean
        NonAllowedSCON = False
        If UCase(S) = "S2769999P" Then NonAllowedSCON = True
    End Function

    Private Function NewString(ByRef N As Integer, ByRef S As String) As String
        NewString = Replace(New String("*", N), "*", S)
    End Function

    Public Function ValidTaxCode(ByRef S As String, UseTaxYearEnd As Integer, TaxRegime As String) As Boolean
        Dim R As String
        Dim B As Boolean

        R = S
        If UseTaxYearEnd >= 2017 AndAlso UCase(Left(S, 1)) = "S" OrElse
                UseTaxYearEnd >= 2020 AndAlso UCase(Left(S, 1)) = "C" Then
            R = Mid(R, 2)
        End If
        If (UseTaxYearEnd < 2017 AndAlso UCase(Left(S, 1)) = "S") _
                Or (UCase(TaxRegime) = "S" AndAlso (UCase(R) = "D2" Or UCase(R) = "D3") _
                    ) Then
            B = True
        Else
            B = Regex.IsMatch(R, Properties.RE_TaxCode(UseTaxYearEnd))
        End If

        'Restrict S or C prefixed tax codes to tax years ending 2017 or 2020 onwards respectively
        If B Then
            If UseTaxYearEnd < 2017 AndAlso S.Substring(0, 1).ToUpper = "S" Then
                B = False
            ElseIf UseTaxYearEnd < 2020 AndAlso S.Substring(0, 1).ToUpper = "C" Then
                B = False
            End If
        End If
        Return B
    End Function

    Public Function ValidString(ByRef S As String, ByRef Min As Integer, ByRef Max As Integer, ByRef P As String) As Boolean
        If S = "" Then
            ValidString = Min <= 0
        Else
            If Len(S) > Max Then
                Return False
            End If
            If P <> "" Then
                If Regex.IsMatch(S, P) Then
                    ValidString = True
                Else
                    ValidString = False
                End If
            Else
                ValidString = True
            End If
        End If
    End Function

    Public Function ValidFLS(ByRef S As String, ByRef L As Integer, ByRef R As Boolean) As Boolean
        If Len(S) = L Then
            Return True
        ElseIf (S = "") And Not (R) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ValidateTYDate(ByRef S As String, TYI As Integer, Optional ByRef Req As Boolean = True) As Boolean
        ValidateTYDate = True
        If (Req) Or (S <> "") Then
            If Not (IsDateString(S)) Then
                ValidateTYDate = False
            Else
                Dim TYSD As Date = New Date(TYI, 4, 6)
                Dim TYED As Date = TYSD.AddYears(1).AddDays(-1)
                Dim TDT As Date = CDate(S)
                If TDT < TYSD Then
                    ValidateTYDate = False
                End If
                If TDT > TYED Then
                    ValidateTYDate = False
                End If

            End If
        End If
    End Function

    Public Function ValidateDateString(ByRef S As String, Optional ByRef Req As Boolean = True) As Boolean
        ValidateDateString = True
        If (Req) Or (S <> "") Then
            If Properties.IgnoreFormat Then
                Return IsDateString(S)
            Else
                Return Regex.IsMatch(S, "^([1-9][0-9]{3})-(0[1-9]|1[0-2])-(0[1-9]|[12][0-9]|3[01])$")
            End If
        End If
    End Function

    Public Function ValidateDate(ByRef S As String, Optional ByRef Req As Boolean = True) As Boolean
        ValidateDate = True
        If (Req) Or (S <> "") Then Return IsDateString(S)
    End Function


    Public Function ValidateDateMax(S As String, fDT As Date) As Boolean
        Dim V As Boolean = ValidateDate(S, True)
        If V And S <> "" Then

            Dim DT As Date = CDate(S)
            DT = DT.Date
            Dim CDT As Date = fDT.Date
            If DT > CDT Then V = False
        End If
        Return V
    End Function


    Public Function ValidateDateMin(S As String, fDT As Date, Y As Long) As Boolean
        Dim V As Boolean = ValidateDate(S, True)
        If V And S <> "" Then

            Dim DT As Date = CDate(S)
            DT = DT.Date
            Dim CDT As Date = fDT.Date.AddYears(-130)
            If DT <= CDT Then
                V = False
            End If

        End If
        Return V
    End Function


    Public Function ValidateDateRng(S As String, fDT As Date) As Boolean
        Dim V As Boolean = ValidateDate(S, True)
        If V And S <> "" Then

            Dim DT As Date = CDate(S)
            DT = DT.Date
            Dim CDT As Date = fDT.Date
            Dim X As Date = fDT.Date.AddYears(-130)
            If DT <= X Or CDT < DT Then
                V = False
            End If

        End If
        Return V
    End Function

    Public Function ValidateGender(ByRef S As String) As Boolean
        Select Case UCase(S)
            Case "MALE", "FEMALE", "F", "M"
                ValidateGender = True
            Case Else
                ValidateGender = False
        End Select
    End Function

    Public Function GetGender(ByRef S As String) As String
        Select Case UCase(S)
            Case "MALE", "M"
                GetGender = "M"
            Case "FEMALE", "F"
                GetGender = "F"
            Case Else
                GetGender = ""
        End Select

    End Function

    Public Function ValidateStartDec(ByRef S As String) As Boolean
        ValidateStartDec = (S = "") Or S Like "[ABC]"
    End Function


    Public Function ValidateLateReason(ByRef S As String, UseTaxYearEndDate As Integer) As Boolean
        ValidateLateReason = If(UseTaxYearEndDate >= 2017, S = "" Or S Like "[ABCDFGH]", S = "" Or S Like "[ABCDEFGH]")    ' RFI #1897 & #3371
    End Function

    Public Function ValidateHoursWorked(ByRef S As String, Use1415 As Boolean) As Boolean
        ValidateHoursWorked = If(Use1415, S Like "[ABCDE]", S Like "[ABCD]")  ' RFI #1897 & #3371
    End Function

    Public Function ValidatePostCode(ByRef S As String) As Boolean
        Dim s2 As String = Trim(S)
        If s2 = "" Then
            ValidatePostCode = True
        Else
            Return Regex.IsMatch(s2, "^[A-Z]([0-9]|[0-9]{2}|([A-HJ-Y][0-9]{1,2})|([0-9][A-Z])|([A-HJ-Y][0-9]?[A-Z])) [0-9][ABD-HJLNP-UW-Z]{2}$")
        End If
    End Function


    Public Function validYesNo(ByRef S As String, Optional Required As Boolean = False) As Boolean
        validYesNo = False
        Select Case UCase(S)
            Case Is = ""
                validYesNo = Not (Required)
            Case "TRUE", "FALSE",
             "YES", "NO",
             "T", "F",
             "Y", "N",
             "0", "1"
                validYesNo = True
        End Select
    End Function

    Public Function ValidPens(ByRef B As String, ByRef A As String) As Boolean
        ValidPens = True
        If A <> "" Then
            ValidPens = False
            If validYesNo(B) Then
                If IsNumeric(A) Then
                    ValidPens = True
                End If
            End If
        End If
    End Function
    Public Function ValidFTD(ByRef TP As String, ByRef TT As String, ByRef SL As String) As Boolean
        Dim R As Boolean
        If IsNumeric(TP) Then
            R = True
        ElseIf IsNumeric(TT) Then
            R = True
        ElseIf IsNumeric(SL) Or (SL = "") Then
            R = True
        Else
            R = False
        End If
        ValidFTD = R
    End Function

    Public Function ValidPayFreq(ByRef PF As String) As Boolean
        ValidPayFreq = False
        Select Case UCase(PF)
            Case "W1", "W2", "W4", "M1", "M3", "M6", "MA", "IR", "IO"
                ValidPayFreq = True
        End Select
    End Function

    Public Function ValidateWMNo(ByRef W As String, ByRef M As String) As Boolean
        Dim R As Boolean = False
        If (W <> "") Xor (M <> "") Then
            If W <> "" Then
                If (W Like "[1-9]") Or (W Like "[1-4][0-9]") Or (W Like "5[0-46]") Then R = True
            Else
                If (M Like "[1-9]") Or (M Like "1[0-2]") Then R = True
            End If
        End If
        Return R
    End Function

    Public Function ValidPerCov(ByRef S As String) As Boolean
        Dim R As Boolean = False
        If (S = "") Or (S Like "[1-9]") Or (S Like "[1-9][0-9]") Then R = True
        Return R
    End Function

    Public Function ValidSecOpt(ByRef O6 As String, ByRef LT6 As String, ByRef IO As String) As Boolean       ' RFI #1579
        Dim i As Short = 0
        If SToB(O6) Then i += 1
        If SToB(LT6) Then i += 1
        If SToB(IO) Then i += 1
        ValidSecOpt = (i <= 1)
    End Function

    Public Function IsSeconded(ByRef O6 As String, ByRef LT6 As String, ByRef IO As String) As Boolean
        Dim T As Short = 0
        If SToB(O6) Then T += 1
        If SToB(LT6) Then T += 1
        If SToB(IO) Then T += 1

        IsSeconded = T >= 1
    End Function



    Public Function ValidAmtPence(ByRef S As String, ByRef NF As Integer) As Boolean               'Return true if valid string of ***.pp pence or NR
        Dim R As Boolean = True
        Dim LL As Integer = IIf(NF > 0, NF, 1)
        Dim RS As String
        Dim RE As String
        RS = FormatC2(S) & ""
        If RS <> "" Then
            RE = "^[0-9]{1," & LL & "}.[0-9]{2}$"
            R = Regex.IsMatch(RS, RE)
        End If
        Return R
    End Function


    Public Function ValidZero(ByRef S As String) As Boolean
        Dim R As Boolean = True
        If S <> "" Then
            If FormatC2(S) & "" <> "0.00" Then R = False
        End If
        Return R
    End Function

    Public Function ValidZeroForLetter(ByRef S As String, ByRef NIL As String, ByRef VL As String) As Boolean
        Dim R As Boolean = True
        If Len(NIL) = 1 Then
            If InStr(1, VL, NIL, CompareMethod.Text) > 0 Then     'if letter requires zero, test if zero entered.
                Dim D As Decimal
                If Decimal.TryParse(S, D) Then
                    If D <> 0 Then R = False        'Return false if value not zero
                End If
            End If
        End If
        Return R
    End Function


    Public Function ValidAmtPenceN(ByRef S As String, ByRef NF As Integer) As Boolean          'Return true if valid negative string of -***.pp pence or NR
        Dim R As Boolean = True
        Dim LL As Integer = IIf(NF > 0, NF, 1)
        Dim RS As String
        Dim RE As String
        RS = FormatC2(S) & ""
        If RS <> "" Then
            RE = "^-{0,1}[0-9]{1," & LL & "}.[0-9]{2}$"
            R = Regex.IsMatch(RS, RE)
        End If
        Return R
    End Function

    Public Function ValidAmtPenceR(ByRef S As String, ByRef NF As Integer) As Boolean              'Return true if valid string of ***.pp pence in manditory field
        Dim N As Integer = IIf(NF > 0, NF, 1)
        Dim VS As String = FormatC2(S) & ""
        Dim P As String = "^[0-9]{1," & N & "}.[0-9]{2}$"
        Return Regex.IsMatch(VS, P)
    End Function

    Public Function ValidAmtPenceRN(ByRef S As String, ByRef NF As Integer) As Boolean       'Return true if valid string of -***.pp pence in manditory field
        Dim N As Integer = IIf(NF > 0, NF, 1)
        Dim VS As String = FormatC2(S) & ""
        Dim P As String = "^-{0,1}[0-9]{1," & N & "}.[0-9]{2}$"
        Return Regex.IsMatch(VS, P)
    End Function


    Public Function ValidAmtPound(ByRef S As String, ByRef NF As Integer) As Boolean           'Return true if valid string of ***.00 pence or NR
        Dim R As Boolean = True
        Dim LL As Integer = IIf(NF > 0, NF, 1)
        Dim RS As String
        Dim RE As String
        RS = FormatC2(S) & ""
        If RS <> "" Then
            RE = "^[0-9]{1," & LL & "}.00$"
            R = Regex.IsMatch(RS, RE)
        End If
        Return R
    End Function

    Public Function ValidAmtPoundN(ByRef S As String, ByRef NF As Integer) As Boolean          'Return true if valid string of -***.00 pence or NR
        Dim R As Boolean = True
        Dim LL As Integer = IIf(NF > 0, NF, 1)
        Dim RS As String
        Dim RE As String
        RS = FormatC2(S) & ""
        If RS <> "" Then
            RE = "^-{0,1}[0-9]{1," & LL & "}.00$"
            R = Regex.IsMatch(RS, RE)
        End If
        Return R
    End Function

    Public Function CountAddressLines(ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String) As Integer
        Return IIf(A1 <> "", 1, 0) + IIf(A2 <> "", 1, 0) + IIf(A3 <> "", 1, 0) + IIf(A4 <> "", 1, 0)
    End Function

    Public Function ValidateFCAL(ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef FC As String) As Boolean
        Dim R As Boolean = True
        If FC <> "" Then
            R = (CountAddressLines(A1, A2, A3, A4) >= 2)
        End If
        Return R
    End Function

    Public Function ValidateAddNINO(ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef NINO As String, Optional MinNo As Integer = 1) As Boolean
        Dim R As Boolean = True
        If NINO = "" Then
            R = (CountAddressLines(A1, A2, A3, A4) >= MinNo)
        End If
        Return R
    End Function

    Public Function ValidateAddSD(ByRef A1 As String, ByRef A2 As String, ByRef A3 As String, ByRef A4 As String, ByRef SD As String) As Boolean
        Dim R As Boolean = True
        If SD <> "" Then
            R = (CountAddressLines(A1, A2, A3, A4) >= 2)
        End If
        Return R
    End Function

    Public Function ValidateLeavingDate(ByRef LD As String, ByRef RD As String) As Boolean
        Dim KL As Date
        Dim RL As Date
        Dim TM As Date

        ValidateLeavingDate = True
        If IsDateString(LD) And IsDateString(RD) Then
            KL = CDate(RD)
            RL = CDate(LD)
            TM = DateSerial(Year(CDate(RD)), 4, 6)     'FIX 2.0.53
            If TM > KL Then
                TM = DateAdd(DateInterval.Year, -1, TM)
            End If
            TM = DateAdd(DateInterval.Year, -1, TM)
            ValidateLeavingDate = TM <= RL
        End If
    End Function

    Public Function ValidateLeavingDate2013(ByRef LD As String) As Boolean
        ValidateLeavingDate2013 = True
        If IsDateString(LD) Then
            ValidateLeavingDate2013 = True
        End If
    End Function

    Private Function IsDateString(ByVal D As String) As Boolean
        If Not (IsNumeric(D)) AndAlso IsDate(D) Then
            IsDateString = True
        Else
            IsDateString = False
        End If
    End Function
    Public Function ValidatePDForASPP(ByRef ASPP As String, ShPP As String, ByRef PNI As String, ByRef PF1 As String, ByRef PF2 As String, ByRef PI As String, ByRef PS As String) As Boolean
        Dim V As Decimal
        Dim V2 As Decimal
        If PNI <> "" Or PF1 <> "" Or PF2 <> "" Or PI <> "" Or PS <> "" Then        ' Check for Nill P45P1 Declaration
            If (Decimal.TryParse(ASPP, V) AndAlso V <> 0) Or (Decimal.TryParse(ShPP, V2) AndAlso V2 <> 0) Then            ' Return True if ASPP or ShPP is not zero, False otherwise
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    Public Function ValidNILtrDOB(NIL As String, DOB As String) As Boolean
        Dim GoodDate As Date
        ValidNILtrDOB = True
        If DOB = "" OrElse (Date.TryParse(DOB, GoodDate) AndAlso GoodDate > #4/5/1961#) Then
            Select Case NIL
                Case "B", "E", "I", "T"
                    ValidNILtrDOB = False
            End Select
        End If
    End Function


    Public Function ValidReqPC(PC As String, NIL As String) As Boolean     'RFI #03826
        Dim R As Boolean

        If PC <> "" Then
            R = True
        Else
            Select Case NIL
                Case "F", "I", "L", "S", "N", "E", "D", "K"
                    R = False
                Case Else
                    R = True
            End Select
        End If
        Return R
    End Function

    Public Function ValidMaleNIL(ByRef G As String, ByRef L As String, UseTaxYearEnd As Integer) As Boolean
        ValidMaleNIL = True
        If GetGender(G) = "M" Then '10/03/15 only need to check that B or E not submitted if gender is M.  RFI #4407 & #5597.   RFI #1897 O not valid if gender not M from 2017. 

            If UseTaxYearEnd >= 2025 Then
                Select Case L
                    Case "B", "E", "I", "T"
                        ValidMaleNIL = False
                End Select
            ElseIf UseTaxYearEnd >= 2023 Then
                Select Case L
                    Case "B", "I", "T"
                        ValidMaleNIL = False
                End Select
            ElseIf UseTaxYearEnd >= 2017 Then
                Select Case L
                    Case "B", "T"
                        ValidMaleNIL = False
                End Select
            Else
                Select Case L
                    Case "B", "E", "O", "T"
                        ValidMaleNIL = False
                End Select
            End If
        End If
    End Function

    Public Function ValidBS(ByRef S As String, ByRef L As Integer, ByRef N As Boolean) As Boolean
        ValidBS = False
        If Len(S) = L Then
            ValidBS = True
            If N Then
                Dim M As String = Replace(New String("*", L), "*", "[0-9]")
                ValidBS = (S Like M)
            End If
        End If
    End Function

    Public Function ValidBSNR(ByRef S As String, ByRef L As Integer, ByRef N As Boolean) As Boolean
        Dim V As Boolean
        If S <> "" Then
            V = ValidBS(S, L, N)
        Else
            V = True
        End If
        Return V
    End Function

    Public Function ValidBSAmt(ByRef S As String, ByRef ML As Integer) As Boolean
        ValidBSAmt = False
        Dim L As Integer = Len(S)
        If L > 0 And L <= ML Then
            Dim M As String = Replace(New String("*", L), "*", "[0-9]")
            ValidBSAmt = (S Like M)
        End If
    End Function

    Public Function ValidSLDate(ByRef DT As String) As Boolean     'Return true if it is a string that looks like a date
        ValidSLDate = True
        If IsDateString(DT) Then
            Dim D As Date = CDate(DT)
            If D > Date.FromOADate(Today.ToOADate + 30) Then ValidSLDate = False   'FIX 1.0.33
        End If
    End Function
    Public Function ValidSLDateV2(ByRef DT As String, TYED As Integer) As Boolean     'Return true if it is a string that looks like a date
        ValidSLDateV2 = IsDateString(DT)
        If ValidSLDateV2 And DT <> "" Then
            Dim D As Date = CDate(DT)
            Dim CTD = New Date(TYED - 7, 4, 6)
            If D < CTD Then ValidSLDateV2 = False
        Else
            If DT = "" Then ValidSLDateV2 = True
        End If
    End Function

    Public Function ValidTCPTyp(Amt As String, T As String) As Boolean
        ValidTCPTyp = True
        If Amt <> "" Then
            Select Case UCase(T)
                Case "A", "B", "C", ""
                    Return True
                Case Else
                    Return False
            End Select
        End If
    End Function

    Public Function ValidString(ByRef S As String, ByRef Min As Integer, ByRef Max As Integer, T As String, ByRef P As String) As Boolean
        If (Min <= 0) And (S = "") Then
            ValidString = True
        Else
            If Len(S) > Max Then
                Return False
            End If
            If P <> "" Then
                Dim KP As String = ""
                Select Case UCase(T)
                    Case "B"                             ' Contact Name        RFI #1897
                        KP = "^[A-Za-z0-9 ]*$"          'alphanumeric only  
                    Case "D"                            'DistrictReference
                        KP = "^[A-Za-z \-']*$"
                    Case "G"
                        KP = "^[A-Za-z0-9 \.,\-\(\)/=!""%&\*;<>'\+:\?]*$"
                    Case "H"                  'Works Number"
                        KP = "^[A-Za-z\- \.']*$"
                End Select
                If KP <> "" Then
                    ValidString = Regex.IsMatch(S, KP)
                Else
                    ValidString = True
                End If
                If ValidString Then
                    If P <> "" Then
                        ValidString = Regex.IsMatch(S, P)
                    End If
                End If
            Else
                ValidString = (S <> "")
            End If
        End If
    End Function

    'Validate Tax Months
#Disable Warning IDE1006
    Public Function validTaxMonth(MonthNo As String, ByRef Msg As String, TYED As Date) As Boolean
#Enable Warning IDE1006
        Dim Y1 As Integer = 2013
        Dim Y2 As Integer = 2014
        Dim TD As Date

        validTaxMonth = False
        Msg = ""

        If MonthNo = "" Then
            validTaxMonth = True       'Empty fields are always valid.
            Return validTaxMonth
        End If

        TD = TYED.AddYears(-1) : TD = TD.AddDays(1)
        Y1 = TD.Year : Y2 = TYED.Year

        If Not IsNumeric(MonthNo) Then
            Msg = "Tax month must be numeric. Please check."
            Exit Function
        End If

        '1 only reportable between 6 March and 19 May
        If CInt(MonthNo) = 1 And (Now.Date < DateSerial(Y1, 3, 6) Or Now.Date > DateSerial(Y1, 5, 19)) Then
            Msg = "Tax month 1 can only be reported if the submission is made between 6 March and 19 May inclusive. Please check."
            Exit Function
        End If
        '2 only reportable between 6 April and 19 June
        If CInt(MonthNo) = 2 And (Now.Date < DateSerial(Y1, 4, 6) Or Now.Date > DateSerial(Y1, 6, 19)) Then
            Msg = "Tax month 2 can only be reported if the submission is made between 6 April and 19 June inclusive. Please check."
            Exit Function
        End If
        '3 only reportable between 6 May and 19 July
        If CInt(MonthNo) = 3 And (Now.Date < DateSerial(Y1, 5, 6) Or Now.Date > DateSerial(Y1, 7, 19)) Then
            Msg = "Tax month 3 can only be reported if the submission is made between 6 May and 19 July inclusive. Please check."
            Exit Function
        End If
        '4 only reportable between 6 June and 19 August
        If CInt(MonthNo) = 4 And (Now.Date < DateSerial(Y1, 6, 6) Or Now.Date > DateSerial(Y1, 8, 19)) Then
            Msg = "Tax month 4 can only be reported if the submission is made between 6 June and 19 August inclusive. Please check."
            Exit Function
        End If
        '5 only reportable between 6 July and 19 September
        If CInt(MonthNo) = 5 And (Now.Date < DateSerial(Y1, 7, 6) Or Now.Date > DateSerial(Y1, 9, 19)) Then
            Msg = "Tax month 5 can only be reported if the submission is made between 6 July and 19 September inclusive. Please check."
            Exit Function
        End If
        '6 only reportable between 6 August and 19 October
        If CInt(MonthNo) = 6 And (Now.Date < DateSerial(Y1, 8, 6) Or Now.Date > DateSerial(Y1, 10, 19)) Then
            Msg = "Tax month 6 can only be reported if the submission is made between 6 August and 19 October inclusive. Please check."
            Exit Function
        End If
        '7 only reportable between 6 September and 19 November
        If CInt(MonthNo) = 7 And (Now.Date < DateSerial(Y1, 9, 6) Or Now.Date > DateSerial(Y1, 11, 19)) Then
            Msg = "Tax month 7 can only be reported if the submission is made between 6 September and 19 November inclusive. Please check."
            Exit Function
        End If
        '8 only reportable between 6 October and 19 December
        If CInt(MonthNo) = 8 And (Now.Date < DateSerial(Y1, 10, 6) Or Now.Date > DateSerial(Y1, 12, 19)) Then
            Msg = "Tax month 8 can only be reported if the submission is made between 6 October and 19 December inclusive. Please check."
            Exit Function
        End If
        '9 only reportable between 6 November and 19 January
        If CInt(MonthNo) = 9 And (Now.Date < DateSerial(Y1, 11, 6) Or Now.Date > DateSerial(Y2, 1, 19)) Then
            Msg = "Tax month 9 can only be reported if the submission is made between 6 November and 19 January inclusive. Please check."
            Exit Function
        End If
        '10 only reportable between 6 December and 19 February
        If CInt(MonthNo) = 10 And (Now.Date < DateSerial(Y1, 12, 6) Or Now.Date > DateSerial(Y2, 2, 19)) Then
            Msg = "Tax month 10 can only be reported if the submission is made between 6 December and 19 February inclusive. Please check."
            Exit Function
        End If
        '11 only reportable between 6 January and 19 March
        If CInt(MonthNo) = 11 And (Now.Date < DateSerial(Y2, 1, 6) Or Now.Date > DateSerial(Y2, 3, 19)) Then
            Msg = "Tax month 11 can only be reported if the submission is made between 6 January and 19 March inclusive. Please check."
            Exit Function
        End If
        '12 only reportable from 6 Februrary
        If CInt(MonthNo) = 12 And (Now.Date < DateSerial(Y2, 2, 6)) Then
            Msg = "Tax month 12 can only be reported if the submission is made after 6 February. Please check."
            Exit Function
        End If

        validTaxMonth = True            'All checks passed

    End Function

End Module
