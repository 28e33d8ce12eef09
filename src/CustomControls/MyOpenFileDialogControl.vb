' Drives a customised open-file dialog that previews estimate files before they are opened: it
' builds the file-type filter from the import type and localised strings, then reacts to file,
' folder and filter events by checking the selected file. A file with a GAEB extension (.x81,
' .x82, .x83) is read by GAEB_Attribute and a .onlv file by ONORM_Attribute. Both fill the shared
' AVAattribute array and the node counters, and readGAEB or readONORM copy those values into the
' preview labels. The OK button is disabled on every check and enabled again only after a file has
' been read without error.
Imports System.IO

Namespace CustomControls
Public Class MyOpenFileDialogControl
    Inherits FileDialogExtenders.FileDialogControlBase

    ''' <summary>
    ''' 1-based index of the active filter entry, as used by FileDlgFilterIndex; set while preparing
    ''' the dialog and again in CheckFile when the filter changes.
    ''' </summary>
    Private AktIndex As Integer = 1
    ''' <summary>
    ''' Path of the last selected file that existed on disk; kept so a later filter change can
    ''' re-check it against the new filter's extensions.
    ''' </summary>
    Private AktFile As String = ""
    ''' <summary>
    ''' Filter index reported by the latest filter-change event; CheckFile compares it with AktIndex
    ''' to see whether the filter really changed.
    ''' </summary>
    Private TmpIndex As Integer = 1
    Private InitialDirectory As String = ""
    ''' <summary>
    ''' Localised UI strings addressed by fixed index (for example 17 for the idle heading, 18 while
    ''' reading, 19 on a read error, 16 and 89 for the filter descriptions).
    ''' </summary>
    Private LanguageAttrib() As String
    ''' <summary>
    ''' Shared result slots (0 to 50) filled by GAEB_Attribute or ONORM_Attribute and read by
    ''' readGAEB/readONORM: 0–9 header texts, 10–16 price-component labels, 17 date/time, 18–21 node
    ''' counts, 27 position mask, 28 level count, 29 full level mask, 30 mask without the index
    ''' level, 31 onward one mask per level.
    ''' </summary>
    Private AVAattribute(50) As String
    Private IsUpdate As Boolean = False
    Private ImportType As String = ""
    Private FileExtension As String = ""

    ''' <summary>
    ''' Stores the settings that OnPrepareMSDialog later reads, and sizes the fonts from the
    ''' screen's horizontal DPI before building the controls.
    ''' </summary>
    Public Sub New(ByVal xInitialDirectory As String, ByVal xLanguageAttrib() As String, ByVal xVersion As String, ByVal xIsUpdate As Boolean, ByVal xImportType As String, ByVal xFileExtension As String)

        ' With Resume Next any failure here, such as the DPI query, is skipped and construction
        ' continues; a DPI of 0 would make the font-size division fail silently too.
        On Error Resume Next
        ' Dieser Aufruf ist für den Designer erforderlich.

        Dim mGraphics As Graphics
        Dim mHdcc As IntPtr
        Dim lngXPixelsPerInch As Integer
        mGraphics = Me.CreateGraphics()
        mHdcc = mGraphics.GetHdc()
        ' Asks GDI for the logical pixels per inch of the control's device context, the only value
        ' taken from the handle.
        lngXPixelsPerInch = apiGetDeviceCaps(mHdcc, LOGPIXELSX)

        InitialDirectory = xInitialDirectory
        LanguageAttrib = xLanguageAttrib
        IsUpdate = xIsUpdate
        ImportType = xImportType
        FileExtension = xFileExtension

        Dim i As Integer
        ' Starts every slot as an empty string so the first read finds no Nothing entries.
        For i = 0 To UBound(AVAattribute, 1)
            AVAattribute(i) = ""
        Next

        ' The device context is released and the Graphics disposed before InitializeComponent
        ' runs. The font size there is CInt(792 / DPI): at 96 DPI 8.25 rounds to 8, at 120 DPI 6.6
        ' rounds to 7, so higher DPI gives a smaller point size.
        mGraphics.ReleaseHdc(mHdcc)
        mGraphics.Dispose()

        InitializeComponent(New Font("Microsoft Sans Serif", CInt(792 / lngXPixelsPerInch)), New Font("Microsoft Sans Serif", CInt(792 / lngXPixelsPerInch), FontStyle.Bold), xVersion)

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Sets the labels, filter, preselected filter entry and initial folder before handing over to
    ''' the base preparation, which is called last.
    ''' </summary>
    Protected Overrides Sub OnPrepareMSDialog()
        On Error Resume Next

        ' Takes the dialog's current filter index as the baseline, so only a later change to a
        ' different index triggers a re-check in CheckFile.
        AktIndex = Me.FileDlgFilterIndex

        Label0.ForeColor = Color.Black
        Label001.Text = LanguageAttrib(1)
        Label002.Text = LanguageAttrib(2)
        Label003.Text = LanguageAttrib(3)
        Label004.Text = LanguageAttrib(4)
        Label005.Text = LanguageAttrib(5)
        Label006.Text = LanguageAttrib(6)
        Label007.Text = LanguageAttrib(7)
        Label008.Text = LanguageAttrib(8)
        Label009.Text = LanguageAttrib(9)
        Label010.Text = LanguageAttrib(10)
        Label011.Text = LanguageAttrib(11)
        Label012.Text = LanguageAttrib(12)
        ' Label021 deliberately takes string 87, not 13, so the caption indices are not a plain
        ' sequence.
        Label021.Text = LanguageAttrib(87)
        Label022.Text = LanguageAttrib(14)
        Label023.Text = LanguageAttrib(15)
        ' The value labels are brought in front of the caption labels so their text is not hidden
        ' where the two overlap.
        Label101.BringToFront()
        Label102.BringToFront()
        Label103.BringToFront()
        Label104.BringToFront()
        Label105.BringToFront()
        Label106.BringToFront()
        Label107.BringToFront()
        Label108.BringToFront()
        Label109.BringToFront()
        Label110.BringToFront()
        Label111.BringToFront()
        Label112.BringToFront()
        Label121.BringToFront()
        Label122.BringToFront()
        Label123.BringToFront()

        I_AssemblyVersion.BringToFront()

        ' Places the version label 10 pixels from the right edge of the control.
        I_AssemblyVersion.Left = Me.Width - I_AssemblyVersion.Width - 10

        ' Registry access helper; only used below to read the last-used import type.
        Dim mReg As New INIRegistry
        Dim mInitInfo As String = ""

        ' Both branches build the same three filter layouts (GAEB only, ONORM only, both); they
        ' differ in how the initial filter entry is chosen.
        If IsUpdate = False Then
            If ImportType = "GAEB" Then
                mInitInfo = LanguageAttrib(16) + " (DA XML) (*.x81,*.x82,*.x83)|*.x81;*.x82;*.x83|" +
                    LanguageAttrib(16) + " (DA XML) (*.x81)|*.x81|" +
                    LanguageAttrib(16) + " (DA XML) (*.x82)|*.x82|" +
                    LanguageAttrib(16) + " (DA XML) (*.x83)|*.x83"
                FileDlgFilter = mInitInfo
            ElseIf ImportType = "ONORM" Then
                mInitInfo = LanguageAttrib(89) + " (A2063) (*.onlv)|*.onlv"
                FileDlgFilter = mInitInfo
            Else
                mInitInfo = LanguageAttrib(16) + " (DA XML) (*.x81,*.x82,*.x83)|*.x81;*.x82;*.x83|" +
                    LanguageAttrib(16) + " (DA XML) (*.x81)|*.x81|" +
                    LanguageAttrib(16) + " (DA XML) (*.x82)|*.x82|" +
                    LanguageAttrib(16) + " (DA XML) (*.x83)|*.x83|" +
                    LanguageAttrib(89) + " (A2063) (*.onlv)|*.onlv"
                FileDlgFilter = mInitInfo
                ' With both formats offered, the stored LastType value (default "GAEB") decides
                ' the start entry: "ONORM" preselects the .onlv filter.
                If mReg.QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastType", "GAEB") = "ONORM" Then
                    ' Splitting on "|" gives description/pattern pairs, so the patterns sit at odd
                    ' indices 1, 3, 5 and so on; mIndex counts the pairs to get the 1-based filter
                    ' index.
                    Dim mAVA As String() = Split(mInitInfo, "|", -1, CompareMethod.Text)
                    Dim mIndex As Integer = 0
                    Dim mIndexAkt As Integer
                    For mIndexAkt = 1 To UBound(mAVA) Step 2
                        mIndex += 1
                        ' Trace for the combined filter: it splits into 10 parts, "*.onlv" is at
                        ' index 9 and is the fifth pair, so the filter index becomes 5.
                        If mAVA(mIndexAkt).ToLower = "*.onlv".ToLower Then
                            AktIndex = mIndex
                            Me.FileDlgFilterIndex = AktIndex
                            Exit For
                        End If
                    Next
                End If
            End If
        Else
            If ImportType = "GAEB" Then
                mInitInfo = LanguageAttrib(16) + " (DA XML) (*.x81,*.x82,*.x83)|*.x81;*.x82;*.x83|" +
                   LanguageAttrib(16) + " (DA XML) (*.x81)|*.x81|" +
                   LanguageAttrib(16) + " (DA XML) (*.x82)|*.x82|" +
                   LanguageAttrib(16) + " (DA XML) (*.x83)|*.x83"
            ElseIf ImportType = "ONORM" Then
                mInitInfo = LanguageAttrib(89) + " (A2063) (*.onlv)|*.onlv"
            Else
                mInitInfo = LanguageAttrib(16) + " (DA XML) (*.x81,*.x82,*.x83)|*.x81;*.x82;*.x83|" +
                    LanguageAttrib(16) + " (DA XML) (*.x81)|*.x81|" +
                    LanguageAttrib(16) + " (DA XML) (*.x82)|*.x82|" +
                    LanguageAttrib(16) + " (DA XML) (*.x83)|*.x83|" +
                    LanguageAttrib(89) + " (A2063) (*.onlv)|*.onlv"
            End If
            ' In update mode the filter is assigned once after the branches, since all three share
            ' it.
            FileDlgFilter = mInitInfo
            ' The given extension (expected with a leading dot, like ".x82") is matched against
            ' the single-extension patterns; "*" + ".x82" equals the third pattern, giving filter
            ' index 3 in both the GAEB and the combined layout.
            If FileExtension <> "" Then
                Dim mAVA As String() = Split(mInitInfo, "|", -1, CompareMethod.Text)
                Dim mIndex As Integer = 0
                Dim mIndexAkt As Integer
                For mIndexAkt = 1 To UBound(mAVA) Step 2
                    mIndex += 1
                    If mAVA(mIndexAkt).ToLower = "*" + FileExtension.ToLower Then
                        AktIndex = mIndex
                        Me.FileDlgFilterIndex = AktIndex
                        Exit For
                    End If
                Next
            End If

        End If

        ' Resets the heading and value labels so nothing from an earlier session shows before a
        ' file is selected.
        ClearDef()

        ' GetFullPath turns a relative start folder into an absolute one; an invalid path throws
        ' here and Resume Next skips the assignment.
        Me.FileDlgInitialDirectory = System.IO.Path.GetFullPath(InitialDirectory)
        MyBase.OnPrepareMSDialog()

    End Sub
    ''' <summary>
    ''' Each file selection is checked at once; CheckFile decides whether it can be previewed.
    ''' </summary>
    Private Sub MyOpenFileDialogControl_FileNameChanged(sender As System.Windows.Forms.IWin32Window, FilePath As String) Handles Me.EventFileNameChanged

        CheckFile(FilePath)

    End Sub

    ''' <summary>
    ''' A folder path never passes File.Exists, so selecting a folder clears the preview and leaves
    ''' OK disabled.
    ''' </summary>
    Private Sub MyOpenFileDialogControl_FolderNameChanged(sender As System.Windows.Forms.IWin32Window, FilePath As String) Handles Me.EventFolderNameChanged

        On Error Resume Next
        CheckFile(FilePath)

    End Sub

    ''' <summary>
    ''' Only records the new index; CheckFile with no path then re-tests the last file against the
    ''' new filter.
    ''' </summary>
    Private Sub MyOpenFileDialogControl_EventFilterChanged(sender As System.Windows.Forms.IWin32Window, Index As Integer) Handles Me.EventFilterChanged

        On Error Resume Next
        TmpIndex = Index
        CheckFile()

    End Sub

    ''' <summary>
    ''' Closing is never cancelled here; the OK button state is the only gate on accepting a file.
    ''' </summary>
    Private Sub MyOpenFileDialogControl_ClosingDialog(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.EventClosingDialog

        On Error Resume Next

        e.Cancel = False

    End Sub


    ''' <summary>
    ''' Decides whether AktFile may be previewed, then always clears the panel and disables OK
    ''' before calling the matching reader. An empty nFile means a filter change: the last file is
    ''' kept only if its extension is in the newly selected filter.
    ''' </summary>
    Private Sub CheckFile(Optional ByVal nFile As String = "")

        On Error Resume Next

        Dim mOk As Boolean = False

        ' A non-empty path that does not exist leaves mOk False, and AktFile keeps its previous
        ' value.
        If nFile <> "" Then
            If File.Exists(nFile) Then
                If nFile <> AktFile Then
                    AktFile = nFile
                End If
                mOk = True
            End If
        Else
            ' When the event reports the index already stored, mOk stays False and the panel ends
            ' cleared with OK disabled.
            If AktIndex <> TmpIndex Then
                AktIndex = TmpIndex
                ' Re-reads the filter string currently set on the dialog, so both filter layouts
                ' built in OnPrepareMSDialog are handled.
                Dim mAVA As String() = Split(Me.FileDlgFilter, "|", -1, CompareMethod.Text)
                ' Starts with one empty slot at index 0 so that entry k of mAVAtyp matches the
                ' 1-based filter index k.
                Dim mAVAtyp() As String = {""}
                Dim mIndexAkt As Integer
                For mIndexAkt = 1 To UBound(mAVA) Step 2
                    ReDim Preserve mAVAtyp(UBound(mAVAtyp) + 1)
                    ' Removes "*." and spaces from each pattern: "*.x81;*.x82;*.x83" becomes
                    ' "x81;x82;x83".
                    mAVAtyp(UBound(mAVAtyp)) = Replace(Replace(mAVA(mIndexAkt), "*.", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text)
                Next
                ' An index beyond the number of filter entries throws here and Resume Next skips
                ' the rest of this branch, leaving mOk False.
                Dim mErw As String() = Split(mAVAtyp(AktIndex), ";", -1, CompareMethod.Text)
                If File.Exists(AktFile) Then
                    Dim mIndex As Integer
                    For mIndex = 0 To UBound(mErw)
                        ' Compares the last length+1 characters of the path with "." + extension:
                        ' for "D:\a\b.X82" and "x82", Right gives ".X82", lower-cased ".x82", a
                        ' match; matching is case-insensitive.
                        If "." + mErw(mIndex).Trim.ToLower = Strings.Right(AktFile, mErw(mIndex).Trim.ToLower.Length + 1).ToLower Then
                            mOk = True
                        End If
                    Next
                End If
            End If
        End If

        ' OK is disabled before any reading; only a successful readGAEB or readONORM turns it back
        ' on.
        Me.FileDlgEnableOkBtn = False

        ClearDef()

        If mOk Then
            ' Wrapping in "|" delimiters forces a whole-extension match, so ".x8" or an empty
            ' extension ("||") does not match; text comparison ignores case, so ".X81" matches.
            If InStr("|.x81|.x82|.x83|", "|" + Path.GetExtension(AktFile) + "|", CompareMethod.Text) > 0 Then
                Call readGAEB()
            ElseIf InStr("|.onlv|", "|" + Path.GetExtension(AktFile) + "|", CompareMethod.Text) > 0 Then
                Call readONORM()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Restores the idle heading with an empty tooltip and blanks all value labels; Refresh
    ''' repaints at once so stale values vanish before a slow read.
    ''' </summary>
    Private Sub ClearDef()

        On Error Resume Next

        ToolTip1.SetToolTip(Label0, "")
        Label0.Text = UCase(LanguageAttrib(17))

        Label101.Text = ""
        Label102.Text = ""
        Label103.Text = ""
        Label104.Text = ""
        Label105.Text = ""
        Label106.Text = ""
        Label107.Text = ""
        Label108.Text = ""
        Label109.Text = ""
        Label110.Text = ""
        Label111.Text = ""
        Label112.Text = ""
        Label121.Text = ""
        Label122.Text = ""
        Label123.Text = ""

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Shows a "reading" state, parses the file through GAEB_Attribute, tidies the shared values
    ''' and fills the labels; any error text or exception shows the error heading with the message
    ''' as tooltip and keeps OK disabled.
    ''' </summary>
    Private Sub readGAEB()

        Try

            ' Clears the tooltip object declared further down before new values are shown.
            toolTipLabel104.RemoveAll()

            ' The heading is switched to the reading text in orange and repainted before the
            ' parse, which can take a while for large files.
            Label0.Text = LanguageAttrib(18)
            Label0.ForeColor = Color.OrangeRed
            Me.Refresh()

            Dim mReadErr As String = ""
            ' Passing Nothing makes GAEB_Attribute load the file itself; an empty return string
            ' means success.
            mReadErr = GAEB_Attribute(Nothing, AktFile)
            If mReadErr = "" Then
                Dim mIndex As Integer
                For mIndex = 0 To UBound(AVAattribute)
                    If IsNothing(AVAattribute(mIndex)) Then AVAattribute(mIndex) = ""
                    ' Line breaks become ", " so multi-line values fit a one-line label. CRLF is
                    ' replaced first so it becomes one separator rather than two from the later CR
                    ' and LF passes.
                    If InStr(" " + AVAattribute(mIndex).ToString, vbCrLf, CompareMethod.Text) > 0 Then AVAattribute(mIndex) = Replace(AVAattribute(mIndex), vbCrLf, ", ", 1, -1, CompareMethod.Text)
                    If InStr(" " + AVAattribute(mIndex).ToString, vbLf + vbCr, CompareMethod.Text) > 0 Then AVAattribute(mIndex) = Replace(AVAattribute(mIndex), vbLf + vbCr, ", ", 1, -1, CompareMethod.Text)
                    If InStr(" " + AVAattribute(mIndex).ToString, vbCr, CompareMethod.Text) > 0 Then AVAattribute(mIndex) = Replace(AVAattribute(mIndex), vbCr, ", ", 1, -1, CompareMethod.Text)
                    If InStr(" " + AVAattribute(mIndex).ToString, vbLf, CompareMethod.Text) > 0 Then AVAattribute(mIndex) = Replace(AVAattribute(mIndex), vbLf, ", ", 1, -1, CompareMethod.Text)
                Next
                ' Slots 19–21 (text, title and position counts) fall back to "0" when blank or not
                ' numeric, so the CInt calls below cannot fail on them.
                If AVAattribute(19).Trim <> "" AndAlso IsNumeric(AVAattribute(19)) Then Else AVAattribute(19) = "0"
                If AVAattribute(20).Trim <> "" AndAlso IsNumeric(AVAattribute(20)) Then Else AVAattribute(20) = "0"
                If AVAattribute(21).Trim <> "" AndAlso IsNumeric(AVAattribute(21)) Then Else AVAattribute(21) = "0"

                Label0.Text = UCase(LanguageAttrib(17))
                Label0.ForeColor = Color.Black

                ' The label order differs from the slot order: label 101 shows slot 2, label 103
                ' slot 1 and label 104 the full level mask in slot 29.
                Label101.Text = AVAattribute(2) & "                    "
                Label102.Text = AVAattribute(3) & "                    "
                Label103.Text = AVAattribute(1) & "                    "
                Label104.Text = AVAattribute(29) & "                    "
                Label105.Text = AVAattribute(4) & "                    "
                Label106.Text = AVAattribute(5) & "                    "
                Label107.Text = AVAattribute(17) & "                    "
                Label108.Text = AVAattribute(8) & "                    "
                Label109.Text = AVAattribute(9) & "                    "
                ' "#,##0" adds group separators, so a count of 12345 shows as "12,345" with the
                ' current culture's separator.
                Label110.Text = Format(CInt(AVAattribute(20).ToString), "#,##0") & "                    "
                Label111.Text = Format(CInt(AVAattribute(21).ToString), "#,##0") & "                    "
                Label112.Text = Format(CInt(AVAattribute(19).ToString), "#,##0") & "                    "
                Label121.Text = AVAattribute(0) & "                    "
                Label122.Text = AVAattribute(6) & "                    "
                Label123.Text = AVAattribute(7) & "                    "
                FileDlgEnableOkBtn = True
                Me.Refresh()
            Else
                ' Error returned by GAEB_Attribute (an exception message caught there) is shown as
                ' the tooltip of the uppercased error heading.
                Label0.Text = UCase(LanguageAttrib(19))
                ToolTip1.SetToolTip(Label0, mReadErr)
                Label0.ForeColor = Color.Red
                FileDlgEnableOkBtn = False
                Me.Refresh()
            End If

        Catch ex As Exception
            ' Reached for exceptions outside GAEB_Attribute, such as a failure while filling the
            ' labels, and handled the same way as a returned error.
            Label0.Text = UCase(LanguageAttrib(19))
            ToolTip1.SetToolTip(Label0, ex.Message)
            Label0.ForeColor = Color.Red
            FileDlgEnableOkBtn = False
            Me.Refresh()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Same display flow as readGAEB, but the values come from ONORM_Attribute.
    ''' </summary>
    Private Sub readONORM()

        Try

            toolTipLabel104.RemoveAll()

            Label0.Text = LanguageAttrib(18)
            Label0.ForeColor = Color.OrangeRed
            Me.Refresh()

            Dim mReadErr As String = ""
            ' ONORM_Attribute clears the array before loading, so a failed read leaves no values
            ' from a previous file.
            mReadErr = ONORM_Attribute(Nothing, AktFile)
            If mReadErr = "" Then
                Dim mIndex As Integer
                For mIndex = 0 To UBound(AVAattribute)
                    If IsNothing(AVAattribute(mIndex)) Then AVAattribute(mIndex) = ""
                    If InStr(" " + AVAattribute(mIndex).ToString, vbCrLf, CompareMethod.Text) > 0 Then AVAattribute(mIndex) = Replace(AVAattribute(mIndex), vbCrLf, ", ", 1, -1, CompareMethod.Text)
                    If InStr(" " + AVAattribute(mIndex).ToString, vbLf + vbCr, CompareMethod.Text) > 0 Then AVAattribute(mIndex) = Replace(AVAattribute(mIndex), vbLf + vbCr, ", ", 1, -1, CompareMethod.Text)
                    If InStr(" " + AVAattribute(mIndex).ToString, vbCr, CompareMethod.Text) > 0 Then AVAattribute(mIndex) = Replace(AVAattribute(mIndex), vbCr, ", ", 1, -1, CompareMethod.Text)
                    If InStr(" " + AVAattribute(mIndex).ToString, vbLf, CompareMethod.Text) > 0 Then AVAattribute(mIndex) = Replace(AVAattribute(mIndex), vbLf, ", ", 1, -1, CompareMethod.Text)
                Next
                If AVAattribute(19).Trim <> "" AndAlso IsNumeric(AVAattribute(19)) Then Else AVAattribute(19) = "0"
                If AVAattribute(20).Trim <> "" AndAlso IsNumeric(AVAattribute(20)) Then Else AVAattribute(20) = "0"
                If AVAattribute(21).Trim <> "" AndAlso IsNumeric(AVAattribute(21)) Then Else AVAattribute(21) = "0"

                Label0.Text = UCase(LanguageAttrib(17))
                Label0.ForeColor = Color.Black

                Label101.Text = AVAattribute(2) & "                    "
                Label102.Text = AVAattribute(3) & "                    "
                Label103.Text = AVAattribute(1) & "                    "
                ' For ONORM files slot 29 holds the fixed level mask chosen from the top grouping
                ' element.
                Label104.Text = AVAattribute(29) & "                    "
                Label105.Text = AVAattribute(4) & "                    "
                Label106.Text = AVAattribute(5) & "                    "
                Label107.Text = AVAattribute(17) & "                    "
                Label108.Text = AVAattribute(8) & "                    "
                Label109.Text = AVAattribute(9) & "                    "
                Label110.Text = Format(CInt(AVAattribute(20).ToString), "#,##0") & "                    "
                Label111.Text = Format(CInt(AVAattribute(21).ToString), "#,##0") & "                    "
                Label112.Text = Format(CInt(AVAattribute(19).ToString), "#,##0") & "                    "
                Label121.Text = AVAattribute(0) & "                    "
                Label122.Text = AVAattribute(6) & "                    "
                Label123.Text = AVAattribute(7) & "                    "
                FileDlgEnableOkBtn = True
                Me.Refresh()
            Else
                Label0.Text = UCase(LanguageAttrib(19))
                ToolTip1.SetToolTip(Label0, mReadErr)
                Label0.ForeColor = Color.Red
                FileDlgEnableOkBtn = False
                Me.Refresh()
            End If

        Catch ex As Exception
            Label0.Text = UCase(LanguageAttrib(19))
            ToolTip1.SetToolTip(Label0, ex.Message)
            Label0.ForeColor = Color.Red
            FileDlgEnableOkBtn = False
            Me.Refresh()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Tooltip whose entries are removed at the start of each read.
    ''' </summary>
    Private toolTipLabel104 As New System.Windows.Forms.ToolTip()

    ''' <summary>
    ''' Loads a GAEB DA XML file unless a document is passed in, fills the AVAattribute slots from
    ''' fixed element paths, derives a level mask from the BoQBkdn entries and counts text, title
    ''' and position nodes. Returns "" on success or the caught exception's message.
    ''' </summary>
    Private Function GAEB_Attribute(ByVal nDoc As System.Xml.XmlDocument, ByVal nPfad As String) As String
        Dim ReturnValue As String = ""
        Try
            ' When nDoc is Nothing and the file is missing, the method returns "" below without
            ' clearing the array, so the previous values remain in place.
            If IsNothing(nDoc) AndAlso File.Exists(nPfad) Then
                Dim mDoc As New System.Xml.XmlDocument
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched while parsing.
                mDoc.XmlResolver = Nothing
                Dim mText As String
                mText = System.IO.File.ReadAllText(nPfad, System.Text.Encoding.UTF8)
                mText = Replace(mText, Chr(1), " ", 1, -1, CompareMethod.Text) ' Trennzeichen im Vista Datenaustausch
                mDoc.LoadXml(mText)
                nDoc = mDoc
                mDoc = Nothing
            End If
            ' Any failure from here on, including a missing BOQInfo section, is caught and
            ' returned as the error text.
            If nDoc Is Nothing Then Return ReturnValue
            Dim mIndex As Integer
            ' Clears every slot so values from a previously read file cannot survive into this
            ' one.
            For mIndex = 0 To UBound(AVAattribute)
                AVAattribute(mIndex) = ""
            Next

            ' Paths are backslash-separated element names resolved by the _XML helper; the last
            ' argument is the value used when the element is absent.
            AVAattribute(0) = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\Version", _XML.XML_Attribut.InnerText, "")
            AVAattribute(1) = _XML.XML_getValueString(nDoc, "GAEB\Award\DP", _XML.XML_Attribut.InnerText, "")
            AVAattribute(2) = _XML.XML_getValueString(nDoc, "GAEB\PrjInfo\NamePrj", _XML.XML_Attribut.InnerText, "")
            AVAattribute(3) = _XML.XML_getValueString(nDoc, "GAEB\PrjInfo\LblPrj", _XML.XML_Attribut.InnerText, "")
            AVAattribute(4) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\Name", _XML.XML_Attribut.InnerText, "")
            AVAattribute(5) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblBoQ", _XML.XML_Attribut.InnerText, "")
            AVAattribute(6) = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\ProgName", _XML.XML_Attribut.InnerText, "")
            AVAattribute(7) = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\ProgSystem", _XML.XML_Attribut.InnerText, "")

            ' The currency code and its label default to "EUR" and "Euro" when the file gives
            ' none.
            AVAattribute(8) = _XML.XML_getValueString(nDoc, "GAEB\Award\AwardInfo\Cur", _XML.XML_Attribut.InnerText, "EUR")
            AVAattribute(9) = _XML.XML_getValueString(nDoc, "GAEB\Award\AwardInfo\CurLbl", _XML.XML_Attribut.InnerText, "Euro")
            AVAattribute(10) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblTime", _XML.XML_Attribut.InnerText, "")
            AVAattribute(11) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp1", _XML.XML_Attribut.InnerText, "")
            AVAattribute(12) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp2", _XML.XML_Attribut.InnerText, "")
            AVAattribute(13) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp3", _XML.XML_Attribut.InnerText, "")
            AVAattribute(14) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp4", _XML.XML_Attribut.InnerText, "")
            AVAattribute(15) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp5", _XML.XML_Attribut.InnerText, "")
            AVAattribute(16) = _XML.XML_getValueString(nDoc, "GAEB\Award\BoQ\BOQInfo\LblUPComp6", _XML.XML_Attribut.InnerText, "")
            ' Date and time are joined with three spaces only when both are present; otherwise
            ' slot 17 keeps the date alone or stays empty.
            AVAattribute(17) = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\Date", _XML.XML_Attribut.InnerText, "")
            Dim mTime As String = _XML.XML_getValueString(nDoc, "GAEB\GAEBInfo\Time", _XML.XML_Attribut.InnerText, "")
            If AVAattribute(17) <> "" AndAlso mTime <> "" Then AVAattribute(17) = AVAattribute(17) + "   " + mTime

            AVAattribute(18) = "0" ' Anzahl Knoten
            AVAattribute(19) = "0" ' Anzahl Text
            AVAattribute(20) = "0" ' Anzahl Titel
            AVAattribute(21) = "0" ' Anzahl Positionen

            AVAattribute(27) = "0" ' PositionsNummerStruktur
            AVAattribute(28) = "0" ' HierarchieStufenHöchste
            AVAattribute(29) = "" ' HierarchieStufenStruktur
            AVAattribute(30) = ""

            ' Each BoQBkdn child is one numbering level, in file order; slot 28 counts them and
            ' the fill character marks the level type.
            For Each mOrdner As System.Xml.XmlNode In _XML.XML_getNode(nDoc, "GAEB\Award\BoQ\BOQInfo").ChildNodes
                If mOrdner.Name.ToString.ToLower = "BoQBkdn".ToLower Then
                    ' Every BoQBkdn raises the level count, even with a Type not listed below,
                    ' which then adds no mask part.
                    AVAattribute(28) = (CLng(AVAattribute(28)) + 1).ToString
                    Dim mZeichen As String = ""
                    Dim mType As String = _XML.XML_getValueString(mOrdner, "Type", _XML.XML_Attribut.InnerText, "")
                    Dim mLength As String = _XML.XML_getValueString(mOrdner, "Length", _XML.XML_Attribut.InnerText, "0")

                    ' Lot and BoQLevel use the level number as fill character, Item uses "P" and
                    ' Index "I": Lot length 2, BoQLevel length 2, Item length 4 and Index length 1
                    ' give "11.22.PPPP.I".
                    If mType.ToLower = "Lot".ToLower Then
                        mZeichen = AVAattribute(28)
                    ElseIf mType.ToLower = "BoQLevel".ToLower Then
                        mZeichen = AVAattribute(28)
                    ElseIf mType.ToLower = "Item".ToLower Then
                        mZeichen = "P"
                    ElseIf mType.ToLower = "Index".ToLower Then
                        mZeichen = "I"
                    End If

                    ' A Length that is not numeric makes CInt throw, which ends the whole read
                    ' with that message.
                    If mZeichen <> "" Then
                        If mZeichen = "P" Then
                            AVAattribute(27) = StrDup(CInt(mLength), mZeichen)
                        End If
                        ' Level n's mask goes to slot 30 + n; with more than 20 levels the index
                        ' passes 50 and the resulting exception is returned as the error text.
                        AVAattribute(30 + CInt(AVAattribute(28))) = StrDup(CInt(mLength), mZeichen)
                        If AVAattribute(30) = "" Then
                            AVAattribute(30) = StrDup(CInt(mLength), mZeichen)
                        Else
                            ' Level masks are joined with AVAtrennerNormal, so the example becomes
                            ' "11.22.PPPP.I".
                            AVAattribute(30) = AVAattribute(30) + AVAtrennerNormal + StrDup(CInt(mLength), mZeichen)
                        End If
                    End If
                End If
            Next
            ' GAEB Ebenen
            '   A          BoQInfo/BoQBkdn[1]  Type=Item   LblBoQBkdn=Pos.-Nummer      Length="3"  Num="n" 
            '   B          BoQInfo/BoQBkdn[2]  Type=Lot    LblBoQBkdn=Los              Length="2"  Num="n" Alignment="right" FillChar=‚0’ 
            '   C          BoQInfo/BoQBkdn[3]  Type=BoQLevel   LblBoQBkdn=Ebene        Length="3"  Num="n" Alignment="right" FillChar=‚0’ 
            '   D…4(5.6…)  BoQInfo/BoQBkdn[…] Type=Index         Length="1"  Num="n" Alignment="right" 

            AVAattribute(29) = AVAattribute(30)
            ' Slot 29 keeps the full mask; slot 30 drops the index level, first with its
            ' separator, then any bare "I" when the index level comes first, giving "11.22.PPPP".
            AVAattribute(30) = Replace(AVAattribute(30), AVAtrennerNormal + "I", "", 1, -1, CompareMethod.Text)
            AVAattribute(30) = Replace(AVAattribute(30), "I", "", 1, -1, CompareMethod.Text)

            ' The stripped mask split into levels, e.g. {"11", "22", "PPPP"}.
            AVAstruktur = Split(AVAattribute(30), AVAtrennerNormal, -1, CompareMethod.Text)

            ' Counters are class fields filled by the recursive walk, so they must be zeroed
            ' before every count.
            KnotenAnz = 0
            KnotenAnzText = 0
            KnotenAnzTitel = 0
            KnotenAnzPos = 0
            KnotenAkt = 0
            KnotenAktText = 0
            KnotenAktTitel = 0
            KnotenAktPos = 0

            ' The walk starts at the GAEB root, so items anywhere in the document are counted.
            KnotenZaehlenGAEB(_XML.XML_getNode(nDoc, "GAEB"), True)

            AVAattribute(18) = KnotenAnz.ToString
            AVAattribute(19) = KnotenAnzText.ToString
            AVAattribute(20) = KnotenAnzTitel.ToString
            AVAattribute(21) = KnotenAnzPos.ToString

            ReturnValue = ""

        Catch ex As Exception
            ' Exceptions become the return value; callers treat any non-empty string as failure.
            ReturnValue = ex.Message
        Finally
        End Try

        Return ReturnValue

    End Function

#Region "KnotenZaehlen"

    ''' <summary>
    ''' Running totals written by KnotenZaehlenGAEB and KnotenZaehlenONORM and copied into slots
    ''' 18–21 after each walk.
    ''' </summary>
    Private KnotenAnz As Long
    Private KnotenAnzText As Long
    Private KnotenAnzTitel As Long
    Private KnotenAnzPos As Long
    Private KnotenAnzMenge As Long
    Private KnotenAkt As Long
    Private KnotenAktText As Long
    Private KnotenAktTitel As Long
    Private KnotenAktPos As Long
    Private KnotenAktMenge As Long

    ''' <summary>
    ''' Level list split from the GAEB mask in slot 30.
    ''' </summary>
    Private AVAstruktur As Array
    ''' <summary>
    ''' Separator between levels in the masks built above.
    ''' </summary>
    Private AVAtrennerNormal As String = "."
    Private AVAtrennerIndex As String = "_"
    Private AVAfillNull As String = "0"
    Private AVAfillLeer As String = " "

    ''' <summary>
    ''' GDI GetDeviceCaps, called once in the constructor with LOGPIXELSX.
    ''' </summary>
    Private Declare Function apiGetDeviceCaps Lib "gdi32.dll" Alias "GetDeviceCaps" (ByVal hdc As IntPtr, ByVal iIndex As Integer) As Integer
    Private Const LOGPIXELSX = 88    ' Logical pixels/inch in X

    ''' <summary>
    ''' Walks the tree depth-first and adds to the counters by element name, compared
    ''' case-insensitively. Text nodes count only when nImportTexte is True, and with Resume Next an
    ''' error on one node does not stop the walk.
    ''' </summary>
    Private Sub KnotenZaehlenGAEB(ByVal nNode As System.Xml.XmlNode, ByVal nImportTexte As Boolean)

        On Error Resume Next

        ' Counts are added level by level, so nested elements such as items inside categories are
        ' all included.
        For Each mKnoten As System.Xml.XmlNode In nNode
            If nImportTexte = True Then
                If mKnoten.Name.ToString.ToLower = "AddText".ToLower Then
                    KnotenAnz += 1
                    KnotenAnzText += 1
                ElseIf mKnoten.Name.ToString.ToLower = "Remark".ToLower Then
                    KnotenAnz += 1
                    KnotenAnzText += 1
                ElseIf mKnoten.Name.ToString.ToLower = "PerfDescr".ToLower Then
                    KnotenAnz += 1
                    KnotenAnzText += 1
                    ' Each Description directly under PerfDescr adds one more text node; the
                    ' recursion below does not count it again because Description is not in the
                    ' text list.
                    For Each nNode2 As System.Xml.XmlNode In mKnoten.ChildNodes
                        If nNode2.Name.ToString.ToLower = "Description".ToLower Then
                            KnotenAnz += 1
                            KnotenAnzText += 1
                        End If
                    Next
                End If
            End If

            ' Categories count as titles; Item and MarkupItem both count as positions.
            If mKnoten.Name.ToString.ToLower = "BoQCtgy".ToLower Then
                KnotenAnz += 1
                KnotenAnzTitel += 1
            ElseIf mKnoten.Name.ToString.ToLower = "Item".ToLower Then
                KnotenAnz += 1
                KnotenAnzPos += 1
            ElseIf mKnoten.Name.ToString.ToLower = "MarkupItem".ToLower Then
                KnotenAnz += 1
                KnotenAnzPos += 1
            End If

            ' The recursion covers every descendant, including those of nodes already counted.
            If mKnoten.HasChildNodes Then
                KnotenZaehlenGAEB(mKnoten, nImportTexte)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Loads an ONORM A2063 file unless a document is passed in, strips namespaces, finds the
    ''' list-type element and the top grouping level, fills the AVAattribute slots and counts nodes.
    ''' Returns "" on success or the caught exception's message.
    ''' </summary>
    Public Function ONORM_Attribute(ByVal nDoc As System.Xml.XmlDocument, ByVal nPfad As String) As String
        'LV-Daten lesen
        Dim ReturnValue As String = ""
        Try
            Dim mIndex As Integer
            ' Unlike GAEB_Attribute, the slots are cleared before loading, so a missing file
            ' returns "" with an empty array.
            For mIndex = 0 To UBound(AVAattribute)
                AVAattribute(mIndex) = ""
            Next
            ' Load lets the parser detect the file encoding from the XML declaration, unlike the
            ' GAEB path, which forces UTF-8.
            If IsNothing(nDoc) AndAlso File.Exists(nPfad) Then
                Dim mDoc As New System.Xml.XmlDocument
                mDoc.XmlResolver = Nothing
                mDoc.Load(nPfad)
                nDoc = mDoc
                mDoc = Nothing
            End If
            If nDoc Is Nothing Then Return ReturnValue

            ' All later path lookups use bare element names, so they run on the document returned
            ' by the stripper.
            Dim nsmgr As NamespaceStripper = New NamespaceStripper("http://www.w3.org/2000/xmlns/", "xmlns|xsi|schemaLocation")
            nDoc = nsmgr.StripNamespace(nDoc) ' XMLlns leeren

            ' The root element name starts every path below.
            Dim mNodeName As String = nDoc.DocumentElement.Name

            Dim mOrdnerName As String = ""
            ' The first list type found under the root wins, in this order; if none is found,
            ' mOrdnerName stays empty and the paths below contain an empty segment.
            Dim mOrdnerListe As Array = Split("entwurfs-lv|kostenschaetzungs-lv|ausschreibungs-lv|angebots-lv|alternativangebots-lv|abaenderungsangebot-lv|vertrags-lv|abrechnungs-lv|zusatzangebots-lv", "|", -1, CompareMethod.Text)
            Dim mIndexOrdner As Integer
            For mIndexOrdner = 0 To UBound(mOrdnerListe)
                If Not IsNothing(_XML.XML_getNode(nDoc, mNodeName + "\" + mOrdnerListe(mIndexOrdner).ToString)) Then
                    mOrdnerName = mOrdnerListe(mIndexOrdner).ToString
                    Exit For
                End If
            Next

            Dim mLeistungsgruppe As String = ""
            ' The first gliederung element found, in order from HG to ULG, fixes how many grouping
            ' levels the hard-coded masks below have.
            Dim mGruppenListe As Array = Split("HG|OG|LG|ULG", "|", -1, CompareMethod.Text)
            Dim mIndexGruppe As Integer
            For mIndexGruppe = 0 To UBound(mGruppenListe)
                If Not IsNothing(_XML.XML_getNode(nDoc, mNodeName + "\" + mOrdnerName + "\gliederung-" + mGruppenListe(mIndexGruppe).ToString)) Then
                    mLeistungsgruppe = mGruppenListe(mIndexGruppe).ToString
                    Exit For
                End If
            Next

            ' Slot 2 holds the file name without extension here, where the GAEB reader stores the
            ' project name.
            AVAattribute(0) = mNodeName
            AVAattribute(1) = mOrdnerName
            AVAattribute(2) = IO.Path.GetFileNameWithoutExtension(nPfad)
            AVAattribute(3) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\vorhaben", _XML.XML_Attribut.InnerText, "")
            AVAattribute(4) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\lvcode", _XML.XML_Attribut.InnerText, "")
            AVAattribute(5) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\lvbezeichnung", _XML.XML_Attribut.InnerText, "")
            AVAattribute(6) = _XML.XML_getValueString(nDoc, mNodeName + "\metadaten\programmsystem", _XML.XML_Attribut.InnerText, "")
            AVAattribute(7) = _XML.XML_getValueString(nDoc, mNodeName + "\metadaten\programmversion", _XML.XML_Attribut.InnerText, "")
            AVAattribute(8) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\wkz", _XML.XML_Attribut.InnerText, "EUR")
            ' Slots 8 and 9 read the same element and differ only in their default when it is
            ' missing.
            AVAattribute(9) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\wkz", _XML.XML_Attribut.InnerText, "Euro")
            AVAattribute(11) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil1bez", _XML.XML_Attribut.InnerText, "")
            AVAattribute(12) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil2bez", _XML.XML_Attribut.InnerText, "")
            AVAattribute(13) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil3bez", _XML.XML_Attribut.InnerText, "")
            AVAattribute(14) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil4bez", _XML.XML_Attribut.InnerText, "")
            AVAattribute(15) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil5bez", _XML.XML_Attribut.InnerText, "")
            AVAattribute(16) = _XML.XML_getValueString(nDoc, mNodeName + "\" + mOrdnerName + "\kenndaten\preisanteilmodell\preisanteile\preisanteilbez\preisanteil6bez", _XML.XML_Attribut.InnerText, "")
            AVAattribute(17) = _XML.XML_getValueString(nDoc, mNodeName + "\metadaten\erstelltam", _XML.XML_Attribut.InnerText, "")
            ' The text comparison ignores case, so every "z" is removed and every "t" becomes
            ' three spaces anywhere in the value: "…T10:15:00Z" ends as "…   10:15:00".
            AVAattribute(17) = Replace(AVAattribute(17), "Z", "", 1, -1, CompareMethod.Text)
            AVAattribute(17) = Replace(AVAattribute(17), "T", "   ", 1, -1, CompareMethod.Text)

            AVAattribute(18) = "0" ' Anzahl Knoten
            AVAattribute(19) = "0" ' Anzahl Text
            AVAattribute(20) = "0" ' Anzahl Titel
            AVAattribute(21) = "0" ' Anzahl Positionen

            AVAattribute(22) = ""
            AVAattribute(23) = mNodeName
            AVAattribute(24) = mOrdnerName
            ' The level layout is fixed per top grouping: HG gives 5 levels "11.22.33.44.PP", each
            ' further start drops one two-digit level, down to ULG with "11.PP"; slot 29 appends
            ' the index level "I".
            If mLeistungsgruppe.ToLower = "HG".ToLower Then
                AVAattribute(22) = "HG.OG.LG.ULG.Pos"
                AVAattribute(27) = "PP"
                AVAattribute(28) = "5" ' Anzahl Ebenen
                AVAattribute(29) = "11.22.33.44.PPI"
                AVAattribute(30) = "11.22.33.44.PP"
                AVAattribute(31) = "11"
                AVAattribute(32) = "22"
                AVAattribute(33) = "33"
                AVAattribute(34) = "44"
                AVAattribute(35) = "PP"
                AVAattribute(36) = "I"
            ElseIf mLeistungsgruppe.ToLower = "OG".ToLower Then
                AVAattribute(22) = "OG.LG.ULG.Pos"
                AVAattribute(27) = "PP"
                AVAattribute(28) = "4" ' Anzahl Ebenen
                AVAattribute(29) = "11.22.33.PPI"
                AVAattribute(30) = "11.22.33.PP"
                AVAattribute(31) = "11"
                AVAattribute(32) = "22"
                AVAattribute(33) = "33"
                AVAattribute(34) = "PP"
                AVAattribute(35) = "I"
            ElseIf mLeistungsgruppe.ToLower = "LG".ToLower Then
                AVAattribute(22) = "LG.ULG.Pos"
                AVAattribute(27) = "PP"
                AVAattribute(28) = "3" ' Anzahl Ebenen
                AVAattribute(29) = "11.22.PPI"
                AVAattribute(30) = "11.22.PP"
                AVAattribute(31) = "11"
                AVAattribute(32) = "22"
                AVAattribute(33) = "PP"
                AVAattribute(34) = "I"
            ElseIf mLeistungsgruppe.ToLower = "ULG".ToLower Then
                AVAattribute(22) = "ULG.Pos"
                AVAattribute(27) = "PP"
                AVAattribute(28) = "2" ' Anzahl Ebenen
                AVAattribute(29) = "11.PPI"
                AVAattribute(30) = "11.PP"
                AVAattribute(31) = "11"
                AVAattribute(32) = "PP"
                AVAattribute(33) = "I"
            End If

            ' Counters are zeroed before the walk because KnotenZaehlenONORM only adds to them.
            KnotenAnz = 0
            KnotenAnzText = 0
            KnotenAnzTitel = 0
            KnotenAnzPos = 0
            KnotenAkt = 0
            KnotenAktText = 0
            KnotenAktTitel = 0
            KnotenAktPos = 0
            ' Counting starts at the list element found above, not at the document root.
            Call KnotenZaehlenONORM(_XML.XML_getNode(nDoc, mNodeName + "\" + mOrdnerName), True)
            AVAattribute(18) = KnotenAnz.ToString
            AVAattribute(19) = KnotenAnzText.ToString
            AVAattribute(20) = KnotenAnzTitel.ToString
            AVAattribute(21) = KnotenAnzPos.ToString

            ReturnValue = ""

        Catch ex As Exception
            ReturnValue = ex.Message
        Finally
        End Try

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Depth-first walk over the list element, matching names case-insensitively: "vorbemerkung"
    ''' counts as text when nImportTexte is True, the four grouping elements as titles, and
    ''' "grundtext", "folgeposition" and "ungeteilteposition" as positions.
    ''' </summary>
    Private Sub KnotenZaehlenONORM(ByVal nNode As System.Xml.XmlNode, ByVal nImportTexte As Boolean)

        On Error Resume Next

        For Each mKnoten As System.Xml.XmlNode In nNode
            If nImportTexte = True Then
                If mKnoten.Name.ToString.ToLower = "vorbemerkung".ToLower Then
                    KnotenAnz += 1
                    KnotenAnzText += 1
                End If
            End If

            ' Each grouping element adds one title, whichever level it belongs to.
            If mKnoten.Name.ToString.ToLower = "HG".ToLower Then
                KnotenAnz += 1
                KnotenAnzTitel += 1
            ElseIf mKnoten.Name.ToString.ToLower = "OG".ToLower Then
                KnotenAnz += 1
                KnotenAnzTitel += 1
            ElseIf mKnoten.Name.ToString.ToLower = "LG".ToLower Then
                KnotenAnz += 1
                KnotenAnzTitel += 1
            ElseIf mKnoten.Name.ToString.ToLower = "ULG".ToLower Then
                KnotenAnz += 1
                KnotenAnzTitel += 1
            End If

            ' "grundtext" adds a position but, unlike the other two, not to KnotenAnzMenge.
            If mKnoten.Name.ToString.ToLower = "grundtext".ToLower Then
                KnotenAnz += 1
                KnotenAnzPos += 1
            ElseIf mKnoten.Name.ToString.ToLower = "folgeposition".ToLower Then
                KnotenAnz += 1
                KnotenAnzPos += 1
                KnotenAnzMenge += 1
            ElseIf mKnoten.Name.ToString.ToLower = "ungeteilteposition".ToLower Then
                KnotenAnz += 1
                KnotenAnzPos += 1
                KnotenAnzMenge += 1
            End If

            ' Children are walked recursively, so positions nested in any grouping depth are
            ' counted.
            If mKnoten.HasChildNodes Then
                KnotenZaehlenONORM(mKnoten, nImportTexte)
            End If
        Next

    End Sub

#End Region

End Class
End Namespace
