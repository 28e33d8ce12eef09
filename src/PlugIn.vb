Imports System.IO
Imports System.Reflection
Imports syrora.PelneLio.CustomControls

''' <summary>
''' The plug-in's start, called by the host program: Import lets the user choose a GAEB or ÖNORM
''' file and imports it into Import.xml, Export shows the export form for the host's quantities.
''' The texts come from PelneLio.cul beside PelneLio.dll, one section per LanguageID.
''' </summary>
Public Class PlugIn

    Private PRGPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)

    ''' <summary>
    ''' Texts 0 to 127 of the language section, "" where an index is missing; [DE] stands in for a
    ''' missing section.
    ''' </summary>
    Private Function LanguageTexts(ByVal nLanguageID As String) As String()
        Dim xTexts(127) As String
        Dim xLanguage As New INIunicode(Path.Combine(PRGPath, "PelneLio.cul"))
        Dim xLines As String() = xLanguage.SektionArray(nLanguageID)
        If xLines Is Nothing Then xLines = xLanguage.SektionArray("DE")
        For i As Integer = 0 To UBound(xTexts)
            xTexts(i) = ""
            If xLines IsNot Nothing Then xTexts(i) = xLanguage.WertArray(xLines, i.ToString, 0, UBound(xLines), False)
        Next
        Return xTexts
    End Function

    ''' <summary>
    ''' Shows the open dialog and imports the chosen file. nImportType is "GAEB", "ONORM" or "" for
    ''' both; in update mode nFileExtension (with its dot) preselects the filter. Returns the path
    ''' of Import.xml, or "" when nothing was imported or the dialog was cancelled.
    ''' </summary>
    Public Function Import(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nRight As Integer, ByVal nBottom As Integer,
                           ByVal nFolder_Temp As String, ByVal nLanguageID As String, ByVal nImportType As String,
                           ByVal nIsUpdate As Boolean, ByVal nFileExtension As String) As String
        Dim xTexts As String() = LanguageTexts(nLanguageID)
        Dim xFile As String
        Dim xLastDirectory As String = New INIRegistry().QueryValue(INIRegistry.ERegistryPossibleRoots.HKEY_CURRENT_USER, "Software\MuM\QTO", "LastDirectory", "")
        Using xDialog As New MyOpenFileDialogControl(xLastDirectory, xTexts, Assembly.GetExecutingAssembly.GetName.Version.ToString, nIsUpdate, nImportType, nFileExtension)
            If xDialog.ShowDialog() <> DialogResult.OK Then Return ""
            xFile = xDialog.FileDlgFileName
        End Using

        Using xImport As New FormImport
            If Path.GetExtension(xFile).ToLower = ".onlv" Then
                xImport.ONORM_File = xFile
            Else
                xImport.GAEB_File = xFile
            End If
            xImport.Folder_Temp = nFolder_Temp
            xImport.LanguageAttribute = xTexts
            xImport.LanguageID = nLanguageID
            xImport.nLeft = nLeft
            xImport.nTop = nTop
            xImport.nRight = nRight
            xImport.nBottom = nBottom
            xImport.ShowDialog()
            Return xImport.nResult
        End Using
    End Function

    ''' <summary>
    ''' Shows the export form for the quantity table in nDataSetFile. nRootTextLongXML is the root
    ''' row's long text of the import, whose attributes block gives the tender's attributes.
    ''' </summary>
    Public Sub Export(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nRight As Integer, ByVal nBottom As Integer,
                      ByVal nFolder_Temp As String, ByVal nLanguageID As String, ByVal nDataSetFile As String,
                      ByVal nProjectCode As String, ByVal nProjectTitle As String, ByVal nRootTextLongXML As String,
                      ByVal nErrorLabelQuantityList As Dictionary(Of String, String))
        Dim xDataSet As New DataSet
        xDataSet.ReadXml(nDataSetFile)

        Using xExport As New Formexport
            xExport.nLeft = nLeft
            xExport.nTop = nTop
            xExport.nRight = nRight
            xExport.nBottom = nBottom
            xExport.Folder_Temp = nFolder_Temp
            xExport.LanguageID = nLanguageID
            xExport.LanguageAttribute = LanguageTexts(nLanguageID)
            xExport.DataSetFile = nDataSetFile
            xExport.dt = xDataSet.Tables(0)
            xExport.ProjectCode = nProjectCode
            xExport.ProjectTitle = nProjectTitle
            xExport.RootTextLongXML = nRootTextLongXML
            xExport.AVAattribute = AttributesBlock(nRootTextLongXML)
            If nErrorLabelQuantityList IsNot Nothing Then xExport.ErrorLabelQuantityList = nErrorLabelQuantityList
            For Each xColumn As DataColumn In xExport.dt.Columns
                Select Case Type.GetTypeCode(xColumn.DataType)
                    Case TypeCode.String
                        xExport.ColTypeString &= "|" & xColumn.ColumnName
                    Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                        xExport.ColTypeInteger &= "|" & xColumn.ColumnName
                    Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                        xExport.ColTypeDouble &= "|" & xColumn.ColumnName
                    Case TypeCode.DateTime
                        xExport.ColTypeDate &= "|" & xColumn.ColumnName
                    Case TypeCode.Boolean
                        xExport.ColTypeBoolean &= "|" & xColumn.ColumnName
                    Case Else
                        If xColumn.DataType Is GetType(Guid) Then xExport.ColTypeGUI &= "|" & xColumn.ColumnName
                End Select
            Next
            xExport.PRGPath = PRGPath
            xExport.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' The "|key=value" entries of the &lt;!--attributes ... attributes--&gt; block that the import
    ''' writes into the root text, as 100 strings with "" where a key is absent.
    ''' </summary>
    Private Function AttributesBlock(ByVal nRootTextLongXML As String) As String()
        Dim xAttributes(99) As String
        For i As Integer = 0 To UBound(xAttributes)
            xAttributes(i) = ""
        Next
        Dim xStart As Integer = nRootTextLongXML.IndexOf("<!--attributes")
        Dim xEnd As Integer = nRootTextLongXML.IndexOf("attributes-->", Math.Max(xStart, 0))
        If xStart < 0 OrElse xEnd < 0 Then Return xAttributes
        For Each xEntry As String In Split(nRootTextLongXML.Substring(xStart, xEnd - xStart), "|")
            Dim xKey As Integer
            Dim xPos As Integer = xEntry.IndexOf("=")
            If xPos > 0 AndAlso Integer.TryParse(xEntry.Substring(0, xPos), xKey) AndAlso xKey >= 0 AndAlso xKey <= 99 Then
                xAttributes(xKey) = xEntry.Substring(xPos + 1)
            End If
        Next
        Return xAttributes
    End Function

End Class
