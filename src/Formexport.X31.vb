' Exports the form's data table as a quantity-determination XML document in the DA31 layout and
' returns how many quantity rows were written. Exp_X31 builds the header and the breakdown levels
' first, then one category element per title row, then one item per item row, with each row's
' take-off lines written as fixed-width text in the Row attribute. Title and item parents are
' found again through a dotted-code attribute, so titles must be added before the items below
' them. ProcessNode strips that attribute before saving. Exp_X31Item_Structure, Exp_X31_ItemRow
' and GAEB_PosString share form-level state that is reset at the start of each export.
Imports System.Xml

Partial Class Formexport
    Inherits System.Windows.Forms.Form

    'PROJECT TITLE Info

    Private Function Exp_X31(ByVal nFile As String) As Integer
        '//INFO: https://www.gaeb.de/fileadmin/Dokumente/Publikationen/GAEB-Format_computerlesbar/2014-07/26_GAEB_DA_XML_-_DA31.pdf
        Dim Zaehler As Integer
        Dim B_Text As String
        Dim Node_PosNr As XmlNode
        Dim Node_Menge As XmlNode
        Dim xmlDoc As XmlDocument
        Dim row_BoQ As DataRow
        Dim BoQ_Code As String
        Dim BoQCtgyMuM_Code As String
        Dim PosWerte() As String

        Dim Doc_Node_GAEBInfo As XmlNode
        Dim Doc_Node_QtyDeter As XmlNode
        Dim Doc_Node_Root As XmlNode
        Dim Doc_Node_NodeFormat As XmlNode
        Dim Doc_Node_Item As XmlNode
        Dim Doc_Node_GAEBInfo_SubNode As XmlNode
        Dim Doc_ProgSystem As String
        Dim Doc_Node_BoQCtgy As XmlNode
        Dim Doc_Node_BoQ As XmlNode
        Dim Doc_Node_BoQBody As XmlNode
        Dim lastPosItem As String = ""

        Dim B_Blatt As String

        Dim rows() As DataRow
        Dim rowWerte As DataRow
        Dim rowWerte_Details() As DataRow

        Dim CheckBox As CheckBox
        Dim TextBox As TextBox
        Dim SoTxZeileX As Array
        Dim SoTxZeileXTitle As String

        ' The return value counts only rows that carry a quantity. Text rows are not counted, so 0
        ' means nothing was written and no file is saved.
        Exp_X31 = 0
        ' A failing statement from here on ends the export at eFehler below.
        On Error GoTo eFehler
        Zaehler = 0
        SoTxZeileXTitle = ""
        BoQ_Code = ""
        BoQCtgyMuM_Code = ""
        ' These are form-level fields, not locals, so they are reset here for each export. Row
        ' start defaults to 1 and sheet step to 10 unless T100 or T101 holds a number.
        expIndex = -1
        expZeile = 1
        If IsNumeric(T100.Value) = True Then expZeile = CType(T100.Value, Int32)
        expSprung = 10
        If IsNumeric(T101.Value) = True Then expSprung = CType(T101.Value, Int32)
        expBuchstabe = Asc("A")
        ' FillEmptyTitle stays empty unless L118 is both visible and checked. Then it holds the
        ' first character of FillTitle, which GAEB_PosString puts in place of spaces in position
        ' codes.
        FillEmptyTitle = ""
        If FillTitle <> "" Then
            If L118.Visible = True Then
                If L118.Checked = True Then
                    FillEmptyTitle = Strings.Left(FillTitle, 1)
                End If
            End If
        End If

        '======================================================================================================================
        Info.Tag = LanguageAttribute(79).ToString
        Info.Text = Info.Tag.ToString & " ..."
        Info.Refresh()

        xmlDoc = New XmlDocument
        Node_Menge = Nothing

        '//=============================================================
        '//Root Node
        Doc_Node_Root = Nothing
        Doc_Node_NodeFormat = Nothing
        Doc_Node_Item = Nothing
        Doc_Node_BoQCtgy = Nothing
        Doc_ProgSystem = ""

        '//Daten laden
        xmlDoc.Load(New IO.StringReader("<GAEB></GAEB>"))

        Doc_Node_Root = xmlDoc.DocumentElement
        XML_setAttributString(Doc_Node_Root, "xmlns", "http://www.gaeb.de/GAEB_DA_XML/DA31/3.2")

        Dim xmlDecl As XmlDeclaration
        ' The declaration is inserted before the root element so that Save writes it at the top of
        ' the file.
        xmlDecl = xmlDoc.CreateXmlDeclaration("1.0", Nothing, Nothing)
        xmlDecl.Encoding = "UTF-8"
        xmlDecl.Standalone = "yes"
        xmlDoc.InsertBefore(xmlDecl, Doc_Node_Root)

        '//Info Koppfdaten
        Doc_Node_GAEBInfo = XML_setNode(xmlDoc, Doc_Node_Root, "GAEBInfo", "")
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo, "Version", "3.2")
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo, "VersDate", "2013-10")
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo, "Date", Date.Now.ToString("yyyy-MM-dd"))
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo, "Time", Date.Now.ToString("HH:mm:ss"))

        ' ProgSystem is the assembly name, three spaces, then the full four-part assembly version.
        Doc_ProgSystem = System.Reflection.Assembly.GetExecutingAssembly.GetName().Name & "   " & System.Reflection.Assembly.GetExecutingAssembly.GetName().Version.ToString
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo, "ProgSystem", Doc_ProgSystem)
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo, "ProgName", My.Application.Info.AssemblyName.ToString)

        Doc_Node_QtyDeter = XML_setNode(xmlDoc, Doc_Node_Root, "QtyDeterm", "")
        Doc_Node_GAEBInfo_SubNode = XML_setNode(xmlDoc, Doc_Node_QtyDeter, "QtyDetermInfo", "")
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo_SubNode, "MethodDescription", "REB23003-2009")
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo_SubNode, "OrdDescr", AVAattribute(4).ToString)
        XML_setNode(xmlDoc, Doc_Node_GAEBInfo_SubNode, "ProjDescr", AVAattribute(5).ToString)
        XML_setNode(xmlDoc, Doc_Node_QtyDeter, "DP", "31")

        'PROJECT CUSTOMER Header OWN
        Dim SettingsName() As String
        Dim SettingsDATA() As String
        Dim varA As Int32
        Dim varB As Int32

        'PROJECT CUSTOMER Adress
        SettingsName = Nothing
        SettingsDATA = Nothing
        ' SettingsDATA is built from the same list only to get an array of the right size. Each
        ' entry is then overwritten by the trimmed registry value of the same name, read under the
        ' current user.
        SettingsName = Split("Name1|Name2|Street|PCode|City|Phone|Fax|Email", "|", -1, CompareMethod.Text)
        SettingsDATA = Split("Name1|Name2|Street|PCode|City|Phone|Fax|Email", "|", -1, CompareMethod.Text)
        For varA = 0 To UBound(SettingsName, 1)
            SettingsDATA(varA) = SettingsREG.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", SettingsName(varA), "").Trim
        Next
        ' The OWN/Address block is written only when the first value is non-empty, and empty
        ' values are left out of it.
        If SettingsDATA(0) <> "" Then
            Dim Doc_Node_Customer As XmlNode
            Dim Doc_Node_Customer_SubNode As XmlNode
            Doc_Node_Customer = XML_setNode(xmlDoc, Doc_Node_QtyDeter, "OWN", "")
            Doc_Node_Customer_SubNode = XML_setNode(xmlDoc, Doc_Node_Customer, "Address", "")
            For varA = 0 To UBound(SettingsName, 1)
                If SettingsDATA(varA) <> "" Then XML_setNode(xmlDoc, Doc_Node_Customer_SubNode, SettingsName(varA), SettingsDATA(varA))
            Next
        End If

        'TAG BoQ
        Node_Menge = Nothing
        Doc_Node_BoQ = XML_setNode(xmlDoc, Doc_Node_QtyDeter, "BoQ", "")
        ' When attribute 96 is blank, the ID is built from the current time. For example, 14:05:09
        ' gives "h140509".
        XML_setAttributString(Doc_Node_BoQ, "ID", IIf(AVAattribute(96).ToString.Trim <> "", AVAattribute(96).ToString.Trim, "h" & Date.Now.ToString("HHmmss")))

        'BoQBkdn setzen
        Node_PosNr = Nothing

        ' Attributes 31 to 40 describe the breakdown levels. A leading digit makes a BoQLevel, "P"
        ' makes an Item and "I" makes an Index, and any other first character is skipped. The
        ' length is the trimmed text length, so "1111" gives LblBoQBkdn "Level1" with Length "4".
        For varA = 31 To 40
            Select Case Strings.Left(AVAattribute(varA), 1)
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    'ebene
                    Node_PosNr = XML_setNode(xmlDoc, Doc_Node_BoQ, "BoQBkdn", "")
                    XML_setNode(xmlDoc, Node_PosNr, "Type", "BoQLevel")
                    XML_setNode(xmlDoc, Node_PosNr, "LblBoQBkdn", "Level" & Strings.Left(AVAattribute(varA), 1))
                    XML_setNode(xmlDoc, Node_PosNr, "Length", Trim(AVAattribute(varA)).Length.ToString)
                    XML_setNode(xmlDoc, Node_PosNr, "Num", "Yes")
                Case "P"
                    'mengen position
                    Node_PosNr = XML_setNode(xmlDoc, Doc_Node_BoQ, "BoQBkdn", "")
                    XML_setNode(xmlDoc, Node_PosNr, "Type", "Item")
                    XML_setNode(xmlDoc, Node_PosNr, "Length", Trim(AVAattribute(varA)).Length.ToString)
                    XML_setNode(xmlDoc, Node_PosNr, "Num", "Yes")
                Case "I"
                    'Index position
                    Node_PosNr = XML_setNode(xmlDoc, Doc_Node_BoQ, "BoQBkdn", "")
                    XML_setNode(xmlDoc, Node_PosNr, "Type", "Index")
                    XML_setNode(xmlDoc, Node_PosNr, "Length", Trim(AVAattribute(varA)).Length.ToString)
                    XML_setNode(xmlDoc, Node_PosNr, "Num", "No")
            End Select
        Next

        row_BoQ = Nothing
        rows = Nothing
        rowWerte = Nothing
        rowWerte_Details = Nothing

        ' With L115 unchecked, only titles whose QntEXIST is 1 get a category. Sorting by ID is
        ' what lets parents come before their children.
        If L115.Checked = False Then
            rows = dt.Select("[Type] = 'Title' and [QntEXIST] = 1 ", "[ID] ASC")
        Else
            rows = dt.Select("[Type] = 'Title'", "[ID] ASC")
        End If
        For Each row_BoQ In rows
            'split Wbs
            PosWerte = Split(row_BoQ.Item("Code").ToString, ".", , CompareMethod.Text)
            If PosWerte.Length = 1 Then
                Node_Menge = Doc_Node_BoQ
            ElseIf PosWerte.Length > 1 Then
                BoQ_Code = "GAEB\QtyDeterm\BoQ"
                For varB = 0 To UBound(PosWerte, 1) - 1
                    BoQ_Code = BoQ_Code & "\BoQBody\BoQCtgy"
                    If varB = 0 Then
                        BoQCtgyMuM_Code = PosWerte(varB)
                    Else
                        BoQCtgyMuM_Code = BoQCtgyMuM_Code & "." & PosWerte(varB)
                    End If
                Next
                ' The parent category must already be in the document. It is found by its full
                ' dotted code, which is stored on each category at creation.
                Node_Menge = XML_getNodeByAttrib(xmlDoc, BoQ_Code, "MuM_Code", BoQCtgyMuM_Code)(0)
            End If
            Doc_Node_BoQBody = XML_getNode(Node_Menge, "BoQBody")
            ' An existing BoQBody is reused so that all sibling categories share one body.
            If IsNothing(Doc_Node_BoQBody) Then Doc_Node_BoQBody = XML_setNode(xmlDoc, Node_Menge, "BoQBody", "")
            Node_Menge = XML_setNode(xmlDoc, Doc_Node_BoQBody, "BoQCtgy", "")
            XML_setAttributString(Node_Menge, "ID", row_BoQ.Item("WBSKey").ToString)
            XML_setAttributString(Node_Menge, "RNoPart", PosWerte(UBound(PosWerte, 1)))
            ' The full dotted code is stored only for later lookups. ProcessNode removes it before
            ' saving.
            XML_setAttributString(Node_Menge, "MuM_Code", row_BoQ.Item("Code").ToString)
        Next

        'Position
        rows = dt.Select("[Type] = 'Item'", "[ID] ASC")
        For Each row_BoQ In rows
            Zaehler = Zaehler + 1
            ' The progress display shows the share of item rows handled so far. For example, row 3
            ' of 12 gives 25%.
            Info.Text = Info.Tag.ToString & " (" & CType(Zaehler / rows.Count * 100, Integer) & "%)"
            Info.Refresh()
            ' With L102 checked, each item gets one take-off row with its own total quantity. Zero
            ' quantities are included only when L115 is checked.
            If L102.Checked = True Then
                If row_BoQ.Item("Qnt") <> 0 OrElse (row_BoQ.Item("Qnt") = 0 AndAlso L115.Checked = True) Then
                    B_Text = GAEB_PosString(row_BoQ.Item("Code").ToString.Trim, 0)
                    ' The sheet step is 0 while the position text stays the same and expSprung
                    ' once it changes. lastPosItem carries the previous position across all
                    ' rows.
                    If lastPosItem = "" Or lastPosItem.Trim = B_Text.Trim Then
                        B_Blatt = GAEB_BlattNr(0)
                    Else
                        B_Blatt = GAEB_BlattNr(expSprung)
                    End If
                    lastPosItem = B_Text.Trim
                    Doc_Node_Item = Exp_X31Item_Structure(xmlDoc, Doc_Node_BoQ, row_BoQ.Item("Code").ToString, row_BoQ.Item("WBSKey").ToString)
                    Node_Menge = XML_setNode(xmlDoc, Doc_Node_Item, "QDetermItem", "")
                    Node_Menge = XML_setNode(xmlDoc, Node_Menge, "QTakeoff", "")
                    ' The info text is cut to 9 characters because Exp_X31_ItemRow pads it to a
                    ' 9-character field.
                    XML_setAttributString(Node_Menge, "Row", Exp_X31_ItemRow(row_BoQ.Item("Qnt"), B_Blatt, Strings.Left(T102.Text, 9)))
                    Exp_X31 += 1
                End If
            Else
                ' Without L102, a zero-quantity item still gets a single zero row when L115 is
                ' checked. Otherwise each nonzero item is broken down into its detail rows.
                If row_BoQ.Item("Qnt") = 0 AndAlso L115.Checked = True Then
                    B_Text = GAEB_PosString(row_BoQ.Item("Code").ToString.Trim, 0)
                    If lastPosItem = "" Or lastPosItem.Trim = B_Text.Trim Then
                        B_Blatt = GAEB_BlattNr(0)
                    Else
                        B_Blatt = GAEB_BlattNr(expSprung)
                    End If
                    lastPosItem = B_Text.Trim
                    Doc_Node_Item = Exp_X31Item_Structure(xmlDoc, Doc_Node_BoQ, row_BoQ.Item("Code").ToString, row_BoQ.Item("WBSKey").ToString)
                    Node_Menge = XML_setNode(xmlDoc, Doc_Node_Item, "QDetermItem", "")
                    Node_Menge = XML_setNode(xmlDoc, Node_Menge, "QTakeoff", "")
                    XML_setAttributString(Node_Menge, "Row", Exp_X31_ItemRow(0, B_Blatt, ""))
                    Exp_X31 += 1
                ElseIf row_BoQ.Item("Qnt") <> 0 Then
                    If L112.Checked = True Then
                        ' The detail rows are the table rows linked to this item through ItemGID.
                        ' L112 chooses which Structure level is used.
                        rowWerte_Details = dt.Select("[ItemGID] = '" & row_BoQ.Item("ObjGID") & "' and Structure=4")
                    Else
                        rowWerte_Details = dt.Select("[ItemGID] = '" & row_BoQ.Item("ObjGID") & "' and Structure=3")
                    End If
                    B_Text = GAEB_PosString(row_BoQ.Item("Code").ToString.Trim, 0)
                    Doc_Node_Item = Exp_X31Item_Structure(xmlDoc, Doc_Node_BoQ, row_BoQ.Item("Code").ToString, row_BoQ.Item("WBSKey").ToString)
                    For Each rowWerte In rowWerte_Details
                        ' Each check box L103 and up is paired with text box T of the same number
                        ' and with expFields(number - 100). The pair adds text lines only when the
                        ' box is checked and enabled and the field name is not blank. The text box
                        ' content is put in front of the value.
                        For varA = 103 To expFieldMax + 100
                            CheckBox = TryCast(pan_GAEB.Controls("L" & varA), CheckBox)
                            If CheckBox.Checked = True AndAlso CheckBox.Enabled = True AndAlso expFields((varA - 100)).Trim <> "" Then
                                TextBox = TryCast(pan_GAEB.Controls("T" & varA), TextBox)
                                If TextBox.Text.Trim = "" Then
                                    ' Fields 103 and 104 take the project code and project title
                                    ' instead of a column of the detail row.
                                    If varA = 103 Then
                                        '' texte beginnen mit der Pos. --> ProjectTitle zu PosTexte NUTZEN
                                        SoTxZeileX = GAEB_InfoZeile(ProjectCode, 56, varA)
                                    ElseIf varA = 104 Then
                                        '' texte beginnen mit der Pos. --> ProjectTitle zu PosTexte NUTZEN
                                        SoTxZeileX = GAEB_InfoZeile(ProjectTitle, 56, varA)
                                    Else
                                        SoTxZeileX = GAEB_InfoZeile(rowWerte(expFields((varA - 100))).ToString, 56, varA)
                                    End If
                                Else
                                    If varA = 103 Then
                                        '' texte beginnen mit der Pos. --> ProjectTitle zu PosTexte NUTZEN
                                        SoTxZeileX = GAEB_InfoZeile(TextBox.Text & ProjectCode, 56, varA)
                                    ElseIf varA = 104 Then
                                        '' texte beginnen mit der Pos. --> ProjectTitle zu PosTexte NUTZEN
                                        SoTxZeileX = GAEB_InfoZeile(TextBox.Text & ProjectTitle, 56, varA)
                                    Else
                                        SoTxZeileX = GAEB_InfoZeile(TextBox.Text & rowWerte(expFields((varA - 100))).ToString, 56, varA)
                                    End If
                                End If
                                ' The loop starts at index 1, so a result whose upper bound is 0
                                ' produces no text lines.
                                If UBound(SoTxZeileX, 1) > 0 Then
                                    For B = 1 To UBound(SoTxZeileX, 1)
                                        If lastPosItem = "" Or lastPosItem.Trim = B_Text.Trim Then
                                            B_Blatt = GAEB_BlattNr(0)
                                        Else
                                            B_Blatt = GAEB_BlattNr(expSprung)
                                        End If
                                        lastPosItem = B_Text.Trim
                                        Doc_Node_NodeFormat = XML_setNode(xmlDoc, Doc_Node_Item, "QDetermItem", "")
                                        Doc_Node_NodeFormat = XML_setNode(xmlDoc, Doc_Node_NodeFormat, "QTakeoff", "")
                                        ' The text row is 12 spaces, an asterisk, the text padded
                                        ' to 56 characters, the sheet number and 5 spaces. 56
                                        ' matches the width passed to GAEB_InfoZeile.
                                        XML_setAttributString(Doc_Node_NodeFormat, "Row", Space(12) & "*" & SoTxZeileX(B).ToString & New String(Chr(32), 56 - SoTxZeileX(B).ToString.Length) & B_Blatt & Space(5))
                                    Next
                                End If
                            End If
                        Next
                        If lastPosItem = "" Or lastPosItem.Trim = B_Text.Trim Then
                            B_Blatt = GAEB_BlattNr(0)
                        Else
                            B_Blatt = GAEB_BlattNr(expSprung)
                        End If
                        lastPosItem = B_Text.Trim
                        ' After its text lines, each detail row gets one quantity row.
                        Doc_Node_BoQCtgy = XML_setNode(xmlDoc, Doc_Node_Item, "QDetermItem", "")
                        Doc_Node_BoQCtgy = XML_setNode(xmlDoc, Doc_Node_BoQCtgy, "QTakeoff", "")
                        SoTxZeileXTitle = ""
                        ' When L111 or L114 is checked, the detail row's value in field 0 becomes
                        ' the row's info text, cut to 9 characters for the same padding reason as
                        ' above.
                        If L111.Checked = True Then
                            SoTxZeileXTitle = Strings.Left(rowWerte(expFields(0)).ToString, 9)
                        ElseIf L114.Checked = True Then
                            SoTxZeileXTitle = Strings.Left(rowWerte(expFields(0)).ToString, 9)
                        End If
                        XML_setAttributString(Doc_Node_BoQCtgy, "Row", Exp_X31_ItemRow(rowWerte.Item("Qnt"), B_Blatt, SoTxZeileXTitle))
                        Exp_X31 += 1
                    Next
                End If
            End If
        Next

        '======================================================================================================================
        If expZeile > 9999 Then
            Exp_X31 = -1
        Else
            If Exp_X31 > 0 Then
                Me.Info.Text = LanguageAttribute(62).ToString & " ..."
                Me.Info.Refresh()
                ' The helper code attribute is removed from the whole BoQ subtree before saving.
                ' Lookups by code must therefore all happen before this point.
                For Each childNode As XmlNode In Doc_Node_BoQ
                    ProcessNode(childNode)
                Next


                xmlDoc.Save(nFile)
            End If
        End If
        Exit Function
eFehler:
        ' An unfinished file is removed. 0 reports that nothing was exported.
        If System.IO.File.Exists(nFile) Then System.IO.File.Delete(nFile)
        Exp_X31 = 0
    End Function

    Private Sub ProcessNode(ByVal nNode As XmlNode)
        Dim AttList As Integer
        Dim Node_Next As XmlNode

        ' Errors are ignored here, so a node that fails is skipped and the recursion carries on
        ' with its siblings.
        On Error Resume Next

        If IsNothing(nNode.Attributes) = False Then
            ' An element can hold a given attribute name only once, so the loop stops after the
            ' first match. This also keeps the index loop from running past the shrunken
            ' collection.
            For AttList = 0 To nNode.Attributes.Count - 1
                If nNode.Attributes.Item(AttList).Name = "MuM_Code" Then
                    'Attribute muss mitgelöscht werden wegen GuidFree
                    nNode.Attributes.RemoveAt(AttList)
                    Exit For
                End If
            Next
        End If
        ' The recursion reaches every descendant, including text nodes, whose Attributes is
        ' Nothing and is therefore skipped by the check above.
        For Each Node_Next In nNode.ChildNodes
            ProcessNode(Node_Next)
        Next
    End Sub

    Private Function Exp_X31Item_Structure(ByVal doc As XmlDocument, ByVal nBoQ As XmlNode, ByVal nCode As String, ByVal nWBSkey As String) As XmlNode
        Dim WBS() As String
        Dim WBS_key As String
        Dim NodeItemList As XmlNode
        Dim DU_BoQCtgy As XmlNode
        Dim myFilters1() As String

        ' Nothing is returned if any step throws, because the Catch block ignores the exception.
        ' The callers then pass that result on as the parent for QDetermItem.
        Exp_X31Item_Structure = Nothing
        NodeItemList = Nothing
        DU_BoQCtgy = Nothing
        WBS_key = ""
        Dim parentMuM_Code As String = ""

        Try
            '//Ebenen
            WBS = Split(nCode, ".", , CompareMethod.Text)
            If WBS.Length = 1 Then
                DU_BoQCtgy = nBoQ
            ElseIf WBS.Length > 1 Then
                WBS_key = "GAEB\QtyDeterm\BoQ"
                For X = 0 To UBound(WBS, 1) - 1
                    WBS_key = WBS_key & "\BoQBody\BoQCtgy"
                    If X = 0 Then
                        parentMuM_Code = WBS(X)
                    Else
                        parentMuM_Code = parentMuM_Code & "." & WBS(X)
                    End If
                Next
                DU_BoQCtgy = XML_getNodeByAttrib(doc, WBS_key, "MuM_Code", parentMuM_Code)(0)
            End If

            ' The item list is looked up under the parent's BoQBody. If it is not found, a BoQBody
            ' and an Itemlist are created before the item is added.
            NodeItemList = XML_getNode(DU_BoQCtgy, "BoQBody\Itemlist")
            If IsNothing(NodeItemList) = True Then
                NodeItemList = XML_setNode(doc, DU_BoQCtgy, "BoQBody", "")
                NodeItemList = XML_setNode(doc, NodeItemList, "Itemlist", "")
            End If
            DU_BoQCtgy = XML_setNode(doc, NodeItemList, "Item", "")

            XML_setAttributString(DU_BoQCtgy, "ID", nWBSkey)

            ' The last code part is split at "_". For example, "0010_A" gives RNoPart "0010" and
            ' RNoIndex "A", and RNoIndex is written only when an underscore is present.
            myFilters1 = Split(WBS(UBound(WBS, 1)), "_", , CompareMethod.Text)
            XML_setAttributString(DU_BoQCtgy, "RNoPart", myFilters1(0))
            XML_setAttributString(DU_BoQCtgy, "MuM_Code", nCode)
            If myFilters1.Length > 1 Then
                XML_setAttributString(DU_BoQCtgy, "RNoIndex", myFilters1(1).ToString)
            End If
            ' The returned node is the item's QtyDeterm child, under which callers add their
            ' QDetermItem/QTakeoff rows.
            DU_BoQCtgy = XML_setNode(doc, DU_BoQCtgy, "QtyDeterm", "")

            Exp_X31Item_Structure = DU_BoQCtgy
        Catch ex As Exception

        End Try

    End Function

    Private Function Exp_X31_ItemRow(ByVal nValue As Double, ByVal nBlattNr As String, ByVal nInfo As String) As String
        'BO x.x + 1    
        On Error Resume Next

        Dim B_Zeile As String
        Dim B_Menge As String
        Exp_X31_ItemRow = ""

        B_Zeile = ""
        B_Menge = "0"

        '*
        B_Zeile = New String(Chr(32), 13)
        B_Zeile = B_Zeile & nInfo
        B_Zeile = B_Zeile & New String(Chr(32), 9 - nInfo.Length)
        B_Zeile = B_Zeile & New String(Chr(32), 7)
        'Menge
        B_Zeile = B_Zeile & "91"
        If nValue = 0 Then
            B_Menge = "0"
        Else
            ' Quantities are formatted with three decimals and the local decimal separator is
            ' replaced by a dot. For example, 12.5 becomes "12.500" and is followed by "=" and 31
            ' spaces, while zero is written as a plain "0".
            B_Menge = Replace(Format(nValue, "###0.000").ToString, NumbDecimalSep, ".", , , CompareMethod.Text)
        End If
        B_Zeile = B_Zeile & B_Menge & "=" & New String(Chr(32), 37 - B_Menge.Length)
        ''BLATT
        B_Zeile = B_Zeile & nBlattNr

        B_Zeile = B_Zeile & New String(Chr(32), 5)
        Exp_X31_ItemRow = B_Zeile

    End Function

    Private Function GAEB_PosString(ByVal WBS As String, ByVal nLong As Integer) As String
        ' Info: Pos 2011-05

        '======================================================================
        'Pos Text beginnen mit pos
        On Error Resume Next

        GAEB_PosString = WBS
        ' Dots and underscores are removed. For example, "01.02.0010_A" becomes "01020010A", and
        ' any spaces are then replaced by FillEmptyTitle when it is set.
        GAEB_PosString = Replace(GAEB_PosString, ".", "", , , CompareMethod.Text)
        GAEB_PosString = Replace(GAEB_PosString, "_", "", , , CompareMethod.Text)

        If FillEmptyTitle <> "" Then
            GAEB_PosString = Replace(GAEB_PosString, " ", FillEmptyTitle, , , CompareMethod.Text)
        End If
        ' With nLong of 0 the result is only trimmed. Any other length cuts the text to nLong
        ' characters or pads it on the right with spaces, so 5 turns "012" into "012  ".
        If nLong = 0 Then
            GAEB_PosString = GAEB_PosString.Trim
        Else
            GAEB_PosString = Strings.Left(GAEB_PosString, nLong)
            Do While GAEB_PosString.Length < nLong
                GAEB_PosString = GAEB_PosString & " "
            Loop
        End If

    End Function

End Class
