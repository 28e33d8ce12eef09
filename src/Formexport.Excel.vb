' Exports the form's data table to a spreadsheet XML report and hands it to an external list
' generator, with helpers for numbering and line-wrapping text. A double-click on a template in
' the Vorlagen list picks a free Report file name in Folder_TempOS, fills it through Exp_LG, then
' writes csp.ini and Attributes.xml before starting lg.exe, so the launched program finds both
' files ready. getName resolves the selected template to a file path for both that launch and the
' right-click open. Most routines use On Error Resume Next, so a failing statement is skipped and
' the routine carries on.
Imports System.IO
Imports System.Data.OleDb
Imports System.Environment
Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.Xml
Partial Friend Class Formexport
	Inherits System.Windows.Forms.Form

#Region "export LG"
	''' <summary>
	''' Advances the shared counters expZeile, expBuchstabe and expIndex, which persist between
	''' calls. With PlusWert 0 the digit steps 0 to 9 and then rolls into the next letter; past "Z"
	''' (90) the row number rises and the letter resets to "A". E.g. 12, "A", 9 gives "0012B0". A
	''' non-zero PlusWert jumps that many rows and resets to "A0", so 12 with PlusWert 2 gives
	''' "0014A0".
	''' </summary>
	Private Function GAEB_BlattNr(Optional ByVal PlusWert As Integer = 0) As String
		On Error Resume Next
		If PlusWert = 0 Then
			expIndex += 1
			If expIndex > 9 Then expBuchstabe += 1 : expIndex = 0
			If expBuchstabe > 90 Then expZeile += 1 : expBuchstabe = Asc("A") : expIndex = 0
		Else
			expZeile += PlusWert : expBuchstabe = Asc("A") : expIndex = 0
		End If
		Return Format(expZeile, "0000") & Chr(expBuchstabe) & expIndex
	End Function
	''' <summary>
	''' Splits nInfo into pieces of at most nZeichen characters after turning line breaks into
	''' spaces and trimming. The returned array always starts with an empty element, so real pieces
	''' begin at index 1.
	''' </summary>
	Private Function GAEB_InfoZeile(ByVal nInfo As String, ByVal nZeichen As Integer, ByVal nSubID As Integer) As Array
		On Error Resume Next

		Dim _Return() = {""}
		If IsNothing(nInfo) Then nInfo = ""
		If InStr(nInfo, vbCrLf, CompareMethod.Text) > 0 Then nInfo = Replace(nInfo, vbCrLf, " ", 1, -1, CompareMethod.Text)
		If InStr(nInfo, vbLf & vbCr, CompareMethod.Text) > 0 Then nInfo = Replace(nInfo, vbLf & vbCr, " ", 1, -1, CompareMethod.Text)
		If InStr(nInfo, vbCr, CompareMethod.Text) > 0 Then nInfo = Replace(nInfo, vbCr, " ", 1, -1, CompareMethod.Text)
		If InStr(nInfo, vbLf, CompareMethod.Text) > 0 Then nInfo = Replace(nInfo, vbLf, " ", 1, -1, CompareMethod.Text)
		nInfo = nInfo.Trim
		If nInfo <> "" Then
			While nInfo <> ""
				'--> nInfo kleiner als Zeichen
				If nInfo.Length <= nZeichen Then
					ReDim Preserve _Return(UBound(_Return) + 1)
					_Return(UBound(_Return)) = nInfo
					nInfo = ""
				Else
					Dim j As Integer
					Dim i As Integer
					' When the field chosen by nSubID - 100 equals field 9, the text is broken at
					' the rightmost operator or space within nZeichen characters.
					If expFields(nSubID - 100) = expFields(9) Then
						Dim bTrenner As Boolean = False
						' Scans backwards from nZeichen. An operator starts the next piece, so it
						' is kept, while a space is dropped. E.g. "12 + 345 * 6789" with nZeichen
						' 10 finds "*" at 10, giving "12 + 345 " and then "* 6789".
						For j = nZeichen To 1 Step -1
							If Mid(nInfo, j, 1) = "+" Or Mid(nInfo, j, 1) = "-" Or _
							 Mid(nInfo, j, 1) = "*" Or Mid(nInfo, j, 1) = "/" Then
								ReDim Preserve _Return(UBound(_Return) + 1)
								_Return(UBound(_Return)) = Microsoft.VisualBasic.Left(nInfo, j - 1)
								nInfo = Microsoft.VisualBasic.Right(nInfo, Len(nInfo) - j + 1).Trim
								bTrenner = True
								Exit For
							ElseIf Mid(nInfo, j, 1) = " " Then
								ReDim Preserve _Return(UBound(_Return) + 1)
								_Return(UBound(_Return)) = Microsoft.VisualBasic.Left(nInfo, j - 1)
								nInfo = Microsoft.VisualBasic.Right(nInfo, Len(nInfo) - j).Trim
								bTrenner = True
								Exit For
							End If
						Next j
						' No operator or space within reach, so the piece is cut hard at nZeichen
						' characters.
						If bTrenner = False Then
							ReDim Preserve _Return(UBound(_Return) + 1)
							_Return(UBound(_Return)) = Microsoft.VisualBasic.Left(nInfo, nZeichen)
							nInfo = Microsoft.VisualBasic.Right(nInfo, Len(nInfo) - nZeichen).Trim
						End If
					Else
						' Outside the operator mode both branches cut at exactly nZeichen
						' characters, e.g. "abcdefghijkl" with 5 gives "abcde", "fghij", "kl".
						If InStr(1, nInfo, " ", CompareMethod.Text) = 0 Or InStr(1, nInfo, " ", CompareMethod.Text) >= nZeichen Then
							ReDim Preserve _Return(UBound(_Return) + 1)
							_Return(UBound(_Return)) = Microsoft.VisualBasic.Left(nInfo, nZeichen)
							nInfo = Microsoft.VisualBasic.Right(nInfo, Len(nInfo) - nZeichen).Trim
						Else
							ReDim Preserve _Return(UBound(_Return) + 1)
							_Return(UBound(_Return)) = Microsoft.VisualBasic.Left(nInfo, nZeichen)
							nInfo = Microsoft.VisualBasic.Right(nInfo, Len(nInfo) - nZeichen).Trim
						End If
					End If
				End If
			End While
		End If
		Return _Return
	End Function
	''' <summary>
	''' Writes one header row and one row per record of dt through _ExcelXML, between ExcelxmlSTART
	''' and ExcelxmlENDE. Returns the number of data rows written, or 0 after deleting nfile when
	''' the export did not complete.
	''' </summary>
	Private Function Exp_LG(ByVal nfile As String) As Integer
		Dim anz As Integer = 0
		Dim _Return As String
		Dim i As Integer
		Dim u As Integer
		Dim nRowCount As Integer
		On Error Resume Next

		_Return = ""
		nRowCount = 0

		' Info.Tag keeps the base caption so each progress update can rebuild the text with a
		' fresh percentage.
		Info.Tag = LanguageAttribute(81).ToString
		Info.Text = Info.Tag.ToString & " ..."
		Info.Refresh()

		' The last four characters of nfile (the ".xml" extension) are removed before the name is
		' passed on. If the start fails, anz stays 0 and the file is removed below.
		If _ExcelXML.ExcelxmlSTART(PRGPath, Microsoft.VisualBasic.Left(nfile, nfile.Length - 4), 0, NumbDecimalSep, "syrora GmbH", "Report") Then

			'Header Zeile
			_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelXNEW, "", 0, "")
			For i = 0 To dt.Columns.Count - 1
				' The internal ID columns get fixed header names; every other header takes the
				' column's own name and the cell type of its configured list.
				If dt.Columns(i).ColumnName.ToLower = "ObjGID".ToLower Then
					_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, "ID", 1, "")
				ElseIf dt.Columns(i).ColumnName.ToLower = "ObjParentGID".ToLower Then
					_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, "ParentID", 1, "")
				ElseIf dt.Columns(i).ColumnName.ToLower = "ItemGID".ToLower Then
					_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, "ItemID", 1, "")
				ElseIf dt.Columns(i).ColumnName.ToLower = "ID".ToLower Then
					_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, "DBID", 1, "")
				Else
					' The type lists are "|"-separated names. Wrapping both sides in "|" makes
					' only whole names match, so "Nr" does not match "PosNr".
					If InStr("|" & ColTypeInteger & "|", "|" & dt.Columns(i).ColumnName & "|", CompareMethod.Text) > 0 Then
						_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelLONG, dt.Columns(i).ColumnName, 1, "")
					ElseIf InStr("|" & ColTypeDouble & "|", "|" & dt.Columns(i).ColumnName & "|", CompareMethod.Text) > 0 Then
						_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelDOUB, dt.Columns(i).ColumnName, 1, "")
					Else
						_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, dt.Columns(i).ColumnName, 1, "")
					End If
				End If
			Next i
			_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.ExcelXEND, "", 0, "")

			nRowCount = 0
			For i = 0 To dt.Rows.Count - 1
				' The percentage is taken before nRowCount increases, so the first row shows 0%;
				' with 200 rows the 51st row shows 25%.
				Info.Text = Info.Tag.ToString & " (" & CInt(nRowCount / dt.Rows.Count * 100) & "%)"
				Info.Refresh()
				nRowCount += 1
				_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelXNEW, "", 0, "")
				For u = 0 To dt.Columns.Count - 1
					' The GUI list is checked first, so a column named there is written as text
					' even if it also appears in the integer or double list.
					If InStr("|" & ColTypeGUI & "|", "|" & dt.Columns(u).ColumnName & "|", CompareMethod.Text) > 0 Then
						_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, dt.Rows(i)(u).ToString, 0, "")
					ElseIf InStr("|" & ColTypeInteger & "|", "|" & dt.Columns(u).ColumnName & "|", CompareMethod.Text) > 0 Then
						_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelLONG, dt.Rows(i)(u), 0, "")
					ElseIf InStr("|" & ColTypeDouble & "|", "|" & dt.Columns(u).ColumnName & "|", CompareMethod.Text) > 0 Then
						_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelDOUB, dt.Rows(i)(u), 0, "")
					Else
						_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.excelTEXT, dt.Rows(i)(u).ToString(), 0, "")
					End If
				Next u
				_ExcelXML.ExcelxmlZEILE(_ExcelXML.ExcelZellenTyp.ExcelXEND, "", 0, "")
				anz += 1
			Next i

			' An empty result from ExcelxmlENDE counts as failure and resets anz so the partial
			' file is removed.
			_Return = _ExcelXML.ExcelxmlENDE(PRGPath, True, False)
			If _Return = "" Then
				anz = 0
			End If
		End If

		If anz = 0 Then
			If File.Exists(nfile) Then
				File.Delete(nfile)
			End If
			Return 0
		End If
		Return anz
	End Function
	''' <summary>
	''' Order matters here: the report must exist before csp.ini and Attributes.xml name it, and
	''' both files must be written before lg.exe starts.
	''' </summary>
	Private Sub Vorlagen_MouseDoubleClick(ByVal sender As [Object], ByVal e As System.Windows.Forms.MouseEventArgs) Handles Vorlagen.MouseDoubleClick
		On Error Resume Next
		Dim s As String
		Dim iAnz As Integer
		Dim i As Integer
		Dim _Count As Integer
		Dim cspFolder As String
		tab_00.Focus()
		If Vorlagen.SelectedIndex = -1 Then Exit Sub
		If Vorlagen.Text = "" Then Exit Sub

		s = ""
		If Directory.Exists(Folder_TempOS) = False Then Directory.CreateDirectory(Folder_TempOS)
		' Tries Report.xml, then Report1.xml up to Report99.xml, deleting each. The first name
		' whose file is gone is used, so a file that cannot be deleted simply moves on to the next
		' name.
		For i = 0 To 99
			If i = 0 Then
				s = Folder_TempOS & "\Report.xml"
			Else
				s = Folder_TempOS & "\Report" & i & ".xml"
			End If
			If File.Exists(s) Then
				File.Delete(s)
			End If
			If File.Exists(s) = False Then Exit For
		Next
		' All 100 names are still occupied, so the user is told and nothing is exported.
		If File.Exists(s) Then
			MsgBox(LanguageAttribute(22).ToString & vbNewLine & s, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MuM Interface: " & LanguageAttribute(65))
			Exit Sub
		End If

		' The form is disabled during the export so it cannot be clicked again while rows are
		' written.
		FormDisable()
		iAnz = Exp_LG(s)
		FormEnable()

		If iAnz = 0 Then
			MsgBox(LanguageAttribute(75).ToString, MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "MuM Interface: " & LanguageAttribute(65))
			Exit Sub
		End If

		If File.Exists(s) = True Then
			If File.Exists(Folder_TempOS & "\Attributes.xml") Then File.Delete(Folder_TempOS & "\Attributes.xml")

			' The trailing separator from GetTempPath is removed so appending "\csp.ini" does not
			' give a double backslash.
			cspFolder = System.IO.Path.GetTempPath
			If Microsoft.VisualBasic.Right(cspFolder, 1) = "\" Then cspFolder = Microsoft.VisualBasic.Left(cspFolder, cspFolder.Length - 1)

			' csp.ini is deleted before writing so keys from an earlier run cannot survive.
			If File.Exists(cspFolder & "\csp.ini") Then File.Delete(cspFolder & "\csp.ini")
			INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "Runtime", "")
			INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "autorun", s)
			INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "autovorlage", getName())
			INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "autopfad", Folder_TempOS)
			INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "autoprj", Folder_TempOS & "\Attributes.xml")
			INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "autoref", Folder_TempOS & "\Referenz")

			' Language codes passed on: DE gives 1, FR gives 3, and any other language gives 2.
			If LanguageID.ToLower = "DE".ToLower Then
				INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "autolanguage", "1")
			ElseIf LanguageID.ToLower = "FR".ToLower Then
				INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "autolanguage", "3")
			Else
				INIunicodeDirect.DirectWrite(cspFolder & "\csp.ini", "ListenGenerator", "autolanguage", "2")
			End If

			' Header values come from the csp.ini in LG_Prg, not from the temporary one just
			' written.
			Dim xmlCSP As New INIunicode(LG_Prg & "\csp.ini")
			' q1 and q2 are paired by index: q1 gives the output attribute name and q2 the key
			' read from the Header section, so both lists must keep the same order and length.
			Dim q1 = Split("Name1|Name2|Street|City|Phone|Fax|Email|Web", "|", , CompareMethod.Text)
			Dim q2 = Split("Name|Anschrift|Strasse|Ort|Telefon|Telefax|Email|Internet", "|", , CompareMethod.Text)

			' Encoding.Unicode writes UTF-16, which matches the encoding stated in the XML
			' declaration.
			Dim objWriter As New System.IO.StreamWriter(Folder_TempOS & "\Attributes.xml", False, System.Text.Encoding.Unicode)
			objWriter.WriteLine("<?xml version=""1.0"" encoding=""utf-16"" standalone=""yes""?>")
			objWriter.WriteLine("<attributes>")
			objWriter.WriteLine(" <header>")
			For i = 0 To UBound(q1)
				objWriter.WriteLine("  <attribute" & Format(i + 1, "000") & ">")
				objWriter.WriteLine("   <name>Header_" & q1(i) & "</name>")
				objWriter.WriteLine("   <value>" & XMLSonderZeichen(xmlCSP.WertLesen("Header", q2(i), "", 1024).Trim) & "</value>")
				objWriter.WriteLine("  </attribute" & Format(i + 1, "000") & ">")
			Next
			objWriter.WriteLine("  <image>")
			objWriter.WriteLine("   <name>Header_Image</name>")
			objWriter.WriteLine("   <value>" & XMLSonderZeichen(xmlCSP.WertLesen("Header", "Bild", "", 1024).Trim) & "</value>")
			objWriter.WriteLine("  </image>")
			objWriter.WriteLine(" </header>")
			' The counter restarts so the attributes in the replace section are numbered from 001
			' again, separately from the header section.
			_Count = 0

			objWriter.WriteLine(" <replace>")
			_Count += 1
			objWriter.WriteLine("  <attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine("   <name>" & XMLSonderZeichen("EnviromentUserName") & "</name>")
			objWriter.WriteLine("   <value>" & XMLSonderZeichen(Environment.UserName.Trim) & "</value>")
			objWriter.WriteLine("  </attribute" & Format(_Count, "000") & ">")
			_Count += 1
			objWriter.WriteLine("  <attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine("   <name>" & XMLSonderZeichen("EnviromentMachineName") & "</name>")
			objWriter.WriteLine("   <value>" & XMLSonderZeichen(Environment.MachineName.Trim) & "</value>")
			objWriter.WriteLine("  </attribute" & Format(_Count, "000") & ">")
			_Count += 1
			objWriter.WriteLine("  <attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine("  <name>" & XMLSonderZeichen("EnviromentDateLong") & "</name>")
			' The date and time values use the standard "D", "d", "T" and "t" formats of the
			' current culture.
			objWriter.WriteLine("  <value>" & XMLSonderZeichen(Now.ToString("D")) & "</value>")
			objWriter.WriteLine("  </attribute" & Format(_Count, "000") & ">")
			_Count += 1
			objWriter.WriteLine("  <attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine("  <name>" & XMLSonderZeichen("EnviromentDateShort") & "</name>")
			objWriter.WriteLine("  <value>" & XMLSonderZeichen(Now.ToString("d")) & "</value>")
			objWriter.WriteLine("  </attribute" & Format(_Count, "000") & ">")
			_Count += 1
			objWriter.WriteLine("  <attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine("  <name>" & XMLSonderZeichen("EnviromentTimeLong") & "</name>")
			objWriter.WriteLine("  <value>" & XMLSonderZeichen(Now.ToString("T")) & "</value>")
			objWriter.WriteLine("  </attribute" & Format(_Count, "000") & ">")
			_Count += 1
			objWriter.WriteLine("  <attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine("  <name>" & XMLSonderZeichen("EnviromentTimeShort") & "</name>")
			objWriter.WriteLine("  <value>" & XMLSonderZeichen(Now.ToString("t")) & "</value>")
			objWriter.WriteLine("  </attribute" & Format(_Count, "000") & ">")
			_Count += 1
			objWriter.WriteLine("  <attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine("  <name>" & XMLSonderZeichen("ProjectCode") & "</name>")
			objWriter.WriteLine("  <value>" & XMLSonderZeichen(ProjectCode) & "</value>")
			objWriter.WriteLine("  </attribute" & Format(_Count, "000") & ">")
			_Count += 1
			objWriter.WriteLine("  <attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine("  <name>" & XMLSonderZeichen("ProjectTitle") & "</name>")
			objWriter.WriteLine("  <value>" & XMLSonderZeichen(ProjectTitle) & "</value>")
			objWriter.WriteLine("  </attribute" & Format(_Count, "000") & ">")
			objWriter.WriteLine(" </replace>")
			objWriter.WriteLine("</attributes>")
			objWriter.Close()
			objWriter.Dispose()

			' UseShellExecute starts lg.exe through the shell without waiting for it to finish.
			Dim startInfo As New ProcessStartInfo()
			startInfo.FileName = LG_Prg & "\AddOn\lg.exe"
			startInfo.Arguments = ""
			startInfo.UseShellExecute = True
			startInfo.WindowStyle = ProcessWindowStyle.Normal
			Process.Start(startInfo)
		End If

	End Sub
	''' <summary>
	''' A right-click first selects the item under the pointer, then opens its template in the
	''' spreadsheet application. A click on empty space gives a negative index and nothing is
	''' opened.
	''' </summary>
	Private Sub Vorlagen_MouseDown(ByVal sender As [Object], ByVal e As System.Windows.Forms.MouseEventArgs) Handles Vorlagen.MouseDown
		On Error Resume Next
		Dim s As String

		If e.Button = Windows.Forms.MouseButtons.Right Then
			Dim box As ListBox = CType(sender, ListBox)
			box.SelectedIndex = box.IndexFromPoint(e.X, e.Y)
			If box.SelectedIndex < 0 Then Exit Sub

			s = getName()
			If s <> "" Then

				Dim startInfoOpen As New ProcessStartInfo()
				startInfoOpen.FileName = "excel.exe"
				' The path is quoted so spaces in folder or template names do not split the
				' argument.
				startInfoOpen.Arguments = """" & s & """"
				startInfoOpen.UseShellExecute = True
				startInfoOpen.WindowStyle = ProcessWindowStyle.Normal
				Process.Start(startInfoOpen)

			End If

		End If
	End Sub
	''' <summary>
	''' Looks in LG_Data\PelneLio for the selected name with .xltm, then .xltx, then .xlt, and
	''' returns the first that exists. It returns "" when none exists, which callers must allow for.
	''' </summary>
	Private Function getName() As String
		getName = ""
		On Error Resume Next

		If File.Exists(LG_Data & "\PelneLio\" & Vorlagen.Text & ".xltm") Then
			getName = LG_Data & "\PelneLio\" & Vorlagen.Text & ".xltm"
		ElseIf File.Exists(LG_Data & "\PelneLio\" & Vorlagen.Text & ".xltx") Then
			getName = LG_Data & "\PelneLio\" & Vorlagen.Text & ".xltx"
		ElseIf File.Exists(LG_Data & "\PelneLio\" & Vorlagen.Text & ".xlt") Then
			getName = LG_Data & "\PelneLio\" & Vorlagen.Text & ".xlt"
		End If
	End Function
#End Region
End Class
