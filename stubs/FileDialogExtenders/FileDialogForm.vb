' Stand-in for the outside file-dialog library FileDialogExtenders: a plain open-file window
' in place of the hooked Windows dialog.

Imports System.IO

Namespace FileDialogExtenders

    ''' <summary>
    ''' Folder path box, folder list, file list filtered by the chosen filter, filter combo and
    ''' OK/Cancel, with the add-on control docked right or at the bottom. It tells the control of
    ''' every file, folder and filter change, and asks it before closing.
    ''' </summary>
    Friend Class FileDialogForm
        Inherits Form

        Private ReadOnly mAddon As FileDialogControlBase
        Private ReadOnly mPathBox As New TextBox With {.Dock = DockStyle.Fill}
        Private ReadOnly mUpButton As New Button With {.Text = "..", .Dock = DockStyle.Right, .Width = 40}
        Private ReadOnly mFolderList As New ListBox With {.Dock = DockStyle.Left, .Width = 180, .IntegralHeight = False}
        Private ReadOnly mFileList As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        Private ReadOnly mFilterBox As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(8, 8), .Width = 300}
        Private ReadOnly mOkButton As New Button With {.Text = "OK", .Location = New Point(320, 7)}
        Private ReadOnly mCancelButton As New Button With {.Text = "Cancel", .Location = New Point(400, 7), .DialogResult = DialogResult.Cancel}
        ''' <summary>The patterns of each filter, e.g. {"*.x81", "*.x82"}.</summary>
        Private ReadOnly mPatterns As New List(Of String())
        Private mFolder As String = ""
        Private mFilling As Boolean = False

        Public Sub New(ByVal nAddon As FileDialogControlBase)
            mAddon = nAddon
            StartPosition = FormStartPosition.CenterParent
            MinimizeBox = False
            ShowInTaskbar = False
            AcceptButton = mOkButton
            CancelButton = mCancelButton

            Dim mTop As New Panel With {.Dock = DockStyle.Top, .Height = 32, .Padding = New Padding(4)}
            mTop.Controls.Add(mPathBox)
            mTop.Controls.Add(mUpButton)
            Dim mBottom As New Panel With {.Dock = DockStyle.Bottom, .Height = 38}
            mBottom.Controls.AddRange({mFilterBox, mOkButton, mCancelButton})

            ' Docking goes from the last added to the first, so the add-on takes its whole side
            ' and the file list fills what is left.
            Controls.Add(mFileList)
            Controls.Add(mFolderList)
            Controls.Add(mTop)
            Controls.Add(mBottom)
            ' The lists keep at least 525 by 300 pixels beside or above the add-on.
            If mAddon.FileDlgStartLocation = AddonWindowLocation.Bottom Then
                ClientSize = New Size(Math.Max(525, mAddon.Width), 300 + mAddon.Height)
                mAddon.Dock = DockStyle.Bottom
            Else
                ClientSize = New Size(525 + mAddon.Width, Math.Max(500, mAddon.Height))
                mAddon.Dock = DockStyle.Right
            End If
            Controls.Add(mAddon)

            AddHandler mPathBox.KeyDown, AddressOf PathBox_KeyDown
            ' Enter in the path box is the box's own key, not the form's AcceptButton.
            AddHandler mPathBox.PreviewKeyDown, Sub(sender, e) e.IsInputKey = e.IsInputKey OrElse e.KeyCode = Keys.Enter
            AddHandler mUpButton.Click, AddressOf UpButton_Click
            AddHandler mFolderList.DoubleClick, AddressOf FolderList_DoubleClick
            AddHandler mFileList.SelectedIndexChanged, AddressOf FileList_SelectedIndexChanged
            AddHandler mFileList.DoubleClick, AddressOf OkButton_Click
            AddHandler mFilterBox.SelectedIndexChanged, AddressOf FilterBox_SelectedIndexChanged
            AddHandler mOkButton.Click, AddressOf OkButton_Click
        End Sub

        ''' <summary>The chosen file's full path, or "".</summary>
        Public ReadOnly Property SelectedFile As String
            Get
                If mFileList.SelectedItem Is Nothing Then Return ""
                Return Path.Combine(mFolder, mFileList.SelectedItem.ToString)
            End Get
        End Property

        Public Sub SetOkEnabled(ByVal nEnabled As Boolean)
            mOkButton.Enabled = nEnabled
        End Sub

        ''' <summary>
        ''' Takes over the add-on's properties. Called after its OnPrepareMSDialog.
        ''' </summary>
        Public Sub Prepare()
            Text = If(mAddon.FileDlgCaption <> "", mAddon.FileDlgCaption, "Open")
            If mAddon.FileDlgOkCaption <> "" Then mOkButton.Text = mAddon.FileDlgOkCaption
            mOkButton.Enabled = mAddon.FileDlgEnableOkBtn

            mFilling = True
            mFilterBox.Items.Clear()
            mPatterns.Clear()
            Dim mParts As String() = Split(mAddon.FileDlgFilter, "|")
            For i As Integer = 0 To UBound(mParts) - 1 Step 2
                mFilterBox.Items.Add(mParts(i))
                mPatterns.Add(Split(Replace(mParts(i + 1), " ", ""), ";"))
            Next
            If mFilterBox.Items.Count = 0 Then
                mFilterBox.Items.Add("*.*")
                mPatterns.Add({"*.*"})
            End If
            Dim mIndex As Integer = mAddon.FileDlgFilterIndex
            If mIndex < 1 OrElse mIndex > mFilterBox.Items.Count Then mIndex = 1
            mFilterBox.SelectedIndex = mIndex - 1
            mFilling = False

            Dim mStart As String = mAddon.FileDlgInitialDirectory
            If mStart = "" OrElse Not Directory.Exists(mStart) Then mStart = Directory.GetCurrentDirectory()
            ChangeFolder(mStart)
        End Sub

        ''' <summary>Shows a folder's subfolders and matching files and tells the add-on.</summary>
        Private Sub ChangeFolder(ByVal nFolder As String)
            If Not Directory.Exists(nFolder) Then
                mPathBox.Text = mFolder
                Return
            End If
            mFolder = Path.GetFullPath(nFolder)
            mPathBox.Text = mFolder
            mFolderList.Items.Clear()
            If Directory.GetParent(mFolder) IsNot Nothing Then mFolderList.Items.Add("..")
            Dim mNames As New List(Of String)
            For Each mDir As String In Directory.GetDirectories(mFolder)
                mNames.Add(Path.GetFileName(mDir))
            Next
            mNames.Sort(StringComparer.OrdinalIgnoreCase)
            mFolderList.Items.AddRange(mNames.ToArray)
            FillFiles()
            mAddon.RaiseFolderNameChanged(Me, mFolder)
        End Sub

        ''' <summary>
        ''' Lists the folder's files that match the current filter. A file that was selected and
        ''' still matches stays selected without a new file event.
        ''' </summary>
        Private Sub FillFiles()
            Dim mKeep As String = If(mFileList.SelectedItem Is Nothing, "", mFileList.SelectedItem.ToString)
            Dim mPattern As String() = mPatterns(Math.Max(mFilterBox.SelectedIndex, 0))
            Dim mNames As New List(Of String)
            For Each mFile As String In Directory.GetFiles(mFolder)
                Dim mName As String = Path.GetFileName(mFile)
                For Each mOne As String In mPattern
                    If mOne <> "" AndAlso LCase(mName) Like LCase(mOne) Then
                        mNames.Add(mName)
                        Exit For
                    End If
                Next
            Next
            mNames.Sort(StringComparer.OrdinalIgnoreCase)
            mFilling = True
            mFileList.Items.Clear()
            mFileList.Items.AddRange(mNames.ToArray)
            If mKeep <> "" Then mFileList.SelectedIndex = mFileList.Items.IndexOf(mKeep)
            mFilling = False
        End Sub

        Private Sub PathBox_KeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                e.SuppressKeyPress = True
                ChangeFolder(mPathBox.Text.Trim)
            End If
        End Sub

        Private Sub UpButton_Click(sender As Object, e As EventArgs)
            Dim mParent As DirectoryInfo = Directory.GetParent(mFolder)
            If mParent IsNot Nothing Then ChangeFolder(mParent.FullName)
        End Sub

        Private Sub FolderList_DoubleClick(sender As Object, e As EventArgs)
            If mFolderList.SelectedItem Is Nothing Then Return
            If mFolderList.SelectedItem.ToString = ".." Then
                UpButton_Click(sender, e)
            Else
                ChangeFolder(Path.Combine(mFolder, mFolderList.SelectedItem.ToString))
            End If
        End Sub

        Private Sub FileList_SelectedIndexChanged(sender As Object, e As EventArgs)
            If mFilling OrElse mFileList.SelectedItem Is Nothing Then Return
            mAddon.RaiseFileNameChanged(Me, SelectedFile)
        End Sub

        Private Sub FilterBox_SelectedIndexChanged(sender As Object, e As EventArgs)
            If mFilling Then Return
            mAddon.FileDlgFilterIndex = mFilterBox.SelectedIndex + 1
            FillFiles()
            mAddon.RaiseFilterChanged(Me, mFilterBox.SelectedIndex + 1)
        End Sub

        Private Sub OkButton_Click(sender As Object, e As EventArgs)
            If mOkButton.Enabled AndAlso SelectedFile <> "" Then
                DialogResult = DialogResult.OK
            End If
        End Sub

        Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
            mAddon.RaiseClosingDialog(Me, e)
            MyBase.OnFormClosing(e)
        End Sub

    End Class

End Namespace
