' Turns an XML-like long text into an HTML fragment with a style header, and writes embedded
' base64 images to files in a temp folder. Convert_TextLongXML2HTML sets the output folder and
' style settings into fields, then calls AVAimageInfo. AVAimageInfo calls AVAimageExtract, which
' parses the text and walks its nodes through AVAimageKnoten. Each image element becomes an src
' reference, and AVAimageDecodeFile writes its bytes to disk. Folder_Temp and ImageCounter are
' instance state shared by these methods, so the entry method must run before the private ones use
' them.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing.Color
Imports System.Drawing.Font
Imports Microsoft.Win32
Imports System.Xml
Imports System.Reflection
Imports System.Text

Public Class MuMfunction

	''' <summary>
	''' Set on each conversion. It is the base of every image file path and the root that
	''' IsPathInFolder checks against.
	''' </summary>
	Private Folder_Temp As String = ""
	''' <summary>
	''' Reset once per extraction, so image numbers run across the whole document rather than per
	''' nesting level.
	''' </summary>
	Private ImageCounter As Integer
	''' <summary>
	''' These defaults are overwritten only from registry values. Numeric values pass through CInt,
	''' so "10.6" becomes "11" and "10.5" becomes "10".
	''' </summary>
	Private htmlFontFace As String = "Arial"
	Private htmlFontSize As String = "10"
	Private htmlMarginTop As String = "0"
	Private htmlMarginBottom As String = "5"


	Public Function Convert_TextLongXML2HTML(nTextLongXML As String, nID As String, nTmpPath As String) As String
		'<image Name="Zeichnung" Type="image/jpeg" Encoding="base64">iVBOR... </image>
		Dim tmp_Path As String = ""
		Dim TextLongHTML As String = ""
		Dim objREG As New INIRegistry
		Try
			' A registry flag of "1" shows the first 100 characters of input for diagnosis.
			' Registry failures are ignored.
			If objREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", "Debug_Function", "").Trim = "1" Then
				Call MsgBox("ID: " & nID & vbNewLine & "TmpPath: " & nTmpPath & vbNewLine & "TextLongXML: " & Left(nTextLongXML, 100) & "...", MsgBoxStyle.Information + MsgBoxStyle.MsgBoxSetForeground, "ValvoZa Interface: Convert_TextLongXML2HTML")
			End If
		Catch ex As Exception
		End Try

		TextLongHTML = ""
		Try
			Folder_Temp = nTmpPath
			' An unusable nTmpPath falls back to a "PelneLio" folder under the system temp path.
			' If that cannot be created, the result is an empty string.
			If Directory.Exists(Folder_Temp) = False Then
				Folder_Temp = Path.GetTempPath.TrimEnd("\"c)
				Folder_Temp += "\PelneLio"
				If Directory.Exists(Folder_Temp) = False Then
					Call Directory.CreateDirectory(Folder_Temp)
				End If
				If Directory.Exists(Folder_Temp) = False Then
					Return TextLongHTML
				End If
			End If
		Catch ex As Exception
			Return TextLongHTML
		End Try

		Try
			Try
				' Finds the folder holding PelneLio.dll, which gates the registry style settings
				' below. It tries the executing assembly first, then scans every loaded assembly
				' whose location ends with that name.
				tmp_Path = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
			Catch ex As Exception

			End Try
			If tmp_Path = "" OrElse IO.File.Exists(Path.Combine(tmp_Path, "PelneLio.dll")) = False Then
				For Each tmpAssembly In AppDomain.CurrentDomain.GetAssemblies()
					Try
						If tmpAssembly.Location.EndsWith("PelneLio.dll", StringComparison.InvariantCultureIgnoreCase) Then
							tmp_Path = IO.Path.GetDirectoryName(tmpAssembly.Location)
							Exit For
						End If
					Catch ex As Exception
					End Try
				Next
			End If
		Catch ex As Exception

		End Try

		Try
			' Registry style settings apply only when PelneLio.cul is next to the dll. Otherwise
			' the defaults Arial 10pt and margins 0/5pt stay.
			If File.Exists(Path.Combine(tmp_Path, "PelneLio.cul")) = True Then
				Dim tmpVal As String = ""
				tmpVal = objREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", "HTML_FontFace", "").Trim
				If tmpVal <> "" Then htmlFontFace = tmpVal
				tmpVal = objREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", "HTML_FontSize", "").Trim
				If tmpVal <> "" AndAlso IsNumeric(tmpVal) Then htmlFontSize = CInt(tmpVal)
				tmpVal = objREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", "HTML_MarginTop", "").Trim
				If tmpVal <> "" AndAlso IsNumeric(tmpVal) Then htmlMarginTop = CInt(tmpVal)
				tmpVal = objREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\ValvoZa\QTO", "HTML_MarginBottom", "").Trim
				If tmpVal <> "" AndAlso IsNumeric(tmpVal) Then htmlMarginBottom = CInt(tmpVal)
			End If
		Catch ex As Exception
		End Try

		' Null or blank input becomes a non-breaking space, so the output still has content after
		' the style header.
		If IsNothing(nTextLongXML) = True OrElse nTextLongXML.Trim = "" Then
			nTextLongXML = "&nbsp;"
		End If
		TextLongHTML = AVAimageInfo(nTextLongXML, nID)
		Return TextLongHTML
	End Function

	Private Function AVAimageInfo(ByVal xString As String, nID As String) As String
		' Any failing step is skipped, and xRet keeps its last value.
		On Error Resume Next
		Dim xRet As String
		Dim ArrayA As Array
		Dim i As Integer, s2 As String
		Dim Tmp As String, X As Integer, Y As Integer
		Dim LNX2 As Integer, LNY2 As Integer, LNZ2 As String

		xRet = xString
		'Bilddatei heraus filtern
		xRet = AVAimageExtract(xRet, Folder_Temp & "\img" & nID)

		' The style header is prepended after extraction, so the XML parser sees only the caller's
		' text.
		xRet = " <head>" & vbNewLine &
			" <style type=""text/css"">" & vbNewLine &
			"  body {font-size: " & htmlFontSize & "pt;}" & vbNewLine &
			"  body {font-family: " & htmlFontFace & ";}" & vbNewLine &
			"  table {font-size: " & htmlFontSize & "pt;}" & vbNewLine &
			"  table {font-family: " & htmlFontFace & ";}" & vbNewLine &
			"  p {margin-bottom: " & htmlMarginBottom & "pt; margin-top: " & htmlMarginTop & "pt;}" & vbNewLine &
			"  hr {border: none; border-top: 1px dotted #DC143C; background-color: #FFFFFF; height: 1px; margin: 0px 80px 0px 80px;}" & vbNewLine &
			" </style>" & vbNewLine &
			"</head>" & vbNewLine & xRet
		ArrayA = Nothing
		' Removes each ComplTSA/ComplTSB element together with its content, ignoring case. For
		' example, "a<ComplTSA>x</ComplTSA>b" becomes "ab".
		ArrayA = Split("ComplTSA|ComplTSB", "|", , CompareMethod.Text)
		For i = 0 To UBound(ArrayA)
			Do While InStr(xRet, "<" & ArrayA(i).ToString & ">", CompareMethod.Text) > 0
				X = InStr(xRet, "<" & ArrayA(i).ToString & ">", CompareMethod.Text)
				Y = InStr(X + Len("<" & ArrayA(i).ToString & ">"), xRet, "</" & ArrayA(i).ToString & ">", CompareMethod.Text)
				s2 = Mid(xRet, X, (Y - X) + Len("</" & ArrayA(i).ToString & ">")) 'String2Ext
				xRet = Replace(xRet, s2, "", , , CompareMethod.Text)
			Loop
		Next

		' Elemente Infos vorhanden
		Tmp = "<DetailTxt|</DetailTxt|<Text|</Text"
		Tmp += "|<TextComplement|</TextComplement|<ComplCaption|</ComplCaption|<ComplBody|</ComplBody|<ComplTail|</ComplTail"
		' Removes only the tags up to the next ">" and keeps their inner text, so "<Text
		' a=""1"">Hi</Text>" becomes "Hi". Matching is by prefix, so "<Text" also strips
		' "<TextComplement ...>" tags.
		ArrayA = Split(Tmp, "|", , CompareMethod.Text)
		For i = 0 To UBound(ArrayA)
			Do While InStr(xRet, ArrayA(i).ToString, CompareMethod.Text) > 0
				LNX2 = InStr(xRet, ArrayA(i).ToString, CompareMethod.Text)
				LNY2 = InStr((LNX2 + 1), xRet, ">", CompareMethod.Text)
				LNZ2 = Mid(xRet, LNX2, (LNY2 - LNX2) + 1) 'String2Ext
				xRet = Replace(xRet, LNZ2, "", , , CompareMethod.Text)
			Loop
		Next

		' The two spellings are checked in order, and only the first one present is replaced by a
		' rule line.
		If InStr(xRet, "<page></page>", CompareMethod.Text) > 0 Then
			xRet = Replace(xRet, "<page></page>", "<hr>", , , CompareMethod.Text)
		ElseIf InStr(xRet, "<page ></page>", CompareMethod.Text) > 0 Then
			xRet = Replace(xRet, "<page ></page>", "<hr>", , , CompareMethod.Text)
		End If

		AVAimageInfo = xRet

	End Function

	Private Function AVAimageExtract(nText As String, nFile As String) As String
		AVAimageExtract = nText
		Try
			' The file prefix arrives as Folder_Temp\img<ID>. A text without "<image" is returned
			' untouched.
			If InStr(nText, "<image", CompareMethod.Text) > 0 AndAlso nFile.Trim <> "" Then
				ImageCounter = 0
				Dim nxml As New XmlDocument
				nxml.PreserveWhitespace = False
				' The wrapper root lets fragments with several top-level elements parse. A parse
				' failure falls to the Catch, which returns the original text.
				nxml.LoadXml("<?xml version=""1.0"" encoding=""UTF-8""?><Text>" & nText & "</Text>")
				Dim nKnoten As XmlNode = _XML.XML_getNode(nxml, "Text")
				' The "_" separates the ID from the counter, as in img42_001.png.
				AVAimageKnoten(nKnoten, nFile & "_")
				' Returns the inner XML of the wrapper, so the added Text root is dropped again.
				AVAimageExtract = _XML.XML_getValueString(nxml, "Text", _XML.XML_Attribut.InnerXML, "")
			Else
				AVAimageExtract = nText
			End If
		Catch ex As Exception
			AVAimageExtract = nText
		End Try
	End Function

	Private Sub AVAimageKnoten(nNode As XmlNode, nFile As String)
		On Error Resume Next
		' Recurses into every node with children. A rewritten image has no children left, so its
		' former base64 content is not visited.
		For Each knoten As XmlNode In nNode
			If knoten.Name.ToString.ToLower = "Image".ToLower Then
				ImageCounter += 1
				Dim Type1 As String, NAME1 As String
				Dim Align1 As String, Border1 As String, Hspace1 As String, Vspace1 As String, Width1 As String
				Dim Source1 As String
				' <image Name="image01.jpg" Type="image/png" ID="2" Encoding="base64">iVBOR... </image>
				Type1 = Replace(_XML.XML_getAttributString(knoten, "Type", ""), "image/", "", , , CompareMethod.Text)

				' The base64 payload is the element's inner XML, read before RemoveAll clears it.
				Source1 = knoten.InnerXml

				Align1 = _XML.XML_getAttributString(knoten, "align", "")
				Border1 = _XML.XML_getAttributString(knoten, "border", "")
				Hspace1 = _XML.XML_getAttributString(knoten, "hspace", "")
				Vspace1 = _XML.XML_getAttributString(knoten, "vspace", "")
				Width1 = _XML.XML_getAttributString(knoten, "width", "")

				NAME1 = _XML.XML_getAttributString(knoten, "Name", "")

				' For example, nFile "C:\Tmp\img7_", counter 3 and Type "image/png" give
				' "C:\Tmp\img7_003.png".
				Dim nFiledx As String = nFile & Format(ImageCounter, "000") & "." & Type1
				' The containment check gates both deletion and writing. The src attribute is set
				' even when the path falls outside the folder.
				Dim nInFolder As Boolean = IsPathInFolder(nFiledx, Folder_Temp)
				If nInFolder AndAlso File.Exists(nFiledx) Then
					File.Delete(nFiledx)
				End If
				' RemoveAll drops all attributes and content. Only the attributes saved above are
				' written back, and only when non-empty.
				knoten.RemoveAll()
				_XML.XML_setAttributString(knoten, "src", nFiledx.ToLower)
				If NAME1 <> "" Then
					_XML.XML_setAttributString(knoten, "title", NAME1)
				End If
				If Width1 <> "" Then
					_XML.XML_setAttributString(knoten, "width", Width1)
				End If
				If Align1 <> "" Then
					_XML.XML_setAttributString(knoten, "align", Align1)
				End If
				If Border1 <> "" Then
					_XML.XML_setAttributString(knoten, "border", Border1)
				End If
				If Hspace1 <> "" Then
					_XML.XML_setAttributString(knoten, "hspace", Hspace1)
				End If
				If Vspace1 <> "" Then
					_XML.XML_setAttributString(knoten, "vspace", Vspace1)
				End If
				If nInFolder Then
					AVAimageDecodeFile(Source1, nFiledx)
				End If
			End If
			If knoten.HasChildNodes Then
				AVAimageKnoten(knoten, nFile)
			End If
		Next
	End Sub

	''' <summary>
	''' Both paths go through GetFullPath, so ".." segments collapse before the prefix test. Any
	''' path error yields False.
	''' </summary>
	Private Function IsPathInFolder(nFile As String, nFolder As String) As Boolean
		Try
			' The trailing separator keeps a sibling such as "...\PelneLio2" from counting as
			' inside "...\PelneLio". The comparison ignores case.
			Dim baseFull As String = Path.GetFullPath(nFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
			Dim fileFull As String = Path.GetFullPath(nFile)
			Return fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
		Catch ex As Exception
			Return False
		End Try
	End Function

	''' <summary>
	''' With invalid base64, binDatei stays Nothing. Because errors are skipped, the file is still
	''' created but left empty.
	''' </summary>
	Private Sub AVAimageDecodeFile(nString As String, nFile As String)
		On Error Resume Next
		Dim binDatei() As Byte
		binDatei = Convert.FromBase64String(nString)
		If File.Exists(nFile) Then
			File.Delete(nFile)
		End If
		' FileMode.Create would also truncate an existing file. The Delete above runs first
		' regardless.
		Dim fs As New FileStream(nFile, FileMode.Create)
		fs.Write(binDatei, 0, binDatei.Length)
		fs.Close()
	End Sub

End Class
