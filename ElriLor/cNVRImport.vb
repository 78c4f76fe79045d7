' Imports NINO verification request records from an Excel worksheet or an XML file, or builds them
' from employee records, then validates them, writes them into one or more request XML documents
' and hands those to the submitter. On the spreadsheet path the sheet is saved as CSV, its header
' text is matched to the field list built by LoadFormats (the user is asked through frmColHdrs
' when any header is unmatched), and the rows are parsed into NVRRow values and checked.
' Generation opens one message per payroll or per split group, and CloseFile saves each document
' and records its per-file metadata in the parallel Gen arrays that the submit routines pass on.
' SetRTY must run before generation, because GenBody2013 copies its tax-year values into every
' message header.
Imports VELROLIXBase.ColMatching
Imports VELROLIXBase.General


Public Class cNVRImport
	Inherits VELROLIXBase._IImport
	Public CDGOpen As System.Windows.Forms.OpenFileDialog
	Public MoveNVR As MoveNVR
	Public SubmitStatistics As VELROLIXSubmitter.Misc.SubmitStatistics
	Public MoveReceipt As VELROLIXSubmitter.Misc.MoveReceipt
	Public NextFileName As NextFileName
	Public LoadPRData As LoadPRData
	''' <summary>
	''' Holds "OfficeNo/PayeRef" from the last XML file read by ImportGlobal, or "" when either part
	''' was missing; GetEmpDets gives this value to every XML row as its PAYEREF.
	''' </summary>
	Private m_Loaded_XML_EmpRefTaxOff As String = ""
	''' <summary>
	''' GenIRMark, GenClass, GenMinDt, GenMaxDt, GenOffRef, GenOffNo, Stats and RecCount are
	''' parallel arrays with one slot per generated file, in file order. CloseFile resizes them to
	''' match the file list, and both SubmitXML overloads copy them into the submitter.
	''' </summary>
	Public GenIRMark() As String
	Public GenClass() As String
	Public GenMinDt() As String
	Public GenMaxDt() As String
	Public GenOffRef() As String
	Public GenOffNo() As String
	Public Stats() As VELROLIXSubmitter.SubmitterStats
	Public RecCount() As Long
	Public SenderID As String
	''' <summary>
	''' Worksheet index passed to Worksheets(Sheet) when the workbook is opened.
	''' </summary>
	Public Sheet As Integer
	''' <summary>
	''' One employee record as loaded from a sheet, XML or the data connection. Every field is text,
	''' including the birth date. PRID is the payroll ID resolved from PAYEREF through
	''' PayrollIDLookup.
	''' </summary>
	Public Structure NVRRow
		Public PRID As String
		Public PAYEREF As String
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
		Public EtPayId As String
	End Structure
	Public ReadOnly Property Loaded_XML_EmpRefTaxOff() As String
		Get
			Loaded_XML_EmpRefTaxOff = m_Loaded_XML_EmpRefTaxOff
		End Get
	End Property
	''' <summary>
	''' Reads the employer reference from the request root node. For example, office "123" and ref
	''' "AB456" give "123/AB456"; if either part is empty the stored value becomes "" so GetPRID
	''' cannot match a half reference.
	''' </summary>
	Private Sub ImportGlobal(ByVal Nd As Xml.XmlNode)
		Dim Off As String = ImportXML.GetXMLVal(Nd, "EmpRefs/OfficeNo")
		Dim Ref As String = ImportXML.GetXMLVal(Nd, "EmpRefs/PayeRef")

		If Off <> "" And Ref <> "" Then
			m_Loaded_XML_EmpRefTaxOff = Off & "/" & Ref
		Else
			m_Loaded_XML_EmpRefTaxOff = ""
		End If

	End Sub
	''' <summary>
	''' Builds Rows from stored employees rather than a file, one row per entry in EmpID and in the
	''' same order. GetRow(Employee) does not assign PAYEREF or PRID, so those stay unset in these
	''' rows.
	''' </summary>
	Public Sub LoadRows(ByVal DC As AlveNia.DataConnection, ByVal prID As Long, ByVal EmpID() As Long)
		Dim RS() As NVRRow = Nothing
		Me.RC = 0
		Me.RC = UBound(EmpID) + 1
		ReDim RS(RC - 1)
		For i = 0 To UBound(EmpID)
			RS(i) = GetRow(DC.GetEmployee(prID, EmpID(i)))
		Next i
		Rows = RS
	End Sub

	''' <summary>
	''' RTY and PerEnd are written by SetRTY and read by GenBody2013 for every message header; until
	''' SetRTY runs they hold Nothing.
	''' </summary>
	Dim RTY As String
	Dim PerEnd As String
	Dim relatedTaxYear As String
	Dim mretDate As String
	Public Rows() As NVRRow = Nothing
	''' <summary>
	''' Record count paired with Rows; the generation and submit methods use it as the number of
	''' valid entries in Rows.
	''' </summary>
	Public RC As Long
	Public PayrollIDLookup As Generic.Dictionary(Of String, String)

	''' <summary>
	''' Count of entries in DCols. LoadFormats resets it to zero and AddFrmt advances it through its
	''' ByRef argument.
	''' </summary>
	Private Shadows DC As Integer
	''' <summary>
	''' Spreadsheet headers in discovery order, with SC as their count. Each entry keeps its 1-based
	''' Excel column and the DCols index it matched (FID, -1 when unmatched).
	''' </summary>
	Private SCols() As VELROLIXBase.SpreadsheetCols
	Private SC As Integer
	''' <summary>
	''' Maps each field key to its DCols index; the GetCellData functions look it up to find where a
	''' field sits in a CSV row.
	''' </summary>
	Private Keys As Collection
	''' <summary>
	''' Zero-based CSV field index of the include/exclude column, -1 when no such header has been
	''' found. It is only set while still negative, and LoadSSColsHdr does not reset it, so a value
	''' found by an earlier import stays in place.
	''' </summary>
	Public HSCol As Integer = -1
	''' <summary>
	''' When True, each row's PAYE reference is read and mapped to a payroll ID, and Validate2013
	''' requires both.
	''' </summary>
	Public UsePR As Boolean
	''' <summary>
	''' When True, AutoSub submits every file without the IRmark check.
	''' </summary>
	Public BypassCheck As Boolean = False

	''' <summary>
	''' These properties store nothing themselves; each reads and writes the matching member of the
	''' shared Properties object, so changing one affects every other user of Properties.
	''' </summary>
	Public Property AppDataPath() As String
		Get
			Return Properties.AppDataPath
		End Get
		Set(ByVal Value As String)
			Properties.AppDataPath = Value
		End Set
	End Property
	Public Property APP_REF() As String
		Get
			Return Properties.APP_REF
		End Get
		Set(ByVal Value As String)
			Properties.APP_REF = Value
		End Set
	End Property
	Public Property IsVista() As Boolean
		Get
			Return Properties.IsVista
		End Get
		Set(ByVal Value As Boolean)
			Properties.IsVista = Value
		End Set
	End Property
	Public Property SubTyp() As String
		Get
			Return Properties.SubTyp
		End Get
		Set(ByVal Value As String)
			Properties.SubTyp = Value
		End Set
	End Property
	Public Property NVRFolder() As String
		Get
			Return Properties.NVRFolder
		End Get
		Set(ByVal Value As String)
			Properties.NVRFolder = Value
		End Set
	End Property
	Public Property PRODNM() As String
		Get
			Return Properties.PRODNM
		End Get
		Set(ByVal Value As String)
			Properties.PRODNM = Value
		End Set
	End Property
	Public Property PRODVER() As String
		Get
			Return Properties.PRODVER
		End Get
		Set(ByVal Value As String)
			Properties.PRODVER = Value
		End Set
	End Property

	Public Property SetYearFlag() As Boolean
		Get
			Return Properties.SetYearFlag
		End Get
		Set(ByVal Value As Boolean)
			Properties.SetYearFlag = Value
		End Set
	End Property
	Public Property CurrentTaxYearStartDate() As Date
		Get
			Return Properties.CurrentTaxYearStartDate
		End Get
		Set(ByVal Value As Date)
			Properties.CurrentTaxYearStartDate = Value
		End Set
	End Property

	''' <summary>
	''' Rebuilds the target field list in a fixed order. Because DC restarts at zero and Keys is
	''' recreated, each import starts with a fresh field-to-index mapping. Birthdate is registered
	''' through AddDFrmt, which is how GetDateCols later finds it for date formatting.
	''' </summary>
	Private Sub LoadFormats()
		DC = 0
		Keys = New Collection
		AddFrmt(DCols, DC, Keys, "PAYEREF", "PAYE Ref")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.NINO", "NINO")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Ttl", "Title")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Fore1", "Forename 1")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Fore2", "Forename 2")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Initials", "Initials")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Name.Sur", "Surname")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line1", "Address 1")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line2", "Address 2")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line3", "Address 3")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.Line4", "Address 4")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.UKPostcode", "Postcode")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Address.ForeignCountry", "Country")
		AddDFrmt(DCols, DC, Keys, "EmployeeDetails.BirthDate", "Birthdate")
		AddFrmt(DCols, DC, Keys, "EmployeeDetails.Gender", "Gender")
		AddFrmt(DCols, DC, Keys, "Employment.PayId", "PayID")
	End Sub

	''' <summary>
	''' Opens the workbook read-only, records every non-blank row-1 header, saves the sheet as CSV
	''' at FileProps.CSVFileName and returns that path in CF and the used-row count (header row
	''' included) in NR. Date and currency columns are reformatted before the save so that the CSV
	''' holds them as text in the expected form.
	''' </summary>
	Private Sub LoadSSColsHdr(ByRef F As String, ByRef CF As String, ByRef NR As Long)
		Dim xlApp As Microsoft.Office.Interop.Excel.Application = Nothing
		Dim xlBook As Microsoft.Office.Interop.Excel.Workbook = Nothing
		Dim xlSheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing

		Try
			Dim C As Integer = 1

			xlApp = New Microsoft.Office.Interop.Excel.Application
			xlBook = xlApp.Workbooks.Open(F, , True)
			xlSheet = xlBook.Worksheets(Sheet)

			' The progress maximum allows roughly two steps per row, one while loading and one
			' while validating.
			Me.IncPBMax((xlSheet.UsedRange.Rows.Count * 2) - 1)

			SC = 0
			For C = 1 To xlSheet.UsedRange.Columns.Count
				If xlSheet.Cells(1, C).text <> "" Then
					Dim HCol As String = xlSheet.Cells(1, C).text
					' The first header that equals Properties.UCheckIncludeCol, once spaces are
					' removed and letters uppercased, becomes the include column and is not added
					' as a data column. For example, "Include Col" is compared as "INCLUDECOL".
					If Me.HSCol < 0 AndAlso Replace(UCase(HCol), " ", "") = Properties.UCheckIncludeCol Then
						Me.HSCol = C - 1
					Else
						AddSSCol(HCol, C)
					End If
				End If
			Next C
			NR = xlSheet.UsedRange.Rows.Count

			CF = FileProps.CSVFileName

			FormatDateSSCol(xlSheet, GetDateCols(DCols, SCols))
			FormatCurrSSCol(xlSheet, GetCurrCols(DCols, SCols))

			Call xlSheet.Activate()
			xlSheet.SaveAs(CF, Microsoft.Office.Interop.Excel.XlFileFormat.xlCSV)
			xlSheet = Nothing

			xlBook.Close(False)
			xlBook = Nothing

			xlApp.Quit()
		Catch Ex As Exception
			If Not xlSheet Is Nothing Then xlSheet = Nothing
			If Not xlBook Is Nothing Then
				xlBook.Close(False)
				xlBook = Nothing
			End If
			If Not xlApp Is Nothing Then
				xlApp.Quit()
				xlApp = Nothing
			End If
			Throw New Exception(Ex.Message, Ex)
		End Try
	End Sub
	''' <summary>
	''' Appends a header to SCols and, if GetColID finds a matching field, points that field at it.
	''' SrcCol stores the SCols index, not the Excel column. For example, if "NINO" is the second
	''' recorded header and sits in Excel column 3, the NINO field gets SrcCol 1, and SCols(1).ColId
	''' is 3.
	''' </summary>
	Private Sub AddSSCol(ByRef N As String, ByRef Col As Integer)
		ReDim Preserve SCols(SC)
		SCols(SC) = New VELROLIXBase.SpreadsheetCols
		SCols(SC).Nm = N
		SCols(SC).ColId = Col
		SCols(SC).FID = VELROLIXBase.ColMatching.GetColID(DCols, N)
		If SCols(Me.SC).FID > -1 Then
			DCols(SCols(Me.SC).FID).SrcName = N
			DCols(SCols(Me.SC).FID).SrcCol = Me.SC
		End If
		SC += 1
	End Sub
	''' <summary>
	''' Shows the collected exceptions in a list dialog, or, when they go to a file, shows only a
	''' count message and only if Verbose is set. The message uses the plural for any count other
	''' than 1.
	''' </summary>
	Private Sub DispExceptions(ByVal Es() As VELROLIXBase.Exceptions, ByVal EC As Integer)
		If Not FPS_ExceptionsToFile Then
			Dim Frm As New frmExc
			Dim L As ListViewItem
			Dim Cnt As Integer

			Frm.Text = "   NINO Verification Request Exceptions"

			Frm.lvExcs.Items.Clear()
			For Cnt = 0 To EC - 1
				L = Frm.lvExcs.Items.Add(Es(Cnt).R)
				L.Text = Es(Cnt).R
				L.SubItems.Add(Es(Cnt).Msg)
			Next Cnt
			Frm.ShowDialog()
		Else
			' Display a message informing the user that exceptions have occurred...
			If Verbose Then
				Dim M As New System.Text.StringBuilder

				M.AppendFormat("{0} Exception{1} have been found.  Please see ""{2}"" for details.", EC, IIf(EC = 1, "", "s"), FPS_ExceptionsFile)

				MsgBox(M.ToString, MsgBoxStyle.Exclamation, "   Exceptions Have Occurred")
			End If
		End If
	End Sub

	''' <summary>
	''' Loads and validates a sheet or XML file into Me.Rows without submitting. It returns True
	''' only when there are no exceptions. Validation2013 adds an exception when there are no rows,
	''' so an empty sheet also returns False.
	''' </summary>
	Public Function ProcessSheet2013(ByVal File As String, ByVal IsXML As Boolean) As Boolean
		If IsXML Then
			Return ProcessXML2013(File)
		Else
			Dim Ret As Boolean = False
			Dim CSVFile As String
			Dim Form As frmColHdrs
			Dim DoProcess As Boolean
			Dim NR As Long
			Dim Rows() As NVRRow
			Dim Exs() As VELROLIXBase.Exceptions
			Dim EC As Integer

			InitPB(True)
			CSVFile = ""
			RC = 0
			Rows = Nothing
			Exs = Nothing
			Form = New frmColHdrs
			Application.DoEvents()

			LoadFormats()

			' Header matching must come before PerfectMatch and PopLists, which read the SCols and
			' DCols state it fills.
			LoadSSColsHdr(File, CSVFile, NR)
			IncPB()

			DoProcess = True
			If Not PerfectMatch() Then
				PopLists(Form)
				Form.Ref = Me

				Form.ShowDialog()
				DoProcess = Form.IsOK
			End If
			IncPB()

			If DoProcess Then
				Dim NOBR As Integer = 0
				' NOBR comes back as the number of skipped rows that precede the first kept row.
				' Validation2013 adds it so that reported row numbers line up with the sheet.
				Call GetData2013(CSVFile, Rows, RC, Exs, EC, NR, NOBR)
				IncPB()

				' Does the user want the exceptions in a text file or on screen?
				If FPS_ExceptionsToFile Then
					' The exceptions file is created before validation runs, so it exists for the
					' exceptions that validation reports.
					Me.CreateFile(File)
				End If
				Call Validation2013(Rows, RC, Exs, EC, False, NOBR)
				If EC > 0 Then
					DispExceptions(Exs, EC)
				Else
					Me.Rows = Rows
					Ret = True
				End If
			End If

			Keys = Nothing
			' Deletes the temporary CSV on every non-throwing path, including a cancelled pairing
			' dialog and failed validation.
			Kill(CSVFile)

			Return Ret
		End If
	End Function




	''' <summary>
	''' Generates the XML files for the current Rows and RC under payroll PI without submitting. It
	''' returns their file names, and Conts receives their XML contents in the same order.
	''' </summary>
	Public Function GenerateFile(ByRef PI As Integer, Optional ByRef Conts() As String = Nothing) As String()
		MoveNVR()

		Dim FileNames() As String = Nothing

		Conts = Nothing

		Conts = GenerateXML2013(Rows, RC, PI, FileNames)
		IncPB()
		Return FileNames
	End Function
	''' <summary>
	''' Writes one file per payroll ID in PI, using only the rows whose PRID equals that ID.
	''' SubRC(j) receives the number of rows written for PI(j); a payroll with no matching rows
	''' still produces a file, with a count of 0.
	''' </summary>
	Public Function GenerateFileForMulitPayroll(ByRef PI() As String, ByRef RC As Integer, ByRef conts() As String, ByRef SubRC() As Integer, ByVal NoRC() As Long) As String()
		MoveNVR()
		Dim FileNames() As String = Nothing
		conts = GenerateXML2013MultiPayrolls(Rows, RC, PI, FileNames, True, SubRC, NoRC)
		Return FileNames

	End Function

	''' <summary>
	''' Generates files for the current Rows and submits them only when IsFileToLarge reports none
	''' too large. The warning uses the single-file wording when exactly one file was generated.
	''' </summary>
	Public Function SubmitData2013(ByRef PI As Integer, Optional ByRef RF() As String = Nothing) As Boolean
		Dim Ret As Boolean = False

		MoveNVR()

		RF = Nothing
		Dim XML() As String = Nothing
		Dim FN() As String = Nothing
		XML = GenerateXML2013(Rows, RC, PI, FN)
		IncPB()
		If Not IsFileToLarge(NVRFolder, FN) Then
			' Submit the XML Data
			SubmitXML(XML, FN, RC, RF)
			Ret = True
		Else
			If UBound(FN) = 0 Then
				MsgBox("The file to be submitted is too large.  The file can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.Exclamation, "   Submission to Goverment Gateway")
			Else
				MsgBox("One or more of the files to be submitted is too large.  The files can be split into multiple submissions via the Advanced Settings.", MsgBoxStyle.Exclamation, "   Submission to Goverment Gateway")
			End If
		End If

		Return Ret
	End Function

	''' <summary>
	''' Runs the whole spreadsheet path interactively: pick a .xls file, match columns, load,
	''' validate, and then either show exceptions or generate and submit. It works on local Rows and
	''' RC, so Me.Rows and Me.RC are left unchanged.
	''' </summary>
	Public Sub ProcessFile2013(ByRef PI As Integer, Optional ByRef RF() As String = Nothing)
		Dim XMLConts, FileNames As String()
		Dim CSVF As String
		Dim Form As frmColHdrs
		Dim DoProcess As Boolean
		Dim NR As Long
		Dim RC As Integer
		Dim Rows() As NVRRow
		Dim Exs() As VELROLIXBase.Exceptions
		Dim EC As Integer

		InitPB(False)
		RF = Nothing
		ReDim XMLConts(0)
		ReDim FileNames(0)
		CSVF = ""
		XMLConts(0) = ""
		FileNames(0) = ""
		Rows = Nothing
		Exs = Nothing
		Form = New frmColHdrs
		Dim ExcScrn As New frmExc

		With CDGOpen
			.Filter = "Excel SpreadSheet|*.xls"
			.FilterIndex = 0
			.Title = "Select Spreadsheet"

			' When the dialog is cancelled no CSV is created, so nothing is deleted.
			If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
				IncPB()
				LoadFormats()
				IncPB()
				LoadSSColsHdr(.FileName, CSVF, NR)
				IncPB()

				DoProcess = True
				If Not PerfectMatch() Then
					PopLists(Form)
					Form.Ref = Me

					Form.ShowDialog()
					DoProcess = Form.IsOK
				End If
				IncPB()

				If DoProcess Then
					Dim NOBR As Integer = 0
					Call GetData2013(CSVF, Rows, RC, Exs, EC, NR, NOBR)

					IncPB()

					' Does the user want the exceptions in a text file or on screen?
					If FPS_ExceptionsToFile Then
						Me.CreateFile(.FileName)
					End If
					Call Validation2013(Rows, RC, Exs, EC, False, NOBR)
					IncPB()

					If EC > 0 Then
						ExcScrn.Text = "   NINO Verification Request Exceptions"

						ExcScrn.lvExcs.Items.Clear()
						For I As Integer = 0 To EC - 1
							Dim L As ListViewItem = ExcScrn.lvExcs.Items.Add(Exs(I).R)
							L.Text = Exs(I).R
							L.SubItems.Add(Exs(I).Msg)
						Next I
						ExcScrn.ShowDialog()
					Else
						MoveNVR()
						XMLConts = GenerateXML2013(Rows, RC, PI, FileNames)

						IncPB()

						SubmitXML(XMLConts, FileNames, RC, RF)

						IncPB()
					End If
				End If
				Kill(CSVF)
			End If
		End With

		Keys = Nothing
	End Sub
	''' <summary>
	''' Configures a submitter with the per-file metadata from the latest generation and submits the
	''' saved files in FN. Receipt file names are returned in RecF as soon as any file succeeds;
	''' otherwise RecF is left as it was.
	''' </summary>
	Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByRef RC As Integer, Optional ByRef RecF() As String = Nothing)
		Dim SubComp As New VELROLIXSubmitter.cSubmit
		Dim StatRem As String = "Report Type: NINO Verification Request" & vbNewLine & "No Records: " & RC
		Dim RecFils() As String = Nothing

		SubComp.DOCDESC = "NVR"
		SubComp.AppPath = AppDataPath
		SubComp.RegPath = APP_REF
		SubComp.Sender = Me.SenderID
		SubComp.SubTyp = Me.SubTyp
		SubComp.IsVista = Me.IsVista

		' Sizes the correlation ID array to one slot per file.
		ReDim SubComp.CorrID(UBound(FN))


		SubComp.ComsFldr = Properties.XMLComsFldr("NVR")
		SubComp.GenClass = Me.GenClass
		SubComp.GenIRMark = Me.GenIRMark
		SubComp.GenMaxDt = Me.GenMaxDt
		SubComp.GenMinDt = Me.GenMinDt
		SubComp.GenOffNo = Me.GenOffNo
		SubComp.GenOffRef = Me.GenOffRef
		SubComp.Stats = Me.Stats

		Dim B() As Boolean = SubComp.HMRCSubmitXML(Me.SubmitStatistics, Me.MoveReceipt, Properties.SubServer, NVRFolder, FN, StatRem, "NVR", RecFils, False)

		If Array.Exists(B, AddressOf IsTrue) Then
			RecF = RecFils
		End If
	End Sub
	''' <summary>
	''' Fills the pairing dialog. Each field row carries its DCols index in its Tag, and its second
	''' column carries the current source header name with the SCols index as that subitem's Tag.
	''' Unmatched headers are listed with their SCols index as item data. GetResData reads these
	''' same tags back.
	''' </summary>
	Private Sub PopLists(ByRef frm As frmColHdrs)
		Dim LI As ListViewItem
		Dim C As Integer

		frm.lvPairings.Items.Clear()
		For C = 0 To DC - 1
			LI = frm.lvPairings.Items.Add(DCols(C).Nm)
			With LI
				.Text = DCols(C).Nm
				.Tag = CStr(C)
				If DCols(C).SrcCol >= 0 Then
					.SubItems.Add(DCols(C).SrcName)
				Else
					.SubItems.Add("")
				End If
				.SubItems.Item(1).Tag = CStr(DCols(C).SrcCol)
			End With
		Next C

		frm.lstH.Items.Clear()
		For C = 0 To SC - 1
			If SCols(C).FID < 0 Then
				Dim P As Object = frm.lstH.Items.Count
				With frm.lstH.Items
					.Insert(P, SCols(C).Nm)
				End With
				Compatibility.VB6.SetItemData(frm.lstH, P, C)
			End If
		Next C
	End Sub

	''' <summary>
	''' Reads the CSV made by LoadSSColsHdr. The first ReadFields call consumes the header row; each
	''' later row that passes ValidRow is appended to R. Skipped rows advance the progress bar by 2
	''' because they never reach validation, while kept rows advance it by 1 here and by 1 more in
	''' Validation2013.
	''' </summary>
	Private Sub GetData2013(ByRef N As String, ByRef R() As NVRRow, ByRef RC As Integer, ByRef E() As VELROLIXBase.Exceptions, ByRef EC As Integer, ByVal NR As Long, ByRef NOBR As Integer)
		On Error GoTo L0

		Dim F As New FileIO.TextFieldParser(N, GetFileEncoding(N))
		Dim CRw As Integer = NR
		Dim Rw As NVRRow
		Dim Flds() As String

		F.TextFieldType = FileIO.FieldType.Delimited
		F.SetDelimiters(",")
		If Not F.EndOfData Then
			Flds = F.ReadFields
		End If

		RC = 0
		EC = 0

		Lbl.Text = "Loading: NINO Verification Request"
		Lbl.Refresh()
		Dim foundOneLine As Boolean = False
		NOBR = 0
		Do While Not F.EndOfData
			Lbl.Refresh()
			CRw = F.LineNumber
			Flds = F.ReadFields

			If ValidRow(Flds) Then
				foundOneLine = True
				Rw = GetRow(Flds)

				Lbl.Refresh()
				Lbl.Text = "Loading: NINO Verification Request: Record - " & RC + 1 & " of " & NR
				Lbl.Refresh()

				ReDim Preserve R(RC)
				R(RC) = Rw
				RC += 1

				IncPB()
			Else
				' Only rows skipped before the first kept row are counted, which gives the offset
				' from the header to the first record.
				If foundOneLine = False Then
					NOBR += 1
				End If
				IncPB(2)
			End If
			Lbl.Refresh()
		Loop
		F.Close()
		F = Nothing
		Exit Sub

' Closes the parser before raising the same error again, so the CSV file is released for the
' caller.
L0:
		If Not F Is Nothing Then
			F.Close()
			F = Nothing
		End If
		Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpFile, Err.HelpContext)
	End Sub

	''' <summary>
	''' Validates every row and adds the row label to each exception. Sheet rows are numbered from 2
	''' (row 1 holds headers) plus OfSet, XML rows from 1; for example, index 0 with two leading
	''' blank rows is reported as sheet row 4. With no exceptions and no rows, one "No Records"
	''' exception is added.
	''' </summary>
	Public Sub Validation2013(ByVal R() As NVRRow, ByVal RC As Long, ByRef E() As VELROLIXBase.Exceptions, ByRef EC As Integer, ByVal IsXML As Boolean, ByVal OfSet As Integer)
		For i As Long = 0 To RC - 1
			Call Validate2013(R(i), i + IIf(IsXML, 1, 2) + OfSet, E, EC, IsXML)
			Lbl.Text = "Validation: NINO Verification Request: Record - " & i + 1 & " of " & RC
			Lbl.Refresh()
			IncPB()
			Lbl.Refresh()
		Next i

		If EC = 0 And RC = 0 Then
			Call AddExc(E, EC, 0, "No Records To Be Submitted")
		End If
	End Sub

	Private Function GetRow(ByVal Emp As VELROLIXDataClasses.Employee) As NVRRow
		Dim N As New NVRRow

		N.EDNINO = Emp.NINO
		N.EDTtl = Emp.Ttl
		N.EDFore1 = Emp.Fore1
		N.EDFore2 = Emp.Fore2
		N.EDInitials = Emp.Initials
		N.EDSur = Emp.Sur
		N.EDAddLine1 = Emp.Line1
		N.EDAddLine2 = Emp.Line2
		N.EDAddLine3 = Emp.Line3
		N.EDAddLine4 = Emp.Line4
		N.EDAddUKPostcode = Emp.UKPostcode
		N.EDAddForeignCountry = Emp.ForeignCountry
		N.EDBirthDate = Emp.BirthDate
		N.EDGender = Emp.Gender
		N.EtPayId = Emp.PayId
		Return N
	End Function
	''' <summary>
	''' Builds a row from CSV fields through the column mapping; fields with no mapped column come
	''' back as "". The NINO is uppercased and padded, and the gender is uppercased so that
	''' validation sees one case.
	''' </summary>
	Private Function GetRow(ByVal Flds() As String) As NVRRow
		Dim RW As NVRRow

		If Me.UsePR Then
			RW.PAYEREF = GetCellData(Flds, "PAYEREF")
			RW.PRID = Me.GetPRID(RW.PAYEREF)
		Else
			RW.PAYEREF = ""
			RW.PRID = ""
		End If
		RW.EDNINO = GetCellDataN(Flds, "EmployeeDetails.NINO")
		RW.EDTtl = GetCellData(Flds, "EmployeeDetails.Name.Ttl")
		RW.EDFore1 = GetCellData(Flds, "EmployeeDetails.Name.Fore1")
		RW.EDFore2 = GetCellData(Flds, "EmployeeDetails.Name.Fore2")
		RW.EDInitials = GetCellData(Flds, "EmployeeDetails.Name.Initials")
		RW.EDSur = GetCellData(Flds, "EmployeeDetails.Name.Sur")
		RW.EDAddLine1 = GetCellData(Flds, "EmployeeDetails.Address.Line1")
		RW.EDAddLine2 = GetCellData(Flds, "EmployeeDetails.Address.Line2")
		RW.EDAddLine3 = GetCellData(Flds, "EmployeeDetails.Address.Line3")
		RW.EDAddLine4 = GetCellData(Flds, "EmployeeDetails.Address.Line4")
		RW.EDAddUKPostcode = GetCellData(Flds, "EmployeeDetails.Address.UKPostcode")
		RW.EDAddForeignCountry = GetCellData(Flds, "EmployeeDetails.Address.ForeignCountry")
		RW.EDBirthDate = GetCellDataDt(Flds, "EmployeeDetails.BirthDate")
		RW.EDGender = UCase(GetCellData(Flds, "EmployeeDetails.Gender"))
		RW.EtPayId = GetCellData(Flds, "Employment.PayId")

		Return RW
	End Function
	''' <summary>
	''' Resolves the field key to its DCols entry, then SrcCol to an SCols entry, whose 1-based
	''' ColId minus 1 is the CSV index. Short rows and whitespace-only cells both yield "".
	''' </summary>
	Private Function GetCellDataDt(ByVal Flds() As String, ByVal N As String) As String
		Dim Ret As String = ""
		Dim CD As Long
		Dim F As VELROLIXBase.ColMatching.Frmts

		CD = Keys.Item(UCase(N))
		F = DCols(CD)

		If F.SrcCol >= 0 Then
			If (SCols(F.SrcCol).ColId - 1) < Flds.Length Then
				Ret = Flds(SCols(F.SrcCol).ColId - 1)
			End If
		End If

		If Trim(Ret) = "" Then Ret = ""
		Return Ret
	End Function
	Private Function GetCellData(ByVal Flds() As String, ByVal N As String) As String
		Dim Ret As String = ""
		Dim CD As Long
		Dim F As VELROLIXBase.ColMatching.Frmts

		CD = Keys.Item(UCase(N))
		F = DCols(CD)

		If F.SrcCol >= 0 Then
			If (SCols(F.SrcCol).ColId - 1) < Flds.Length Then
				Ret = Flds((SCols(F.SrcCol).ColId) - 1)
			End If
		End If

		If Trim(Ret) = "" Then Ret = ""
		Return Ret
	End Function
	''' <summary>
	''' The NINO is uppercased and passed through PadString with width 9 and a space; whitespace is
	''' not trimmed to "" here as it is in GetCellData.
	''' </summary>
	Private Function GetCellDataN(ByVal Flds() As String, ByVal N As String) As String
		Dim Ret As String = ""
		Dim CD As Long
		Dim F As VELROLIXBase.ColMatching.Frmts
		Dim A As Integer

		CD = Keys.Item(UCase(N))
		F = DCols(CD)

		If F.SrcCol >= 0 Then
			A = SCols(F.SrcCol).ColId - 1
			If A < Flds.Length Then
				Ret = UCase(Flds(A))
			End If
		End If

		Return PadString(Ret, 9, " ")
	End Function

	''' <summary>
	''' Runs every check and records each failure, so one row can yield several exceptions; the
	''' return value is False if any check failed. The row label comes from GetID, which adds the
	''' NINO and name only when SF is True (the XML path).
	''' </summary>
	Private Function Validate2013(ByRef R As NVRRow, ByRef Ri As Integer, ByRef E() As VELROLIXBase.Exceptions, ByRef EC As Integer, Optional ByVal SF As Boolean = False) As Boolean
		Dim Valid As Boolean = True

		If UsePR Then
			If R.PAYEREF = "" Then
				AddExc(E, EC, GetID(SF, R, Ri), "Missing [PAYE Ref] field.")
				Valid = False
			End If
			If R.PRID = "" And R.PAYEREF <> "" Then
				AddExc(E, EC, GetID(SF, R, Ri), "The supplied [PAYE Ref] field does not match with any of the stored PAYE refs.")
				Valid = False
			End If
		End If

		If Not ValidNINO(R.EDNINO) Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [NI Number] field.")
			Valid = False
		End If
		If Not ValidString(R.EDTtl, 0, 35, "H", "^[A-Za-z].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Title] field.")
			Valid = False
		End If
		If Not ValidString(R.EDFore1, 0, 35, "D", "^[A-Za-z].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Forename 1] field.")
			Valid = False
		End If
		If Not ValidString(R.EDFore2, 0, 35, "D", "^[A-Za-z].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Forename 2] field.")
			Valid = False
		End If
		If Not ValidString(R.EDInitials, 0, 5, "", "^[A-Za-z][A-Za-z ]*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Initials] field.")
			Valid = False
		End If
		If Not ValidString(R.EDSur, 1, 35, "D", "^[A-Za-z].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Surname] field.")
			Valid = False
		End If

		' With every name field optional on its own, this check requires at least one forename or
		' the initials.
		If R.EDFore1 = "" And R.EDFore2 = "" And R.EDInitials = "" Then
			AddExc(E, EC, GetID(SF, R, Ri), "Either employee [Forename] or [Initials] are required.")
			Valid = False
		End If


		If Not ValidString(R.EDAddLine1, 0, 35, "G", "^[A-Za-z0-9].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 1] field.")
			Valid = False
		End If
		If Not ValidString(R.EDAddLine2, 0, 35, "G", "^[A-Za-z0-9].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 2] field.")
			Valid = False
		End If
		If Not ValidString(R.EDAddLine3, 0, 35, "G", "^[A-Za-z0-9].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 3] field.")
			Valid = False
		End If
		If Not ValidString(R.EDAddLine4, 0, 35, "G", "^[A-Za-z0-9].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Address 4] field.")
			Valid = False
		End If
		If Not ValidString(R.EDAddUKPostcode, 0, 10, "B", "^[^ ].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Postcode] field.")
			Valid = False
		End If
		If Not ValidString(R.EDAddForeignCountry, 0, 35, "G", "^[A-Za-z].*$") Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Country] field.")
			Valid = False
		End If

		If R.EDAddUKPostcode <> "" And R.EDAddForeignCountry <> "" Then
			AddExc(E, EC, GetID(SF, R, Ri), "Please only supply one of [UK Post Code] or [Non UK Country].")
			Valid = False
		End If

		If Not ValidateFCAL(R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, R.EDAddForeignCountry) Then
			AddExc(E, EC, GetID(SF, R, Ri), "At least 2 address lines are required if [Country] is supplied.")
			Valid = False
		End If

		If Not ValidateAddNINO(R.EDAddLine1, R.EDAddLine2, R.EDAddLine3, R.EDAddLine4, R.EDNINO, 2) Then
			AddExc(E, EC, GetID(SF, R, Ri), "At least 2 address lines are required if [NI Number] is not supplied.")
			Valid = False
		End If


		' The birth-date checks are nested: the range checks run only on a parsable date, and the
		' gender is checked only when the date passes both its format and value checks.
		If Not ValidateDateString(R.EDBirthDate, False) Then
			AddExc(E, EC, GetID(SF, R, Ri), "[Birth Date] is not in correct date format")
			Valid = False
		Else
			If Not ValidateDate(R.EDBirthDate, True) Then
				AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.")
				Valid = False
			Else
				If Not ValidateGender(R.EDGender) Then
					AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Gender] value.")
					Valid = False
				End If
				If Not ValidateDateMax(R.EDBirthDate, Now) Then
					AddExc(E, EC, GetID(SF, R, Ri), "The [Birth Date] field must be before the current date.")
					Valid = False
				End If

				If Not ValidateDateMin(R.EDBirthDate, Now, 130) Then
					AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Birth Date] value. The birth date must be within the last 130 years.")
					Valid = False
				End If
			End If
		End If


		If Not ValidString(R.EtPayId, 0, 35, Properties.RE_PCString) Then
			AddExc(E, EC, GetID(SF, R, Ri), "Invalid [Pay ID] field.")
			Valid = False
		End If

		Return Valid
	End Function

#Region "2013: XML Generation"
	''' <summary>
	''' Scans every row once for each payroll ID, adding the rows whose PRID equals it as text.
	''' PI(J) is converted to an Integer for OpenObj, so the IDs must be numeric text.
	''' </summary>
	Private Function GenerateXML2013MultiPayrolls(ByRef RS() As NVRRow, ByRef RC As Integer, ByRef PI() As String, ByRef FN() As String, ByRef AddPI As Boolean, ByRef SubRC() As Integer, ByVal NoRC() As Long) As String()
		Dim Ret() As String = Nothing
		Dim I As Integer
		Dim J As Integer
		Dim K As Integer
		For J = 0 To UBound(PI)
			K = 0
			Dim O As HmrcRtiXml.NinoVerificationMessage = OpenObj(PI(J))
			Dim pSStat As New VELROLIXSubmitter.SubmitterStats(O.HMRCOfficeRef, O.HMRCOfficeNo)
			For I = 0 To RC - 1
				If PI(J) = RS(I).PRID Then
					O.AddEmploymee2013(RS(I).EDNINO, RS(I).EDTtl, RS(I).EDFore1, RS(I).EDFore2, RS(I).EDInitials, RS(I).EDSur, RS(I).EDAddLine1, RS(I).EDAddLine2, RS(I).EDAddLine3, RS(I).EDAddLine4, RS(I).EDAddUKPostcode, RS(I).EDAddForeignCountry, RS(I).EDBirthDate, RS(I).EDGender, RS(I).EtPayId)
					pSStat.Inc("")
					K = K + 1
				End If
			Next

			ReDim Preserve SubRC(J)
			SubRC(J) = K
			Me.CloseFile(O, FN, Ret, True, pSStat)
			O = Nothing
		Next
		Return Ret
	End Function
	''' <summary>
	''' Example of the split: RC = 250 with 100 records per file closes files after indexes 99 and
	''' 199, and the final CloseFile writes the last 50. The check skips the last index, so with RC
	''' = 200 no empty file follows the second one. With splitting off, or RC = 0, exactly one file
	''' is written.
	''' </summary>
	Private Function GenerateXML2013(ByRef RS() As NVRRow, ByRef RC As Integer, ByRef PI As Integer, Optional ByRef FN() As String = Nothing) As String()
		' This function separates the list into required groups (for optimum file size) and
		' generates an XML file for each group.  The function then returns
		' the XML contents of the files to the calling procedure
		Dim MaxPerFile As Integer = RC
		Dim CurRowFl As Integer
		Dim Ret() As String = Nothing

		If Properties.SplitFiles Then
			MaxPerFile = Properties.RecordsPerFile
		End If

		Dim nNVR As HmrcRtiXml.NinoVerificationMessage = OpenObj(PI)
		Dim pSStat As New VELROLIXSubmitter.SubmitterStats(nNVR.HMRCOfficeRef, nNVR.HMRCOfficeNo)
		For CurRowFl = 0 To RC - 1
			' Add the employee to the file
			nNVR.AddEmploymee2013(RS(CurRowFl).EDNINO, RS(CurRowFl).EDTtl, RS(CurRowFl).EDFore1, RS(CurRowFl).EDFore2, RS(CurRowFl).EDInitials, RS(CurRowFl).EDSur, RS(CurRowFl).EDAddLine1, RS(CurRowFl).EDAddLine2, RS(CurRowFl).EDAddLine3, RS(CurRowFl).EDAddLine4, RS(CurRowFl).EDAddUKPostcode, RS(CurRowFl).EDAddForeignCountry, RS(CurRowFl).EDBirthDate, RS(CurRowFl).EDGender, RS(CurRowFl).EtPayId)
			pSStat.Inc("")
			' Does it need to be closed??
			If CurRowFl < (RC - 1) Then
				If (CurRowFl + 1) Mod MaxPerFile = 0 Then
					Me.CloseFile(nNVR, FN, Ret, True, pSStat)
					nNVR = OpenObj(PI)
					pSStat = New VELROLIXSubmitter.SubmitterStats(nNVR.HMRCOfficeRef, nNVR.HMRCOfficeNo)
				End If
			End If
		Next CurRowFl
		CloseFile(nNVR, FN, Ret, True, pSStat)
		nNVR = Nothing
		Return Ret
	End Function
	''' <summary>
	''' Every message starts from a fresh object whose header is already filled for payroll PI, so
	''' each split file carries the full header.
	''' </summary>
	Private Function OpenObj(ByVal PI As Integer) As HmrcRtiXml.NinoVerificationMessage
		Dim Ret As HmrcRtiXml.NinoVerificationMessage

		Ret = New HmrcRtiXml.NinoVerificationMessage
		Ret.Init()

		GenBody2013(Ret, PI)

		Return Ret
	End Function
	''' <summary>
	''' Finishes the document, adds one slot to Ret and FN, saves the file and stores its metadata
	''' at the same index in every Gen array. NextFileName returns the full path and puts the bare
	''' name in FN(Cnt). When NVRFolder is empty it is taken as the path minus that name, for
	''' example "Out\NVR1.xml" minus "NVR1.xml" gives "Out\".
	''' </summary>
	Private Sub CloseFile(ByVal xmlObj As HmrcRtiXml.NinoVerificationMessage, ByRef FN() As String, ByRef Ret() As String, ByVal AddPI As Boolean, ByVal StatRec As VELROLIXSubmitter.SubmitterStats)
		Dim N As String
		Dim Cnt As Integer = 0

		xmlObj.EndDocument(Properties.MaxFileSize)


		If Not Ret Is Nothing Then
			Cnt = UBound(Ret) + 1
		End If
		' Ret Nothing means this is the first file, so Cnt is 0; after this step each array has
		' Cnt + 1 entries, matching the file list.
		ReDim Preserve Ret(Cnt)
		Ret(Cnt) = ""

		ReDim Preserve FN(Cnt)
		FN(Cnt) = ""

		N = NextFileName("NVR", xmlObj.PayRollName, FN(Cnt))
		If NVRFolder = "" Then
			NVRFolder = Mid(N, 1, Len(N) - Len(FN(Cnt)))
		End If

		Ret(Cnt) = xmlObj.XML
		If AddPI Then
			MoveNVR()
			xmlObj.SaveWithSS(N, "NVR.xsl")
		Else
			xmlObj.Save(N)
		End If

		ReDim Preserve GenClass(Cnt)
		GenClass(Cnt) = xmlObj.GenClass

		ReDim Preserve GenIRMark(Cnt)
		GenIRMark(Cnt) = xmlObj.GenIRMArk

		ReDim Preserve GenMinDt(Cnt)
		GenMinDt(Cnt) = xmlObj.GenMinDate

		ReDim Preserve GenMaxDt(Cnt)
		GenMaxDt(Cnt) = xmlObj.GenMaxDate

		ReDim Preserve GenOffNo(Cnt)
		GenOffNo(Cnt) = xmlObj.GenHMRCOffNo

		ReDim Preserve GenOffRef(Cnt)
		GenOffRef(Cnt) = xmlObj.GenHMRCOffRef

		ReDim Preserve Stats(Cnt)
		Stats(Cnt) = StatRec

		ReDim Preserve RecCount(Cnt)
		RecCount(Cnt) = StatRec.RC
	End Sub
	''' <summary>
	''' Loads the sender, office, payroll and contact details for prID through LoadPRData and copies
	''' them, with the product and service settings and the tax year values from SetRTY, onto the
	''' message. StartDoc2013 is called after every header property has been assigned.
	''' </summary>
	Private Sub GenBody2013(ByRef obj As HmrcRtiXml.NinoVerificationMessage, ByRef prID As Integer)
		Dim PayRoll As String = ""
		Dim OffRef As String = ""
		Dim SndName As String = ""
		Dim SndPass As String = ""
		Dim OffNo As String = ""
		Dim SchRef As String = ""
		Dim FCSur As String = ""
		Dim FCFor1 As String = ""
		Dim Extra1 As String = ""
		Dim Extra2 As String = ""
		Dim Extra3 As String = ""
		Dim Extra4 As String = ""
		Dim Extra5 As String = ""
		Dim FCFor2 As String = ""
		Dim FCTtl As String = ""
		Dim FCTel As String = ""
		Dim senderType As String = ""

		LoadPRData(prID, SndName, SndPass, OffRef, OffNo, PayRoll, SchRef, Extra1, Extra2, Extra3, Extra4, Extra5, FCTtl, FCFor1, FCFor2, FCSur, FCTel, senderType, "", "", "")

		obj.SenderType = senderType
		obj.SndrName = SndName
		obj.SndrPassword = SndPass
		obj.HMRCOfficeRef = OffRef
		obj.HMRCOfficeNo = OffNo

		obj.PayRollName = PayRoll
		obj.TaxRef = SchRef
		obj.URI = Properties.VENDORID
		obj.PROD = Me.PRODNM
		obj.VER = Me.PRODVER

		obj.TS = Properties.SERVSTAT

		obj.TESTINLIVE = Properties.TESTINLIVE

		obj.TIMESTAMP = Properties.TIMESTAMP

		obj.PeriodEnd = PerEnd

		obj.DocumentNS = Properties.NVRNS

		obj.ContTtl = FCTtl
		obj.ContFore1 = FCFor1
		obj.ContFore2 = FCFor2
		obj.ContSur = FCSur
		obj.ContTelNo = FCTel

		obj.RelatedTaxYear = RTY

		obj.StartDoc2013()
	End Sub
#End Region

	''' <summary>
	''' Finds the 5 April that ends the tax year containing retDate. For 10/06/2013, 5/4/2013 is
	''' earlier, so the end is 5/4/2014, RTY becomes "13-14" and PerEnd "5/4/2014". For 01/03/2013
	''' the end stays 5/4/2013 and RTY is "12-13". CDate parses retDate under the current culture.
	''' </summary>
	Public Sub SetRTY(ByRef retDate As String)
		Dim YE As Date
		Dim YEStr As String
		Dim StrtDate As Date
		mretDate = retDate


		YE = CDate(retDate)
		StrtDate = DateSerial(CDate(retDate).Year, 4, 5)

		If StrtDate < YE Then
			StrtDate = DateAdd(DateInterval.Year, 1, StrtDate)
		End If

		YEStr = Format(StrtDate, "dd/MM/yyyy")

		YE = StrtDate

		StrtDate = DateAdd(DateInterval.Year, -1, YE)

		RTY = Format(StrtDate, "yy") & "-" & Format(YE, "yy")
		PerEnd = Format(YE, "dd/M/yyyy")
		relatedTaxYear = YEStr
	End Sub

	''' <summary>
	''' Reads the pairing dialog's result back into the mapping. All existing links are cleared
	''' first, then each field gets the SCols index stored in its subitem tag, or -1 when its
	''' pairing text is blank. SCols FID values stay at -1 after this.
	''' </summary>
	Public Overrides Sub GetResData(ByRef lv As System.Windows.Forms.ListView)
		Dim I As Integer
		Dim D1, D2 As Integer

		For I = 0 To SC - 1
			SCols(I).FID = -1
		Next I

		For I = 0 To DC - 1
			DCols(I).SrcCol = -1
			DCols(I).SrcName = ""
		Next I

		For I = 0 To lv.Items.Count - 1
			D1 = Val(lv.Items.Item(I).Tag)
			D2 = -1
			If lv.Items.Item(I).SubItems.Count > 0 AndAlso lv.Items.Item(I).SubItems.Item(1).Text <> "" Then
				D2 = Val(lv.Items.Item(I).SubItems.Item(1).Tag)
			End If

			DCols(D1).SrcName = lv.Items.Item(I).SubItems.Item(1).Text
			DCols(D1).SrcCol = D2
		Next I
	End Sub
	''' <summary>
	''' True only when every recorded header matched a field; fields with no header do not affect
	''' the result and simply read as "".
	''' </summary>
	Private Function PerfectMatch() As Boolean
		Dim PM As Boolean = True
		Dim I As Integer

		For I = 0 To SC - 1
			If SCols(I).FID = -1 Then
				PM = False
				Exit For
			End If
		Next I
		Return PM
	End Function

	''' <summary>
	''' A row is kept when it has at least one non-empty field and, when an include column exists,
	''' SToB accepts its value. A row too short to reach that column is judged on "".
	''' </summary>
	Private Function ValidRow(ByVal Fld() As String) As Boolean
		Dim Valid As Boolean = False

		If Not Fld Is Nothing Then
			For I As Integer = 0 To UBound(Fld)
				If Not Fld(I) = "" Then
					Valid = True
					Exit For
				End If
			Next I
		End If

		If Valid AndAlso HSCol > -1 Then
			Dim S As String = ""

			If HSCol <= UBound(Fld) Then
				S = Fld(HSCol)
			End If
			Valid = SToB(S)
		End If

		Return Valid
	End Function

	''' <summary>
	''' Accepts either a full GovTalk envelope or a bare NINOverificationRequest root. The employer
	''' reference is read once from the root, and every Employee node becomes a row. Load failures
	''' become a single exception with an empty row label.
	''' </summary>
	Private Function ProcessXML2013(ByVal File As String) As Boolean
		Dim Ret As Boolean = False
		Dim Rows() As NVRRow
		Dim E As String
		Dim Exs() As VELROLIXBase.Exceptions
		Dim EC As Integer

		InitPB(True)
		Rows = Nothing
		E = ""
		Exs = Nothing
		EC = 0
		Me.RC = 0

		If FPS_ExceptionsToFile Then
			Me.CreateFile(File)
		End If

		Dim XMLDC As New Xml.XmlDocument

		If Not LoadXMLObj(XMLDC, File, _
		"//GovTalkMessage/Body/IRenvelope/NINOverificationRequest", "//NINOverificationRequest", _
		True, E) Then
			Call AddExc(Exs, EC, "", "Error Loading File" & IIf(E <> "", " - " & E, ""))
		Else
			Dim NodeL As System.Xml.XmlNodeList

			If XMLDC.SelectSingleNode("//NINOverificationRequest") Is Nothing Then
				NodeL = XMLDC.SelectNodes("//GovTalkMessage/Body/IRenvelope/NINOverificationRequest/Employee")
				ImportGlobal(XMLDC.SelectSingleNode("//GovTalkMessage/Body/IRenvelope/NINOverificationRequest"))
			Else
				NodeL = XMLDC.SelectNodes("//NINOverificationRequest/Employee")
				ImportGlobal(XMLDC.SelectSingleNode("//NINOverificationRequest"))
			End If

			' RC first holds the node count to size the progress bar, then is reset to 0 so that
			' LoadXMLRow2013 can rebuild it while appending.
			Me.RC = NodeL.Count
			Me.IncPBMax(RC * 2) ' One for "Add" & one for validation...

			' No need to go any further if no records have been found
			If RC <> 0 Then
				Me.RC = 0

				For I As Integer = 0 To NodeL.Count - 1
					Lbl.Text = "Loading: NINO Verification Request: Record - " & I + 1 & " of " & NodeL.Count
					Lbl.Refresh()

					' Create a Row & add the node...
					Call LoadXMLRow2013(NodeL.Item(I), Rows, I + 1, Me.RC, Exs, EC)

					' Increment the Progress Bar
					IncPB()
				Next I
			End If

			Call Validation2013(Rows, Me.RC, Exs, EC, True, 0)
			PB.value = PB.Maximum
		End If

		If EC > 0 Then
			DispExceptions(Exs, EC)
		Else
			Me.Rows = Rows
			Ret = True
		End If

		Return Ret
	End Function
	''' <summary>
	''' Appends one parsed Employee node to RS and advances RC through its ByRef argument.
	''' </summary>
	Private Sub LoadXMLRow2013(ByRef N As System.Xml.XmlNode, ByRef RS() As NVRRow, ByVal Ri As Long, ByRef RC As Integer, ByRef E() As VELROLIXBase.Exceptions, ByRef EC As Integer)
		Dim R As New NVRRow

		' Initialise the structure
		InitR(R)

		' Get the employee data
		GetEmpDets(N, R)

		' Add to the array
		ReDim Preserve RS(RC)
		RS(RC) = R
		RC += 1
	End Sub
	Private Sub InitR(ByRef R As NVRRow)
		' EMPLOYEE DETAILS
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
		R.EtPayId = ""
	End Sub
	''' <summary>
	''' GetXMLVals returns the repeated Fore and Line elements in document order, padded to the
	''' requested count, so S(1) and S(3) can be indexed without a length check. PAYEREF and PRID
	''' are left untouched when UsePR is off.
	''' </summary>
	Private Sub GetEmpDets(ByVal N As Xml.XmlNode, ByRef R As NVRRow)
		Dim S() As String = Nothing

		If Me.UsePR Then
			R.PAYEREF = Loaded_XML_EmpRefTaxOff
			R.PRID = Me.GetPRID(R.PAYEREF)
		End If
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
		R.EtPayId = ""

		R.EDNINO = ImportXML.GetXMLVal(N, "EmployeeDetails/NINO")

		R.EDTtl = ImportXML.GetXMLVal(N, "EmployeeDetails/Name/Ttl")
		S = ImportXML.GetXMLVals(N, "EmployeeDetails/Name/Fore", 2)
		R.EDFore1 = S(0)
		R.EDFore2 = S(1)
		R.EDInitials = ImportXML.GetXMLVal(N, "EmployeeDetails/Name/Initials")
		R.EDSur = ImportXML.GetXMLVal(N, "EmployeeDetails/Name/Sur")

		S = ImportXML.GetXMLVals(N, "EmployeeDetails/Address/Line", 4)
		R.EDAddLine1 = S(0)
		R.EDAddLine2 = S(1)
		R.EDAddLine3 = S(2)
		R.EDAddLine4 = S(3)

		R.EDAddUKPostcode = ImportXML.GetXMLVal(N, "EmployeeDetails/Address/UKPostcode")
		R.EDAddForeignCountry = ImportXML.GetXMLVal(N, "EmployeeDetails/Address/ForeignCountry")

		R.EDBirthDate = ImportXML.GetXMLVal(N, "EmployeeDetails/BirthDate")

		R.EDGender = ImportXML.GetXMLVal(N, "EmployeeDetails/Gender")

		R.EtPayId = ImportXML.GetXMLVal(N, "Employment/PayId")
	End Sub

	''' <summary>
	''' With SF set, the row label becomes "row: NINO-name". The name is the title, the forenames
	''' (or the initials when there is no forename) and the surname, joined by spaces. For example,
	''' Ri 7, NINO "X", initials "J K" and surname "Y" give "7: X-J K Y"; with no name or NINO the
	''' label is just "7".
	''' </summary>
	Public Function GetID(ByVal SF As Boolean, ByVal R As NVRRow, ByVal Ri As Integer) As String
		Dim Rw As String = Ri

		If SF Then
			Dim N As String = R.EDNINO
			Dim S As String = R.EDTtl
			If R.EDFore1 <> "" Or R.EDFore2 <> "" Then
				If R.EDFore1 <> "" Then
					S = S & IIf(S <> "", " ", "") & R.EDFore1
				End If
				If R.EDFore2 <> "" Then
					S = S & IIf(S <> "", " ", "") & R.EDFore2
				End If
			ElseIf R.EDInitials <> "" Then
				S = S & IIf(S <> "", " ", "") & R.EDInitials
			End If
			If R.EDSur <> "" Then
				S = S & IIf(S <> "", " ", "") & R.EDSur
			End If
			Dim tID As String = N
			If S <> "" Then
				tID = tID & IIf(tID <> "", "-", "") & S
			End If
			If tID <> "" Then
				Rw = Rw & ": " & tID
			End If
		End If

		Return Rw
	End Function
	''' <summary>
	''' The lookup uses the uppercased reference, so it does not depend on the case in the file. A
	''' missing dictionary or key gives "", which Validate2013 reports as an unmatched PAYE ref.
	''' </summary>
	Public Function GetPRID(ByVal Ref As String) As String
		Dim Ret As String = ""

		If Not Me.PayrollIDLookup Is Nothing AndAlso PayrollIDLookup.ContainsKey(UCase(Ref)) Then
			Ret = Me.PayrollIDLookup.Item(UCase(Ref))
		End If

		Return Ret
	End Function
	''' <summary>
	''' Submits generated files without prompts. If the IRmark check fails but reports flagged
	''' files, only the files flagged in RI are resubmitted; their senders are kept and their SubRC
	''' counts summed. KeepFlagged cuts the Gen arrays down to the same subset so that they still
	''' line up with the files.
	''' </summary>
	Public Sub AutoSub(ByVal XMLFile() As String, ByVal XMLConts() As String, ByVal S() As String, ByVal SubRC() As Integer, ByVal AutoClose As Boolean)
		If XMLFile Is Nothing Then Exit Sub

		Dim RI() As Boolean = Nothing
		Dim Cnt As Integer = 0


		' Check IRmarks if required
		If BypassCheck OrElse ValidateIRMarks1("NVR", True, NVRFolder, XMLFile, GenIRMark, RI, Cnt, Nothing, Nothing) Then
			' Perform Submission
			SubmitXML(XMLConts, XMLFile, S, RC, AutoClose)
		Else
			' No need to carry out Submission if the file has already been sent...
			If Cnt > 0 Then
				If Not RI Is Nothing Then
					Dim F() As String = Nothing
					Dim C() As String = Nothing
					Dim M As Long = 0
					Dim SR() As String = Nothing
					Dim SR1 As Integer = 0

					For I As Integer = 0 To UBound(RI)
						If RI(I) Then
							ReDim Preserve F(M) : F(M) = XMLFile(I)
							ReDim Preserve C(M) : C(M) = XMLConts(I)
							ReDim Preserve SR(M) : SR(M) = S(I)
							SR1 += SubRC(I)
							M += 1
						End If
					Next I

					' Ensure only those files which have not been submitted before are submitted...
					If M > 0 Then
						KeepFlagged(RI, GenClass, GenIRMark, GenMinDt, GenMaxDt, GenOffNo, GenOffRef, Stats)
						SubmitXML(C, F, SR, SR1, AutoClose)
					End If
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' Submits the XML contents directly, with one sender per file in S. Unlike the other overload,
	''' it sets Submitted only when every file succeeded.
	''' </summary>
	Private Sub SubmitXML(ByRef xml() As String, ByRef FN() As String, ByVal S() As String, ByVal fRC As Long, ByVal CloseScreen As Boolean)
		Dim SubComp As New VELROLIXSubmitter.cSubmit
		Dim StatRem As String = "Report Type: NINO Verification Request" & vbNewLine & "No Records: " & fRC
		Dim RecFils() As String = Nothing

		SubComp.ComsFldr = Properties.XMLComsFldr("NVR")
		SubComp.AppPath = AppDataPath
		SubComp.RegPath = APP_REF
		SubComp.DOCDESC = "NVR"
		SubComp.SubTyp = Me.SubTyp
		SubComp.IsVista = Me.IsVista
		SubComp.Senders = S
		ReDim SubComp.CorrID(UBound(FN))

		SubComp.GenClass = Me.GenClass
		SubComp.GenIRMark = Me.GenIRMark
		SubComp.GenMaxDt = Me.GenMaxDt
		SubComp.GenMinDt = Me.GenMinDt
		SubComp.GenOffNo = Me.GenOffNo
		SubComp.GenOffRef = Me.GenOffRef
		SubComp.Stats = Me.Stats

		Dim B() As Boolean = SubComp.HMRCSubmitXMLString(Me.SubmitStatistics, Me.MoveReceipt, Properties.SubServer, xml, NVRFolder, FN, StatRem, "NVR", RecFils, CloseScreen)

		If MyBase.IsAllTrue(B) Then Submitted = True
	End Sub
End Class
