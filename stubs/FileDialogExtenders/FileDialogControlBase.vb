' Stand-in for the outside file-dialog library FileDialogExtenders: the add-on control base,
' only the members PelneLio uses, plus ShowDialog and FileDlgFileName to show the dialog.

Imports System.ComponentModel

Namespace FileDialogExtenders

    ''' <summary>
    ''' A UserControl shown beside the lists of an open-file dialog. ShowDialog opens the dialog
    ''' and FileDlgFileName then holds the chosen file, or "" when it was cancelled.
    ''' </summary>
    Public Class FileDialogControlBase
        Inherits UserControl

        Public Event EventFileNameChanged(sender As IWin32Window, filePath As String)
        Public Event EventFolderNameChanged(sender As IWin32Window, filePath As String)
        ''' <summary>index is 1-based, like FileDlgFilterIndex.</summary>
        Public Event EventFilterChanged(sender As IWin32Window, index As Integer)
        Public Event EventClosingDialog(sender As Object, e As CancelEventArgs)

        Private mDialog As FileDialogForm
        Private mEnableOkBtn As Boolean = True
        Private mFileName As String = ""

        Public Property FileDlgCaption As String = ""
        Public Property FileDlgDefaultExt As String = ""
        Public Property FileDlgDefaultViewMode As Win32Types.FolderViewMode = Win32Types.FolderViewMode.Details
        ''' <summary>"Text|*.a;*.b|Other|*.c", as in FileDialog.Filter.</summary>
        Public Property FileDlgFilter As String = ""
        ''' <summary>1-based index into FileDlgFilter's pairs.</summary>
        Public Property FileDlgFilterIndex As Integer = 1
        Public Property FileDlgInitialDirectory As String = ""
        Public Property FileDlgOkCaption As String = ""
        Public Property FileDlgStartLocation As AddonWindowLocation = AddonWindowLocation.Right
        Public Property FileDlgType As Win32Types.FileDialogType = Win32Types.FileDialogType.OpenFileDlg

        ''' <summary>
        ''' The OK button is enabled only while this is True. Setting it while the dialog is open
        ''' updates the button at once.
        ''' </summary>
        Public Property FileDlgEnableOkBtn As Boolean
            Get
                Return mEnableOkBtn
            End Get
            Set(value As Boolean)
                mEnableOkBtn = value
                If mDialog IsNot Nothing Then mDialog.SetOkEnabled(value)
            End Set
        End Property

        ''' <summary>The file chosen with OK in the last ShowDialog, or "".</summary>
        Public ReadOnly Property FileDlgFileName As String
            Get
                Return mFileName
            End Get
        End Property

        ''' <summary>
        ''' Called by the dialog before it reads the properties above, so an override can set
        ''' them. This base does nothing.
        ''' </summary>
        Protected Overridable Sub OnPrepareMSDialog()
        End Sub

        ''' <summary>
        ''' Shows the open-file dialog with this control beside its lists. Returns OK with the
        ''' chosen file in FileDlgFileName, or Cancel.
        ''' </summary>
        Public Function ShowDialog(Optional ByVal owner As IWin32Window = Nothing) As DialogResult
            mFileName = ""
            Dim mResult As DialogResult
            mDialog = New FileDialogForm(Me)
            Try
                OnPrepareMSDialog()
                mDialog.Prepare()
                mResult = mDialog.ShowDialog(owner)
                If mResult = DialogResult.OK Then mFileName = mDialog.SelectedFile
                ' Taken out first, so disposing the dialog does not dispose this control.
                mDialog.Controls.Remove(Me)
            Finally
                mDialog.Dispose()
                mDialog = Nothing
            End Try
            Return mResult
        End Function

        Friend Sub RaiseFileNameChanged(sender As IWin32Window, filePath As String)
            RaiseEvent EventFileNameChanged(sender, filePath)
        End Sub

        Friend Sub RaiseFolderNameChanged(sender As IWin32Window, filePath As String)
            RaiseEvent EventFolderNameChanged(sender, filePath)
        End Sub

        Friend Sub RaiseFilterChanged(sender As IWin32Window, index As Integer)
            RaiseEvent EventFilterChanged(sender, index)
        End Sub

        Friend Sub RaiseClosingDialog(sender As Object, e As CancelEventArgs)
            RaiseEvent EventClosingDialog(sender, e)
        End Sub

    End Class

End Namespace
