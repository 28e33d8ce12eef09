' Holds the form's shared values as auto-implemented properties with no validation or defaults, so
' the String, Object, Dictionary and DataTable ones stay Nothing until assigned.
Partial Friend Class Formexport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These four start at zero, and nothing here ties their values to one another.
    ''' </summary>
    Public Property nLeft As Integer
    Public Property nTop As Integer
    Public Property nRight As Integer
    Public Property nBottom As Integer

    Public Property Folder_Temp As String
    Public Property DataSetFile As String
    Public Property AVAattribute As Object

    Public Property LanguageAttribute As Object
    Public Property LanguageID As String


    Public Property ProjectCode As String
    Public Property ProjectTitle As String

    Public Property RootTextLongXML As String

    ''' <summary>
    ''' Keys are unique: Add with an existing key throws, while indexer assignment overwrites.
    ''' </summary>
    Public Property ErrorLabelQuantityList As Dictionary(Of String, String)

    Public Property dt As DataTable

    Public Property ColTypeString As String
    Public Property ColTypeInteger As String
    Public Property ColTypeDouble As String
    Public Property ColTypeGUI As String
    Public Property ColTypeDate As String
    Public Property ColTypeBoolean As String

    Public Property PRGPath As String


End Class
