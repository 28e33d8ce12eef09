' Declares the fields and construction of a Windows Forms dialog: its labels, check boxes and
' panels, table-type flags, Excel export state, character escaping tables and two small bitmaps.
' Option Compare Text makes string comparisons with = and Like in this file case-insensitive. The
' constructor sets its members to empty strings, zero or Nothing before InitializeComponent builds
' the controls.
Option Compare Text

Imports System.Windows.Forms
Imports System.Drawing.Text.TextRenderingHint
Imports System.Drawing.Text
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class Formexport
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even when disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose (disposing True), not from a
            ' finalizer, and are skipped when the container is Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Info3 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PanelInfo As System.Windows.Forms.Panel
    Friend WithEvents ErrorFrame As System.Windows.Forms.Panel
    Friend WithEvents X114 As System.Windows.Forms.CheckBox
    Friend WithEvents X113 As System.Windows.Forms.CheckBox
    Friend WithEvents X112 As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents B_ErrorList As System.Windows.Forms.Button


    Private SettingsREG As New INIRegistry ' Für das Einlesen der Infos von der Registry
    Private NumbDecimalSep As String = "."
    Private AVAdb As New DataTable ' Die Root-Tabelle mit den Vorlagen
    Private RegType As String = ""
    Private ReadInfos As Boolean = False
    Private tabDA11 As Boolean = False
    Private tabDA11s As Boolean = False
    Private tabDA12 As Boolean = False
    Private tabX31 As Boolean = False
    Private tabONLV As Boolean = False
    ''' <summary>
    ''' Excel is the only table type flagged on by default; every other flag starts False.
    ''' </summary>
    Private tabEXCEL As Boolean = True


    ''' <summary>
    ''' GetTempPath ends in a backslash, so it is trimmed before "\PelneLio" is appended to avoid a
    ''' doubled separator. For example, "C:\Temp\" becomes "C:\Temp\PelneLio". The value is fixed
    ''' when the form is constructed.
    ''' </summary>
    Public Folder_TempOS As String = System.IO.Path.GetTempPath().TrimEnd("\") & "\PelneLio"


#Region "For Excel-Export"

    Private expFieldMax As Integer = 0
    ''' <summary>
    ''' Declared with upper bound 13, so it holds 14 entries, indexes 0 to 13.
    ''' </summary>
    Private expFields(13) As String
    Private FillTitle As String = ""
    Private expIndex As Integer
    Private expZeile As Integer
    Private expSprung As Integer
    Private expBuchstabe As Integer
    Private FillEmptyTitle As String
    Private cmS As ContextMenuStrip

#End Region

#Region "Lib-Infos verschlüsseln"
    ''' <summary>
    ''' nConvertFrom and nConvertTo pair by index, so each character maps to the hexadecimal
    ''' reference at the same position, for example "&lt;" to "&amp;#x3c;". The ampersand is listed
    ''' first, so replacing in this order does not escape the ampersands of references already
    ''' inserted.
    ''' </summary>
    Private nConvertFrom() As String = Split("&|""|'|<|>", "|")
    Private nConvertTo() As String = Split("&#x26;|&#x22;|&#x27;|&#x3c;|&#x3e;", "|")
    Private LG_Prg As String = ""
    Private LG_Data As String = ""
#End Region

#Region "Work on Image"
    ''' <summary>
    ''' BitBlt copies a pixel block between two device contexts; dwRop selects the raster operation
    ''' and the Boolean result reports success.
    ''' </summary>
    Private Declare Auto Function BitBlt Lib "gdi32.dll" (ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean

    Private flagAct As New Bitmap(7, 4)
    Private flagPas As New Bitmap(7, 4)

#End Region

    Public Sub New()
        Me.nLeft = 0
        Me.nTop = 0
        Me.nRight = 0
        Me.nBottom = 0
        Me.Folder_Temp = ""
        Me.DataSetFile = ""
        Me.LanguageID = ""
        Me.ProjectCode = ""
        Me.ProjectTitle = ""
        Me.RootTextLongXML = ""
        ' The dictionary is the only member given a new object here; dt stays Nothing until
        ' assigned.
        Me.ErrorLabelQuantityList = New Dictionary(Of String, String)
        Me.dt = Nothing
        Me.ColTypeString = ""
        Me.ColTypeInteger = ""
        Me.ColTypeDouble = ""
        Me.ColTypeGUI = ""
        Me.ColTypeDate = ""
        Me.ColTypeBoolean = ""
        Me.PRGPath = ""
        InitializeComponent()
    End Sub

End Class
