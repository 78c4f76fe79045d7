' Imports employee enrolment rows for NEST, checks them and writes one XML submission file per
' employer group. LoadFormats2013 registers the expected columns under key names, and GetRow2013
' reads each parsed row into a NESTAERows record by those same keys, so the key strings in both
' methods have to match. Validate2013 checks a record field by field, stops at the first failing
' rule and fills in the employer name. GenerateXML2013 then walks the grouped row indices in Col,
' writing each group's rows to an XML file and to a submission record in the database.
Imports VELROLIXBase
Imports VELROLIXBase.ColMatching

''' <summary>
''' Supplies the enrolment-specific column layout, row reading, validation and XML output through
''' the 2013 hooks that cNESTBase overrides.
''' </summary>
Public Class cNESTEnrEmpImport
    Inherits cNESTBase

    ''' <summary>
    ''' Each column is added with a key used by GetRow2013 and a display text matching the CSV
    ''' header; the two date columns use AddDFrmt instead of AddFrmt.
    ''' </summary>
    Protected Overrides Sub LoadFormats2013()

        ' DC and Keys are started afresh, so a repeated load does not carry keys over from an
        ' earlier call.
        DC = 0


        Keys = New Collection


        AddFrmt(DCols, DC, Keys, "NESTEmployerRef", "NEST Employer Ref")
        AddFrmt(DCols, DC, Keys, "Title", "Title")
        AddFrmt(DCols, DC, Keys, "Forename", "Forename")
        AddFrmt(DCols, DC, Keys, "Middlename", "Middle name")
        AddFrmt(DCols, DC, Keys, "Surname", "Surname")
        AddDFrmt(DCols, DC, Keys, "DateOfBirth", "Date Of Birth")
        AddFrmt(DCols, DC, Keys, "NINumber", "NI Number")
        AddFrmt(DCols, DC, Keys, "IsNiNumberUnavailable", "Is NiNumber Unavailable")
        AddFrmt(DCols, DC, Keys, "AlternativeUniqueIdentifyer", "Alternative Unique Identifyer")
        AddFrmt(DCols, DC, Keys, "Address1", "Address 1")
        AddFrmt(DCols, DC, Keys, "Address2", "Address 2")
        AddFrmt(DCols, DC, Keys, "TownOrCity", "Town Or City")
        AddFrmt(DCols, DC, Keys, "County", "County")
        AddFrmt(DCols, DC, Keys, "PostCode", "PostCode")
        AddFrmt(DCols, DC, Keys, "CountryName", "Country Name")
        AddFrmt(DCols, DC, Keys, "WorkEmail", "Work Email")
        AddFrmt(DCols, DC, Keys, "PersonalEmail", "Personal Email")
        AddFrmt(DCols, DC, Keys, "Gender", "Gender")
        AddFrmt(DCols, DC, Keys, "EnrolmentType", "Enrolment Type")
        AddFrmt(DCols, DC, Keys, "GroupName", "Group Name")
        AddFrmt(DCols, DC, Keys, "PaymentSource", "Payment Source")
        AddDFrmt(DCols, DC, Keys, "StartDate", "Start Date")
        AddFrmt(DCols, DC, Keys, "IsMemberOverseasNationalAwaitingNINumber", "Is Member Overseas National Awaiting NI Number")

    End Sub

#Region "CSV"
    ''' <summary>
    ''' The texts and their order mirror the display names given in LoadFormats2013, so a column
    ''' added to one list needs adding to the other in the same position.
    ''' </summary>
    Protected Overrides Function CSVHeaders() As String()
        Return New String() {"NEST Employer Ref", "Title", "Forename", "Middle name", "Surname", "Date Of Birth", "NI Number", "Is NiNumber Unavailable", "Alternative Unique Identifyer", "Address 1", "Address 2", "Town Or City", "County", "PostCode", "Country Name", "Work Email", "Personal Email", "Gender", "Enrolment Type", "Group Name", "Payment Source", "Start Date", "Is Member Overseas National Awaiting NI Number"}
    End Function

#End Region
    ''' <summary>
    ''' Reads one row by key name. Typed getters are used for title, the two dates, the NI number
    ''' and gender. The CSV flag is passed only to the date getter.
    ''' </summary>
    Protected Overrides Function GetRow2013(ByVal Flds() As String, ByVal CSV As Boolean) As NESTAERows
        Dim R As NESTAERows


        R.NESTEmployerRef = GetCellData(Flds, "NESTEmployerRef")
        R.Title = GetCellDataUl(Flds, "Title")
        R.Forename = GetCellData(Flds, "Forename")
        R.Middlename = GetCellData(Flds, "Middlename")
        R.Surname = GetCellData(Flds, "Surname")
        R.DateOfBirth = GetCellDataDt(Flds, "DateOfBirth", CSV)
        R.NINumber = GetCellDataN(Flds, "NINumber")
        R.IsNiNumberUnavailable = GetCellData(Flds, "IsNiNumberUnavailable")
        R.AlternativeUniqueIdentifyer = GetCellData(Flds, "AlternativeUniqueIdentifyer")
        R.Address1 = GetCellData(Flds, "Address1")
        R.Address2 = GetCellData(Flds, "Address2")
        R.TownOrCity = GetCellData(Flds, "TownOrCity")
        R.County = GetCellData(Flds, "County")
        R.PostCode = GetCellData(Flds, "PostCode")
        R.CountryName = GetCellData(Flds, "CountryName")
        R.WorkEmail = GetCellData(Flds, "WorkEmail")
        R.PersonalEmail = GetCellData(Flds, "PersonalEmail")
        R.Gender = GetCellDataGndr(Flds, "Gender")
        ' Upper-casing lets the enrolment type checks in Validate2013, including the start date
        ' rule, compare against upper-case codes only.
        R.EnrolmentType = UCase(GetCellData(Flds, "EnrolmentType"))
        R.GroupName = GetCellData(Flds, "GroupName")
        R.PaymentSource = GetCellData(Flds, "PaymentSource")
        R.StartDate = GetCellDataDt(Flds, "StartDate", CSV)
        R.IsMemberOverseasNationalAwaitingNINumber = GetCellData(Flds, "IsMemberOverseasNationalAwaitingNINumber")
        ' A fresh identifier is generated per row and later goes to both the XML detail and the
        ' database submission row, which links the two.
        R.UniqueRecordIdentifier = GenerateRID()
        ' The employer ref doubles as the record key, in line with the output being split per
        ' employer.
        R.Key = R.NESTEmployerRef
        Return R
    End Function

    ''' <summary>
    ''' Returns True at once when SkipVal is set. Otherwise the first failing check adds a single
    ''' exception, keyed by GetID from SF, R and Ri, and returns False. If nothing fails, the True
    ''' assigned at the start is the result. R is ByRef because a passing record gets EmpName filled
    ''' in.
    ''' </summary>
    Protected Overrides Function Validate2013(ByRef R As NESTAERows, ByRef Ri As Integer, ByRef E() As Exceptions, ByRef EC As Integer, Optional ByVal SF As Boolean = False) As Boolean
        If SkipVal Then
            Return True
        Else
            Validate2013 = True

            Dim Pay As Decimal = CDecL(R.PartialorNonPaymentReason)



            ' The ref must be exactly 12 characters: "EMP" plus nine digits, for example
            ' EMP123456789. It must also be one of the stored refs before its organisation name is
            ' copied onto the record.
            If Not ValidString(R.NESTEmployerRef, 12, 12, "^EMP[0-9]{9}$") Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [NEST Employer Ref] field.")
                Return False
            ElseIf Not EmpRefs.ContainsKey(R.NESTEmployerRef) Then
                AddExc(E, EC, GetID(SF, R, Ri), "The supplied [NEST Employer Ref] field does not match with any of the stored NEST employer refs.")
                Return False
            Else
                R.EmpName = EmpRefs.Item(UCase(R.NESTEmployerRef)).OrganisationName
            End If

            If Not ValidTitle(R.Title) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Title] field.  Should be either Mr, Mrs, Miss Ms or Dr.")
                Return False
            End If

            ' Forename and surname are required and may be at most 30 characters; a middle name
            ' may be empty.
            If R.Forename = "" Or Len(R.Forename) > 30 Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Forename] field.")
                Return False
            End If

            If Len(R.Middlename) > 30 Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Middle name] field.")
                Return False
            End If

            If R.Surname = "" Or Len(R.Surname) > 30 Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Surname] field.")
                Return False
            End If

            If Not ValidateDate(R.DateOfBirth, True) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Date of Birth] value.")
                Return False
            End If

            ' The unavailable flag is checked as a yes/no value first, so that SToB below only
            ' sees a valid flag.
            If Not validYesNo(R.IsNiNumberUnavailable) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Is NI Number Unavailable] field.")
                Return False
            End If

            If Not ValidNINO(R.NINumber) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [NI Number] field.")
                Return False
            End If

            ' A blank NI number is accepted only when the unavailable flag converts to True.
            If R.NINumber = "" And Not SToB(R.IsNiNumberUnavailable) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Either [Is NI Number Unavailable] must be 'Y' or [NI Number] must of been supplied.")
                Return False
            End If


            ' The alternative identifier is optional, at most 30 characters, and limited to
            ' letters, digits, whitespace and the listed punctuation.
            If Not ValidString(R.AlternativeUniqueIdentifyer, 0, 30, "^[A-Za-z0-9#$%:_@\\\s=!/'\(\)\[\]\{\}\?\.\-\+\*\?&""]*$") Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Alternative unique identifier] field.")
                Return False
            End If

            ' At least one identifier has to be present, so a row with neither an NI number nor an
            ' alternative identifier is rejected here.
            If R.NINumber = "" And R.AlternativeUniqueIdentifyer = "" Then
                AddExc(E, EC, GetID(SF, R, Ri), "Either the [NI number] or [Alternative unique identifier] fields are required.")
                Return False
            End If


            If Len(R.Address1) > 80 Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 1] field.")
                Return False
            End If

            If Len(R.Address2) > 80 Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Address 2] field.")
                Return False
            End If

            If R.Address1 = "" And R.Address2 = "" Then
                AddExc(E, EC, GetID(SF, R, Ri), "Either Address 1 or Address 2 is required.")
                Return False
            End If

            ' Town or city is required and may be at most 35 characters; county is optional with
            ' the same limit.
            If R.TownOrCity = "" Or Len(R.TownOrCity) > 35 Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Town Or City] field.")
                Return False
            End If

            If Len(R.County) > 35 Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [County] field.")
                Return False
            End If

            If Not ValidPostcode(R.PostCode) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Postcode] field.")
                Return False
            End If

            ' Country is required, at most 50 characters, and is checked before the postcode and
            ' country pair is examined.
            If R.CountryName = "" Or Len(R.CountryName) > 50 Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Country] field.")
                Return False
            End If

            ' Postcode and country are judged together here; a True result from ValidReqPostcode
            ' rejects the row with the UK postcode message.
            If ValidReqPostcode(R.PostCode, R.CountryName) Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Postcode] is required if it is a UK address.")
                Return False
            End If

            If Not ValidEmail(R.WorkEmail) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Work Email] field.")
                Return False
            End If

            If Not ValidEmail(R.PersonalEmail) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Personal Email] field.")
                Return False
            End If

            ' Gender was normalised by GetCellDataGndr when the row was read, so this checks the
            ' converted value.
            If Not ValidGender(R.Gender) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Gender Type] field. Should be either M, F or U.")
                Return False
            End If


            If Not ValidEnrolementType(R.EnrolmentType) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid or missing [Enrolment Type] field.")
                Return False
            End If

            'Can be 0 to 40 chars
            If Not ValidString(R.GroupName, 0, 40, "^[a-zA-Z0-9][A-Za-z0-9#$%:_@\\\s=!/'\(\)\[\]\{\}\?\.\-\+\*\?&""]*$") Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Group Name] field.")
                Return False
            End If

            ' Payment source takes the same limits as group name: up to 40 characters, starting
            ' with a letter or digit.
            If Not ValidString(R.PaymentSource, 0, 40, "^[a-zA-Z0-9][A-Za-z0-9#$%:_@\\\s=!/'\(\)\[\]\{\}\?\.\-\+\*\?&""]*$") Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Payment Source Name] field.")
                Return False
            End If

            If Not ValidateDate(R.StartDate, False) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Start Date] value.")
                Return False
            End If

            ' Tested against the upper-cased enrolment type from GetRow2013, so a blank start date
            ' is rejected for the listed types.
            If System.Text.RegularExpressions.Regex.IsMatch(R.EnrolmentType, "^AE|WWQE|OPTIN|OTHERS$") AndAlso R.StartDate = "" Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Start Date] is required if [Enrolment Type] is either AE, WWQE, OPTIN or OTHERS.")
                Return False
            End If

            If Not validYesNo(R.IsMemberOverseasNationalAwaitingNINumber) Then
                AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Is Member Overseas National Awaiting NI Number] field.")
                Return False
            End If

            If R.NINumber = "" And R.IsMemberOverseasNationalAwaitingNINumber = "" Then
                AddExc(E, EC, GetID(SF, R, Ri), "[Is Member Overseas National Awaiting NI Number] is required if no [NI Number] has been supplied.")
                Return False
            End If


        End If
    End Function

    ''' <summary>
    ''' Every output array grows by one slot per employer group, and slot k in each array describes
    ''' the same group. The returned array holds one empty string per group.
    ''' </summary>
    Protected Overrides Function GenerateXML2013(ByVal DC As AlveNia.DataConnection, ByRef RS() As NESTAERows, ByRef RC As Integer, ByRef FN() As String, ByRef FullPaths() As String, ByRef NoRecs As Long(), ByRef ERefs() As String, ByRef UID() As String, ByRef Pwd() As String, ByRef NSRID As Long(), ByVal SubTyp As String, ByRef OwnerID As Long(), ByRef EmpNames() As String, ByVal UseGlblUser As Boolean, ByVal GlblUser As String, ByVal UseGlblPwd As Boolean, ByVal GlblPwd As String) As String()
        SetProgrBar("Generating Submissions")
        GenerateXML2013 = Nothing
        Dim e As New VELROLIXDataClasses.Encryptor
        Dim NAEFolder As String = NESTAEFolder
        ' A timestamped subfolder is made only when a base folder is set and at least one group
        ' exists; a trailing backslash is added first if missing.
        If NAEFolder <> "" And Col.Count > 0 Then
            If Not NAEFolder.EndsWith("\") Then NAEFolder = NAEFolder & "\"
            NAEFolder = GetDir(NAEFolder, Format(Now, "yyyyMMdd HHmmss"))
        End If
        For Each ID As IDS In Col.Values
            Dim k As Integer = 0
            ' The first group gets k = 0 because the result is still Nothing. After two groups
            ' UBound is 1, so the third group gets k = 2.
            If GenerateXML2013 IsNot Nothing Then k = UBound(GenerateXML2013) + 1
            ReDim Preserve GenerateXML2013(k)
            GenerateXML2013.SetValue("", k)
            ReDim Preserve FN(k)
            FN(k) = ""
            ReDim Preserve FullPaths(k)
            ReDim Preserve NoRecs(k)
            ' U is the last index into ID.ID, so the row count is U + 1; for example, U = 4 means
            ' five rows.
            NoRecs(k) = ID.U + 1
            ReDim Preserve ERefs(k)
            ERefs(k) = ID.NESTEmployerRef
            ReDim Preserve EmpNames(k)
            EmpNames(k) = ID.NESTEmployerName
            ReDim Preserve UID(k)
            ReDim Preserve Pwd(k)
            ReDim Preserve OwnerID(k)
            ReDim Preserve NSRID(k)

            Dim xu As Long = 0
            ' xu receives the owner id, which is kept in OwnerID(k) and also used to create the
            ' submission record.
            GetNESTUserDets(e, ERefs(k), UID(k), Pwd(k), xu, UseGlblUser, GlblUser, UseGlblPwd, GlblPwd)
            OwnerID(k) = xu

            NSRID(k) = DC.CreateNESTSubmissionRec(xu, SubTyp)
            ' FN(k) was blanked above and is filled in here, since its length is read on the next
            ' line.
            Dim NextFile As String = NextFileName(NAEFolder, "NESTAE", ID.NESTEmployerRef, FN(k))
            ' With no folder configured, the folder is taken from the first file's path by cutting
            ' off its name. For example, "D:\Out\f.xml" with name "f.xml" leaves "D:\Out\", which
            ' later groups reuse.
            If NAEFolder = "" Then NAEFolder = Mid(NextFile, 1, Len(NextFile) - Len(FN(k)))
            FullPaths(k) = NextFile
            ' Each employer group gets its own writer, with the XSL set before the document is
            ' started for that employer ref.
            Dim X As New ElriLor.cNEST
            X.XSLFile = m_xslfile
            X.StartDocEWR(ID.NESTEmployerRef)
            For i As Integer = 0 To ID.U
                IncNestPB("")
                ' ID.ID holds indexes into RS, which is how a group picks out its rows from the
                ' full record array.
                Dim Ri As Integer = ID.ID(i)
                With RS(Ri)
                    X.AddDetailsEWR(.NESTEmployerRef, _
                                  .Title, _
                                  .Forename, _
                                  .Middlename, _
                                  .Surname, _
                                  .DateOfBirth, _
                                  .NINumber, _
                                  .IsNiNumberUnavailable, _
                                  .AlternativeUniqueIdentifyer, _
                                  .Address1, _
                                  .Address2, _
                                  .TownOrCity, _
                                  .County, _
                                  .PostCode, _
                                  .CountryName, _
                                  .WorkEmail, _
                                  .PersonalEmail, _
                                  .Gender, _
                                  .EnrolmentType, _
                                  .GroupName, _
                                  .PaymentSource, _
                                  .StartDate, _
                                  .IsMemberOverseasNationalAwaitingNINumber, _
                                  .UniqueRecordIdentifier)

                    ' The same row goes to the submission record NSRID(k) with its identifier,
                    ' which ties the database rows to the XML rows.
                    DC.AddNESTSubmissionRec(NSRID(k), .Surname, .NINumber, CDecS(.PensionableEarnings), CDecS(.EmployerContribution), CDecS(.MemberContribution), .UniqueRecordIdentifier)
                End With
            Next
            ' The file is written only after all the rows of the group have been added.
            X.CloseFile(NextFile)
        Next

        ' Progress is cleared once after every group's file and records are done.
        ClearProgress()
    End Function
End Class
