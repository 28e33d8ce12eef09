' Shows a small borderless blue form that centers itself over a caller-supplied rectangle, runs
' one file import as soon as it is visible, then closes itself. The caller sets nLeft, nTop,
' nRight, nBottom and either GAEB_File or ONORM_File before showing the form. Load positions the
' form, Shown runs the import, and the closing handler removes the temporary folder.
Imports System.IO
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class FormImport
    Inherits Form

    Public Property nResult As String = ""
    Public Property nLeft As Integer = 0
    Public Property nTop As Integer = 0
    Public Property nRight As Integer = 0
    Public Property nBottom As Integer = 0
    Public Property Folder_Temp As String = ""
    ''' <summary>
    ''' Trimming any trailing backslash and then adding one gives exactly one separator, whatever
    ''' GetTempPath returns.
    ''' </summary>
    Public Folder_TempOS As String = Path.GetTempPath.TrimEnd("\"c) & "\" & "PelneLio"
    Public Property LanguageAttribute As Object
    Public Property LanguageID As String = ""

    Public Property GAEB_File As String = ""
    Public Property ONORM_File As String = ""

#Disable Warning IDE1006 ' Benennungsstile
    Private NumbDecimalSep As String = "."
#Enable Warning IDE1006 ' Benennungsstile

    'AVA
    Dim AVAattribute(51) As String
    Dim AVAdb As New DataTable

    Dim AVAtrennerNormal As String = "."
    Dim AVAtrennerIndex As String = "_"
    Dim AVAfillNull As String = "0"
    Dim AVAfillLeer As String = " "

    Dim UniqueWBS As String = ""
    Dim UniqueKEY As String = ""

    Dim EmptyWBS As Boolean = False

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Info = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Info
        '
        Me.Info.BackColor = System.Drawing.Color.White
        Me.Info.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Info.ForeColor = System.Drawing.Color.Blue
        Me.Info.Location = New System.Drawing.Point(2, 2)
        Me.Info.Margin = New System.Windows.Forms.Padding(0)
        Me.Info.Name = "Info"
        Me.Info.Padding = New System.Windows.Forms.Padding(5)
        Me.Info.Size = New System.Drawing.Size(396, 96)
        Me.Info.TabIndex = 0
        Me.Info.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.White
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(117, 35)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(7)
        Me.Label1.Size = New System.Drawing.Size(34, 40)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Z1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Z2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Visible = False
        '
        'FormImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Blue
        Me.ClientSize = New System.Drawing.Size(400, 100)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Info)
        Me.DoubleBuffered = True
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FormImport"
        Me.Padding = New System.Windows.Forms.Padding(2)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ValvoTec"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label

    Private Sub FormImport_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Errors are ignored here, so a failed cleanup never stops the form from closing.
        On Error Resume Next

        DeleteTempFiles()

    End Sub

    Private Sub DeleteTempFiles()
        On Error Resume Next

        ' Deletes only when the path ends in "PelneLio" (any case), so a changed Folder_TempOS
        ' cannot empty some other folder.
        If IO.Directory.Exists(Folder_TempOS) AndAlso
            Strings.Right(Folder_TempOS, "PelneLio".Length).ToLower = "PelneLio".ToLower Then
            Dim ITMStr() As String = IO.Directory.GetFiles(Folder_TempOS, "*.*")
            ' An empty folder gives a UBound of -1, so the loop body is skipped.
            For Idx As Integer = 0 To UBound(ITMStr)
                IO.File.Delete(ITMStr(Idx))
            Next
            ' This non-recursive delete fails if subfolders remain, and that error is ignored, so
            ' the folder stays.
            IO.Directory.Delete(Folder_TempOS)
        End If

    End Sub

    Private Sub ValvoTec_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error Resume Next

        ' The height follows the hidden, auto-sized two-line Label1, so the form fits two text
        ' lines.
        Me.Height = Label1.Height

        ' A value of -1 in any coordinate skips centering and leaves the manual start position.
        If nLeft <> -1 AndAlso nTop <> -1 AndAlso nRight <> -1 AndAlso nBottom <> -1 Then

            ' With nLeft=100, nRight=900 and a width of 400, Left = 100 + 400 - 200 = 300, which
            ' centers the form horizontally.
            Me.Left = nLeft + CInt((nRight - nLeft) / 2) - CInt(Me.Width / 2)
            If Me.Left < 0 Then Me.Left = 0

            Me.Top = nTop + CInt((nBottom - nTop) / 2) - CInt(Me.Height / 2)
            If Me.Top < 0 Then Me.Top = 0

        End If

        NumbDecimalSep = GetDecimalChar(True)
        EmptyWBS = False

    End Sub

    Private Sub FormImport_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        On Error Resume Next

        ' Clearing and repainting first makes the form visible before the import occupies the UI
        ' thread.
        Info.Text = ""
        Refresh()

        ' If both file properties are set, GAEB_File wins; if neither is set, the form just
        ' closes.
        If GAEB_File <> "" Then
            GAEBFileimport()
        ElseIf ONORM_File <> "" Then
            ONORMFileimport()
        End If

        ' Closing raises FormClosing, which deletes the temporary folder.
        Me.Close()

    End Sub

End Class
