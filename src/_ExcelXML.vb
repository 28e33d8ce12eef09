Imports System.IO
Imports System.Globalization
Imports System.Security

''' <summary>
''' Writes one worksheet as an Excel 2003 XML workbook (SpreadsheetML): ExcelxmlSTART begins it,
''' ExcelxmlZEILE adds rows and cells, ExcelxmlENDE writes the file.
''' </summary>
Module _ExcelXML

    Enum ExcelZellenTyp
        excelXNEW
        ExcelXEND
        excelTEXT
        excelLONG
        excelDOUB
    End Enum

    Private ExcelFile As String = ""
    Private ExcelDecimalSep As String = "."
    Private ExcelRows As Text.StringBuilder

    ''' <summary>Begins a workbook for nFile &amp; ".xml" with one worksheet named nSheet.</summary>
    Function ExcelxmlSTART(ByVal nPRGPath As String, ByVal nFile As String, ByVal nMode As Integer, ByVal nDecimalSep As String, ByVal nAuthor As String, ByVal nSheet As String) As Boolean
        If nFile = "" Then Return False
        ExcelFile = nFile & ".xml"
        ExcelDecimalSep = nDecimalSep
        ExcelRows = New Text.StringBuilder
        ExcelRows.AppendLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
        ExcelRows.AppendLine("<?mso-application progid=""Excel.Sheet""?>")
        ExcelRows.AppendLine("<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:o=""urn:schemas-microsoft-com:office:office"" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
        ExcelRows.AppendLine("<DocumentProperties xmlns=""urn:schemas-microsoft-com:office:office""><Author>" & SecurityElement.Escape(nAuthor) & "</Author></DocumentProperties>")
        ExcelRows.AppendLine("<Styles><Style ss:ID=""Head""><Font ss:Bold=""1""/></Style></Styles>")
        ExcelRows.AppendLine("<Worksheet ss:Name=""" & SecurityElement.Escape(nSheet) & """><Table>")
        Return True
    End Function

    ''' <summary>
    ''' excelXNEW opens a row and ExcelXEND closes it; excelTEXT adds a String cell, excelLONG and
    ''' excelDOUB a Number cell with "." as decimal point. A header cell (nHeader 1) is a bold
    ''' String cell.
    ''' </summary>
    Sub ExcelxmlZEILE(ByVal nTyp As ExcelZellenTyp, Optional ByVal nWert As Object = "", Optional ByVal nHeader As Integer = 0, Optional ByVal nFormat As String = "")
        Select Case nTyp
            Case ExcelZellenTyp.excelXNEW
                ExcelRows.Append("<Row>")
            Case ExcelZellenTyp.ExcelXEND
                ExcelRows.AppendLine("</Row>")
            Case Else
                Dim xWert As String
                If IsDBNull(nWert) OrElse nWert Is Nothing Then
                    xWert = ""
                ElseIf TypeOf nWert Is String Then
                    xWert = nWert
                Else
                    xWert = Convert.ToString(nWert, CultureInfo.InvariantCulture)
                End If
                If nHeader = 1 Then
                    ExcelRows.Append("<Cell ss:StyleID=""Head""><Data ss:Type=""String"">" & SecurityElement.Escape(xWert) & "</Data></Cell>")
                ElseIf nTyp = ExcelZellenTyp.excelTEXT Then
                    ExcelRows.Append("<Cell><Data ss:Type=""String"">" & SecurityElement.Escape(xWert) & "</Data></Cell>")
                ElseIf xWert.Trim = "" Then
                    ExcelRows.Append("<Cell/>")
                Else
                    If TypeOf nWert Is String AndAlso ExcelDecimalSep <> "" Then xWert = xWert.Replace(ExcelDecimalSep, ".")
                    ExcelRows.Append("<Cell><Data ss:Type=""Number"">" & SecurityElement.Escape(xWert.Trim) & "</Data></Cell>")
                End If
        End Select
    End Sub

    ''' <summary>Closes the workbook and writes it; returns its full path, or "" on failure.</summary>
    Function ExcelxmlENDE(ByVal nPRGPath As String, ByVal nSave As Boolean, ByVal nOpen As Boolean) As String
        Try
            ExcelRows.AppendLine("</Table></Worksheet>")
            ExcelRows.AppendLine("</Workbook>")
            File.WriteAllText(ExcelFile, ExcelRows.ToString, New Text.UTF8Encoding(False))
            Return ExcelFile
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Module
