' Stand-in for the outside file-dialog library FileDialogExtenders: its enums, only the values
' PelneLio uses.

Namespace Win32Types

    ''' <summary>
    ''' View of the dialog's file list. The value is the shell's command id for that view.
    ''' </summary>
    Public Enum FolderViewMode
        Details = &H702C
    End Enum

    Public Enum FileDialogType
        OpenFileDlg = 0
    End Enum

End Namespace

Namespace FileDialogExtenders

    ''' <summary>
    ''' Where the add-on control sits beside the dialog's lists.
    ''' </summary>
    Public Enum AddonWindowLocation
        Right = 1
        Bottom = 2
    End Enum

End Namespace
