' Reads an XML bill of quantities into the shared AVAattribute array and shared node counters, and
' provides helpers that later import steps use on the same document. ONORM_Attribute loads or
' takes the document, strips namespaces, detects the second-level element and the top structure
' level, fills header values and a numbering template, then calls KnotenZaehlenONORM to count
' nodes recursively. ONORM_LVheader builds an HTML table with %1%..%5% placeholders that
' ONORM_LVAttrib fills per item. ONORM_ParentNode depends on AVAattribute(24), so ONORM_Attribute
' must run first. The other helpers shorten a long text to a one-line summary and build base64
' image elements from a graphics table.
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Math
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports System.Security.Cryptography

Partial Friend Class FormImport
  Inherits System.Windows.Forms.Form

    '##### ONORM #####


  Public Function ONORM_Attribute(ByVal nDoc As XmlDocument, ByVal nPfad As String, ByVal prjPfad As String) As String
    ' Holds the error message. The Finally block returns it, so any exception becomes the return
    ' value instead of propagating, and an empty result means success.
    Dim AktFehler As String = ""

#Disable Warning BC42030 ' Die Variable "I" wurde übergeben, bevor ihr ein Wert zugewiesen wurde. Ein Nullverweis oder der Standardwert des Datentyps werden möglicherweise anstelle des erwarteten Werts übergeben.
#Disable Warning BC42030 ' Die Variable "K" wurde übergeben, bevor ihr ein Wert zugewiesen wurde. Ein Nullverweis oder der Standardwert des Datentyps werden möglicherweise anstelle des erwarteten Werts übergeben.
    Try
      ' The file is loaded only when no document was passed and the path exists. If neither holds,
      ' nDoc stays Nothing, nothing below runs, and the function returns an empty string without
      ' touching AVAattribute.
      If nDoc Is Nothing AndAlso IO.File.Exists(nPfad) Then
        Dim nXMLdoc As New XmlDocument()
        ' With no resolver, Load does not fetch external resources such as DTDs or external
        ' entities.
        nXMLdoc.XmlResolver = Nothing
        nXMLdoc.Load(nPfad)
        nDoc = nXMLdoc
        nXMLdoc = Nothing
      End If

      If Not (nDoc Is Nothing) Then

        '----------------clean namespace -------------------------

        For K = 0 To UBound(AVAattribute)
          ' Every slot is cleared so values from an earlier import cannot remain. Slots this
          ' method never sets, such as 10, 25 and 26, stay empty.
          AVAattribute(K) = ""
        Next

        ' The stripped document replaces nDoc, so every later path lookup runs on the result.
        Dim cnS As New NamespaceStripper("http://www.w3.org/2000/xmlns/", "xmlns|xsi|schemaLocation")
        nDoc = cnS.StripNamespace(nDoc)

        '---------------------------------

        '--- Kopfdaten -------------------
        Dim AVA_Level0 As String = nDoc.DocumentElement.Name
        Dim AVA_Level1 As String = ""
        Dim NodeArray As Array
        ' These are the candidate names for the element directly under the root. The first one
        ' present wins because of Exit For; if none is present, AVA_Level1 stays empty.
        NodeArray = Split("entwurfs-lv|kostenschaetzungs-lv|ausschreibungs-lv|angebots-lv|alternativangebots-lv|abaenderungsangebot-lv|vertrags-lv|abrechnungs-lv|zusatzangebots-lv", "|", -1, CompareMethod.Text)

        '--------------------------------

        For i = 0 To UBound(NodeArray)
          If Not (IsNothing(XML_getNode(nDoc, (AVA_Level0 + "\" + NodeArray(i).ToString)))) Then
            AVA_Level1 = NodeArray(i).ToString
            Exit For
          End If
        Next

        Dim value As String = ""
        Dim Gliederung As Array
        ' The order HG, OG, LG, ULG means the highest level present as a gliederung-XX element
        ' wins. For example, a file with only gliederung-lg and gliederung-ulg gives value "LG".
        Gliederung = Split("HG|OG|LG|ULG", "|", -1, CompareMethod.Text)

        'Level Auswahl
        For i = 0 To UBound(Gliederung)
          If Not (IsNothing(XML_getNode(nDoc, (AVA_Level0 + "\" + AVA_Level1 + "\gliederung-" + Gliederung(i).ToString)))) Then
            value = Gliederung(i).ToString
            Exit For
          End If
        Next

        AVAattribute(0) = AVA_Level0     ' LV_Typ
        AVAattribute(1) = AVA_Level1     ' AumaLevel1

        AVAattribute(2) = IO.Path.GetFileNameWithoutExtension(prjPfad)

        AVAattribute(3) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\vorhaben", XML_Attribut.InnerText, "")
        AVAattribute(4) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\lvcode", XML_Attribut.InnerText, "")
        AVAattribute(5) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\lvbezeichnung", XML_Attribut.InnerText, "")

        AVAattribute(6) = XML_getValueString(nDoc, AVA_Level0 + "\metadaten\programmsystem", XML_Attribut.InnerText, "")
        AVAattribute(7) = XML_getValueString(nDoc, AVA_Level0 + "\metadaten\programmversion", XML_Attribut.InnerText, "")
        ' Slots 8 and 9 read the same wkz element with different defaults. When the element exists
        ' they hold the same text; otherwise 8 gets "EUR" and 9 gets "Euro".
        AVAattribute(8) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\wkz", XML_Attribut.InnerText, "EUR")
        AVAattribute(9) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\wkz", XML_Attribut.InnerText, "Euro")

        AVAattribute(11) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil1bez", XML_Attribut.InnerText, "")
        AVAattribute(12) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil2bez", XML_Attribut.InnerText, "")
        AVAattribute(13) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil3bez", XML_Attribut.InnerText, "")
        AVAattribute(14) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil4bez", XML_Attribut.InnerText, "")
        AVAattribute(15) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil5bez", XML_Attribut.InnerText, "")
        AVAattribute(16) = XML_getValueString(nDoc, AVA_Level0 + "\" + AVA_Level1 + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil6bez", XML_Attribut.InnerText, "")

        AVAattribute(17) = XML_getValueString(nDoc, AVA_Level0 + "\metadaten\erstelltam", XML_Attribut.InnerText, "")
        ' CompareMethod.Text makes both replacements case-insensitive. A value shaped like
        ' yyyy-mm-ddThh:mm:ssZ becomes "yyyy-mm-dd   hh:mm:ss", with three spaces in place of the
        ' T.
        AVAattribute(17) = Replace(AVAattribute(17), "Z", "", 1, -1, CompareMethod.Text)
        AVAattribute(17) = Replace(AVAattribute(17), "T", "   ", 1, -1, CompareMethod.Text)


        ' The counts default to "0" and are overwritten by the counting pass further down.
        AVAattribute(18) = "0"
        AVAattribute(19) = "0"
        AVAattribute(20) = "0"
        AVAattribute(21) = "0"
        AVAattribute(22) = ""
        AVAattribute(23) = AVA_Level0
        AVAattribute(24) = AVA_Level1
        ' Picks the numbering template for the detected top level. Slot 28 is the segment count,
        ' 29 and 30 are the full masks, and 31 onward hold one mask per segment. For example, LG
        ' gives "11.22.PP" with 28 = "3". If no level was detected, slots 22 and 27 onward stay
        ' empty.
        If (value.ToLower = ("HG").ToLower) Then
          AVAattribute(22) = "HG.OG.LG.ULG.Pos"
          AVAattribute(27) = "PP"
          AVAattribute(28) = "5"
          AVAattribute(29) = "11.22.33.44.PPI"
          AVAattribute(30) = "11.22.33.44.PP"
          AVAattribute(31) = "11"
          AVAattribute(32) = "22"
          AVAattribute(33) = "33"
          AVAattribute(34) = "44"
          AVAattribute(35) = "PP"
          AVAattribute(36) = "I"
        ElseIf (value.ToLower = ("OG").ToLower) Then
          AVAattribute(22) = "OG.LG.ULG.Pos"
          AVAattribute(27) = "PP"
          AVAattribute(28) = "4"
          AVAattribute(29) = "11.22.33.PPI"
          AVAattribute(30) = "11.22.33.PP"
          AVAattribute(31) = "11"
          AVAattribute(32) = "22"
          AVAattribute(33) = "33"
          AVAattribute(34) = "PP"
          AVAattribute(35) = "I"
        ElseIf (value.ToLower = ("LG").ToLower) Then
          AVAattribute(22) = "LG.ULG.Pos"
          AVAattribute(27) = "PP"
          AVAattribute(28) = "3"
          AVAattribute(29) = "11.22.PPI"
          AVAattribute(30) = "11.22.PP"
          AVAattribute(31) = "11"
          AVAattribute(32) = "22"
          AVAattribute(33) = "PP"
          AVAattribute(34) = "I"
        ElseIf (value.ToLower = ("ULG").ToLower) Then
          AVAattribute(22) = "ULG.Pos"
          AVAattribute(27) = "PP"
          AVAattribute(28) = "2"
          AVAattribute(29) = "11.PPI"
          AVAattribute(30) = "11.PP"
          AVAattribute(31) = "11"
          AVAattribute(32) = "PP"
          AVAattribute(33) = "I"
        End If

        ' The counters are shared fields that KnotenZaehlenONORM only increments, so they must be
        ' reset before each count.
        KnotenAnz = 0
        KnotenAnzText = 0
        KnotenAnzTitel = 0
        KnotenAnzPos = 0

        KnotenAkt = 0           ' -der Akt. Knoten
        KnotenAktText = 0
        KnotenAktTitel = 0
        KnotenAktPos = 0

        ' Counting starts at the second-level element. Passing True makes vorbemerkung elements
        ' count as text nodes.
        KnotenZaehlenONORM(XML_getNode(nDoc, AVA_Level0 + "\" + AVA_Level1), True)

        AVAattribute(18) = KnotenAnz.ToString
        AVAattribute(19) = KnotenAnzText.ToString
        AVAattribute(20) = KnotenAnzTitel.ToString
        AVAattribute(21) = KnotenAnzPos.ToString

      End If

    Catch ex As Exception
      AktFehler = ex.Message
    Finally
      ONORM_Attribute = AktFehler
    End Try

  End Function

  ''' <summary>
  ''' Walks the tree depth-first and compares names case-insensitively. HG, OG, LG and ULG count as
  ''' titles. grundtext, folgeposition and ungeteilteposition count as positions, and only the
  ''' latter two also raise KnotenAnzMenge. Every match also raises KnotenAnz. On Error Resume Next
  ''' lets the walk continue past a failing statement.
  ''' </summary>
  Private Sub KnotenZaehlenONORM(ByVal nNode As XmlNode, ByVal nImportTexte As Boolean)
    'rekursive Knoten-Anzahl
    On Error Resume Next
    For Each Node As XmlNode In nNode
      If nImportTexte = True Then
        If Node.Name.ToString.ToLower = ("vorbemerkung").ToLower Then
          KnotenAnz = KnotenAnz + 1
          KnotenAnzText = KnotenAnzText + 1
        End If
      End If

      If Node.Name.ToString.ToLower = ("HG").ToLower Then
        KnotenAnz = KnotenAnz + 1
        KnotenAnzTitel = KnotenAnzTitel + 1
      ElseIf Node.Name.ToString.ToLower = ("OG").ToLower Then
        KnotenAnz = KnotenAnz + 1
        KnotenAnzTitel = KnotenAnzTitel + 1
      ElseIf Node.Name.ToString.ToLower = ("LG").ToLower Then
        KnotenAnz = KnotenAnz + 1
        KnotenAnzTitel = KnotenAnzTitel + 1
      ElseIf Node.Name.ToString.ToLower = ("ULG").ToLower Then
        KnotenAnz = KnotenAnz + 1
        KnotenAnzTitel = KnotenAnzTitel + 1
      End If

      If Node.Name.ToString.ToLower = ("grundtext").ToLower Then
        KnotenAnz = KnotenAnz + 1
        KnotenAnzPos = KnotenAnzPos + 1
      ElseIf Node.Name.ToString.ToLower = ("folgeposition").ToLower Then
        KnotenAnz = KnotenAnz + 1
        KnotenAnzPos = KnotenAnzPos + 1
        KnotenAnzMenge = KnotenAnzMenge + 1
      ElseIf Node.Name.ToString.ToLower = ("ungeteilteposition").ToLower Then
        KnotenAnz = KnotenAnz + 1
        KnotenAnzPos = KnotenAnzPos + 1
        KnotenAnzMenge = KnotenAnzMenge + 1
      End If

      ' Recursing into every node that has children means matches are counted at any depth, not
      ' only directly under the start node.
      If Node.HasChildNodes Then
        KnotenZaehlenONORM(Node, nImportTexte)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Builds six table rows: a bold title from LanguageAttribute(93), then five label rows from 94
  ''' to 98, each paired with a placeholder %1% to %5% that ONORM_LVAttrib replaces. Spaces in
  ''' labels become non-breaking so the labels do not wrap.
  ''' </summary>
  Private Function ONORM_LVheader() As String
    On Error Resume Next
    Dim nHeader = "<table width=""100%"" border=""0"" cellpadding=""2"" cellspacing=""0"">"

    nHeader = nHeader + "<tr>"
    nHeader = nHeader + " <td><b>" + LanguageAttribute(93).ToString.Replace(" ", "&nbsp;") + "&nbsp;&nbsp</b></td>"
    nHeader = nHeader + " <td width=""100%"">&nbsp;&nbsp</td>"
    nHeader = nHeader + "</tr>"

    nHeader = nHeader + "<tr>"
    nHeader = nHeader + " <td>" + LanguageAttribute(94).ToString.Replace(" ", "&nbsp;") + "&nbsp;&nbsp</td>"
    nHeader = nHeader + " <td>%1%&nbsp;&nbsp</td>"
    nHeader = nHeader + "</tr>"

    nHeader = nHeader + "<tr>"
    nHeader = nHeader + " <td>" + LanguageAttribute(95).ToString.Replace(" ", "&nbsp;") + "&nbsp;&nbsp</td>"
    nHeader = nHeader + " <td>%2%&nbsp;&nbsp</td>"
    nHeader = nHeader + "</tr>"

    nHeader = nHeader + "<tr>"
    nHeader = nHeader + " <td>" + LanguageAttribute(96).ToString.Replace(" ", "&nbsp;") + "&nbsp;&nbsp</td>"
    nHeader = nHeader + " <td>%3%&nbsp;&nbsp</td>"
    nHeader = nHeader + "</tr>"

    nHeader = nHeader + "<tr>"
    nHeader = nHeader + " <td>" + LanguageAttribute(97).ToString.Replace(" ", "&nbsp;") + "&nbsp;&nbsp</td>"
    nHeader = nHeader + " <td>%4%&nbsp;&nbsp</td>"
    nHeader = nHeader + "</tr>"

    nHeader = nHeader + "<tr>"
    nHeader = nHeader + " <td>" + LanguageAttribute(98).ToString.Replace(" ", "&nbsp;") + "&nbsp;&nbsp</td>"
    nHeader = nHeader + " <td>%5%&nbsp;&nbsp</td>"
    nHeader = nHeader + "</tr>"

    nHeader = nHeader + "</table>"

    ONORM_LVheader = nHeader
  End Function

  Private Function ONORM_LongText2ShortText(ByVal nText As String) As String
    ' merke die erste Zeite aus dem Langtext als kurztext
    On Error Resume Next
    Dim nString As String
    nString = nText

    'bei Kurztexten wird der Text inkl. Umbruch in die erste Zeile übertragen oder
    If InStr(nString, vbNewLine, CompareMethod.Text) > 0 Then
      nString = Strings.Left(nString, InStr(nString, vbNewLine, CompareMethod.Text) - 1)
    End If

    nString = nString.Trim
    ' Text over 60 characters is cut to 60, then the search goes back from position 57 for a
    ' space. The text is cut before that space and "..." is appended. For example, 70 characters
    ' with the last space in range at position 50 give 49 characters plus "...". If there is no
    ' space in positions 1 to 57, the 60 characters stay without "...".
    If nString.Length > 60 Then
      nString = Strings.Left(nString, 60)
      For I = 57 To 1 Step -1
        If Mid(nString, I, 1) = " " Then
          nString = Strings.Left(nString, I - 1) & "..."
          Exit For
        End If
      Next I
    End If

    nString = nString.Trim
    ' An empty or all-blank result becomes "..." so the summary is never empty.
    If nString.Trim = "" Then
      nString = "..."
    End If

    ONORM_LongText2ShortText = nString

  End Function

  ''' <summary>
  ''' Climbs from the item toward the element whose name equals AVAattribute(24), the second-level
  ''' name set by ONORM_Attribute. The starting node itself is not examined. Each hg, og, lg or ulg
  ''' ancestor's nr attribute is prepended, so the outermost level comes first.
  ''' </summary>
  Private Function ONORM_ParentNode(ByVal nItemNode As XmlNode, ByVal nItem As String) As String

    'liefert die kompletter Eltern OZ bis zum Root ( Gliederungstief )

    Dim parentOZ As String                        ' node - oz
    Dim parentNode As XmlNode                     ' parent - node

    Try
      parentOZ = ""
      parentNode = nItemNode
      ' If no ancestor has the expected name, the climb reaches the top and dereferences Nothing.
      ' That exception, or a missing nr attribute, sends control to the Catch, which returns an
      ' empty string.
      Do While Not parentNode.ParentNode.Name.ToLower = AVAattribute(24).ToLower
        parentNode = parentNode.ParentNode
        If parentNode.Name.ToString.ToLower = ("hg").ToLower OrElse
           parentNode.Name.ToString.ToLower = ("og").ToLower OrElse
           parentNode.Name.ToString.ToLower = ("lg").ToLower OrElse
           parentNode.Name.ToString.ToLower = ("ulg").ToLower Then
          If parentOZ = "" Then
            parentOZ = parentNode.Attributes("nr").InnerText
          Else
            parentOZ = parentNode.Attributes("nr").InnerText + AVAtrennerNormal + parentOZ
          End If
        End If
      Loop

      ' nItem is appended last. With parents "01" and "02", nItem "03" and a separator of ".", the
      ' result is "01.02.03". An empty nItem returns only the parent chain.
      If Not nItem = "" Then
        If parentOZ = "" Then
          parentOZ = nItem
        Else
          parentOZ = parentOZ + AVAtrennerNormal + nItem
        End If
      End If

    Catch ex As Exception
      parentOZ = ""
    End Try

    Return parentOZ

  End Function


  ' ------------------------------------------------------
  'Grafik extrahieren und Base64-codiertes Bild-Element erstellen
  ' ------------------------------------------------------

  Private Function ONORM_GetImage(ByVal nRootItem As XmlNode, ByVal nAktItem As XmlNode) As String
    On Error Resume Next
    Dim ret As String = ""
    ' The grafiklinks element is looked up under the item's parent, and matching grafikelement
    ' entries are looked up under the root's grafiktabelle.
    If Not (IsNothing(nRootItem) OrElse IsNothing(nAktItem) OrElse IsNothing(XML_getNode(nAktItem.ParentNode, "grafiklinks"))) Then
      For Each nNode As XmlNode In XML_getNode(nAktItem.ParentNode, "grafiklinks").ChildNodes
        If nNode.Name.ToString.ToLower = ("grafiklink").ToLower Then
          Dim objNummer As String = nNode.Attributes("linkid").InnerText
          If Not objNummer.Trim = "" Then
            ' Each link with a non-blank linkid is matched by trimmed id. Exit For stops at the
            ' first match, so each link adds at most one image element, and several links
            ' concatenate several elements.
            For Each objNode As XmlNode In XML_getNode(nRootItem, "grafiktabelle").ChildNodes
              If objNode.Name.ToString.ToLower = ("grafikelement").ToLower AndAlso
                  objNode.Attributes("id").InnerText.Trim = objNummer.Trim Then
                Dim objName As String = XML_getValueString(objNode, "bezeichnung", XML_Attribut.InnerText, "")
                Dim objType As String = XML_getValueString(objNode, "format", XML_Attribut.InnerText, "")
                ret = ret + "<image Encoding=""base64"""
                ' The Name and Type attributes are written only when their source values are
                ' non-empty. ID and the daten content are always written.
                If Not objName = "" Then
                  ret = ret + " Name=""" + objName + """"
                End If
                If Not objType = "" Then
                  ret = ret + " Type=""" + objType + """"
                End If
                ret = ret + " ID=""" + objNummer + """"
                ret = ret + ">"
                ret = ret + XML_getValueString(objNode, "daten", XML_Attribut.InnerText, "")
                ret = ret + "</image>"
                Exit For
              End If
            Next
          End If
        End If
      Next
    End If

    Return (ret)

  End Function

  Private Function ONORM_LVAttrib(ByVal nItemNode As XmlNode, ByVal nHeader As String) As String
    On Error Resume Next

    Dim str As String = nHeader

    ' The values come from the lb element under the item's grandparent. Spaces become non-breaking
    ' to match the header labels.
    str = Replace(str, "%1%", XML_getValueString(nItemNode.ParentNode.ParentNode, "lb\bezeichnung", XML_Attribut.InnerText, "").Replace(" ", "&nbsp;"), 1, -1, CompareMethod.Text)
    str = Replace(str, "%2%", XML_getValueString(nItemNode.ParentNode.ParentNode, "lb\lbkennung", XML_Attribut.InnerText, "").Replace(" ", "&nbsp;"), 1, -1, CompareMethod.Text)
    str = Replace(str, "%3%", XML_getValueString(nItemNode.ParentNode.ParentNode, "lb\versionsnummer", XML_Attribut.InnerText, "").Replace(" ", "&nbsp;"), 1, -1, CompareMethod.Text)
    str = Replace(str, "%4%", XML_getValueString(nItemNode.ParentNode.ParentNode, "lb\versionsdatum", XML_Attribut.InnerText, "").Replace(" ", "&nbsp;"), 1, -1, CompareMethod.Text)
    str = Replace(str, "%5%", XML_getValueString(nItemNode.ParentNode.ParentNode, "lb\status", XML_Attribut.InnerText, "").Replace(" ", "&nbsp;"), 1, -1, CompareMethod.Text)

    ' daten löschen
    str = Replace(str, "%1%", "&nbsp;", 1, -1, CompareMethod.Text)
    ' After the first pass, placeholders remain only where On Error Resume Next skipped a failing
    ' replacement, for example when the grandparent is Nothing. This pass turns any that remain
    ' into blanks.
    str = Replace(str, "%2%", "&nbsp;", 1, -1, CompareMethod.Text)
    str = Replace(str, "%3%", "&nbsp;", 1, -1, CompareMethod.Text)
    str = Replace(str, "%4%", "&nbsp;", 1, -1, CompareMethod.Text)
    str = Replace(str, "%5%", "&nbsp;", 1, -1, CompareMethod.Text)


    ONORM_LVAttrib = str
  End Function


End Class
