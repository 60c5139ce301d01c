' Stand-in for SOLIDWORKS (SolidWorks.Interop.sldworks), the CAD host that DraneNor drives.
' It is not the real program and converts nothing: it holds only the types and members that
' DraneNor calls, so that the program can run and be tested without the host.
'
' Its file format is its own. A document is a text file:
'   SOLIDWORKS <year>       first line: the version it was saved in
'   ref <file name>         any number of lines: a file beside it that it refers to
'                           (an assembly's parts, a drawing's model)
' Its type comes from its extension: .sldprt part, .sldasm assembly, anything else drawing.
' A document saved after this stand-in's own year (2025) does not open.
' An export writes a text file of a few lines: "source <path>", "format <extension>", then the
' source's own lines.
Imports System.IO
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swconst

Namespace SolidWorks.Interop.sldworks

    ''' <summary>
    ''' Unlike SOLIDWORKS, this stub only reads its own text format; its other departures are noted
    ''' at the members below.
    ''' </summary>
    <ProgId("SldWorks.Application")>
    Public Class SldWorks
        Private Const OwnYear As Integer = 2025
        Private Const VersionPrefix As String = "SOLIDWORKS "

        Private ReadOnly openDocs As New List(Of ModelDoc2)
        Private ReadOnly integerPreferences As New Dictionary(Of Integer, Integer)
        Private ReadOnly doublePreferences As New Dictionary(Of Integer, Double)

        ''' <summary>The command ids that RunCommand was given, in order.</summary>
        Public ReadOnly CommandsRun As New List(Of Integer)

        ''' <summary>A path as this stand-in reads it: "\" is a separator.</summary>
        Friend Shared Function FilePath(ByVal name As String) As String
            Return Path.GetFullPath(name.Replace("\"c, "/"c))
        End Function

        Public Function VersionHistory(ByVal FileName As String) As Object
            Dim fullName As String = FilePath(FileName)
            If SavedYear(fullName) = 0 Then Return Nothing
            Return New String() {File.ReadLines(fullName).First()}
        End Function

        ''' <summary>The year of a document's first line, or 0 for a missing file or no such line.</summary>
        Private Shared Function SavedYear(ByVal fullName As String) As Integer
            If Not File.Exists(fullName) Then Return 0
            Dim first As String = File.ReadLines(fullName).FirstOrDefault()
            Dim year As Integer
            If first Is Nothing OrElse Not first.StartsWith(VersionPrefix) _
                OrElse Not Integer.TryParse(first.Substring(VersionPrefix.Length), year) Then Return 0
            Return year
        End Function

        Public Function OpenDoc6(ByVal FileName As String, ByVal Type As Integer, ByVal Options As Integer,
                                 ByVal Configuration As String, ByRef Errors As Integer, ByRef Warnings As Integer) As ModelDoc2
            Dim fullName As String = FilePath(FileName)
            Errors = 0
            Warnings = 0
            Dim doc As ModelDoc2 = openDocs.Find(Function(d) d.FullName = fullName)
            If doc IsNot Nothing Then
                Warnings = swFileLoadWarning_e.swFileLoadWarning_AlreadyOpen
                Return doc
            End If
            If Not File.Exists(fullName) Then
                Errors = swFileLoadError_e.swFileNotFoundError
                Return Nothing
            End If
            If SavedYear(fullName) > OwnYear Then
                Errors = swFileLoadError_e.swFutureVersion
                Return Nothing
            End If

            If ModelDoc2.DocumentType(fullName) = swDocumentTypes_e.swDocDRAWING Then
                doc = New DrawingDoc(fullName)
            Else
                doc = New ModelDoc2(fullName)
            End If
            For Each line As String In File.ReadLines(fullName)
                If line.StartsWith("ref ") AndAlso
                    Not File.Exists(Path.Combine(Path.GetDirectoryName(fullName), line.Substring(4).Trim())) Then
                    Errors = swFileLoadError_e.swFileNotFoundError
                End If
            Next
            openDocs.Add(doc)
            Return doc
        End Function

        Public Sub CloseDoc(ByVal Name As String)
            Dim fullName As String = FilePath(Name)
            openDocs.RemoveAll(Function(d) d.FullName = fullName)
        End Sub

        Public Function GetDocumentCount() As Integer
            Return openDocs.Count
        End Function

        Public Function GetDocuments() As Object
            Return openDocs.Cast(Of Object).ToArray()
        End Function

        ''' <summary>
        ''' Values are stored here but never read back, so they change nothing; real SOLIDWORKS
        ''' applies a set preference to its later work.
        ''' </summary>
        Public Function SetUserPreferenceIntegerValue(ByVal UserPreferenceValue As Integer, ByVal Value As Integer) As Boolean
            integerPreferences(UserPreferenceValue) = Value
            Return True
        End Function

        Public Function SetUserPreferenceDoubleValue(ByVal UserPreferenceValue As Integer, ByVal Value As Double) As Boolean
            doublePreferences(UserPreferenceValue) = Value
            Return True
        End Function

        ''' <summary>
        ''' This stub only records the id and returns True, while the real RunCommand carries out
        ''' the command.
        ''' </summary>
        Public Function RunCommand(ByVal CommandID As Integer, ByVal NewTitle As String) As Boolean
            CommandsRun.Add(CommandID)
            Return True
        End Function

        ''' <summary>
        ''' This stub always returns Nothing, while the real method returns an export data object,
        ''' such as ExportPdfData for swExportPdfData.
        ''' </summary>
        Public Function GetExportFileData(ByVal FileType As Integer) As Object
            Return Nothing
        End Function
    End Class

    Public Class ModelDoc2
        Friend ReadOnly FullName As String
        Private ReadOnly docExtension As ModelDocExtension

        Friend Sub New(ByVal fullName As String)
            Me.FullName = fullName
            docExtension = New ModelDocExtension(Me)
        End Sub

        Friend Shared Function DocumentType(ByVal fullName As String) As swDocumentTypes_e
            Select Case Path.GetExtension(fullName).ToUpperInvariant()
                Case ".SLDPRT"
                    Return swDocumentTypes_e.swDocPART
                Case ".SLDASM"
                    Return swDocumentTypes_e.swDocASSEMBLY
                Case Else
                    Return swDocumentTypes_e.swDocDRAWING
            End Select
        End Function

        Public Shadows Function [GetType]() As Integer
            Return DocumentType(FullName)
        End Function

        Public Function GetPathName() As String
            Return FullName
        End Function

        Public ReadOnly Property Extension As ModelDocExtension
            Get
                Return docExtension
            End Get
        End Property

        Public Function SaveAs4(ByVal Name As String, ByVal Version As Integer, ByVal Options As Integer,
                                ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
            Return docExtension.SaveAs(Name, Version, Options, Nothing, Errors, Warnings)
        End Function

        ''' <summary>
        ''' This stub always returns False, as though nothing had changed, while the real
        ''' GetSaveFlag returns True when the document has unsaved changes.
        ''' </summary>
        Public Function GetSaveFlag() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' This stub writes nothing and reports 0, while the real Save2 saves the document.
        ''' </summary>
        Public Function Save2(ByVal Silent As Boolean) As Integer
            Return 0
        End Function

        ''' <summary>
        ''' This stub returns Nothing, while the real method returns the document's layer manager.
        ''' </summary>
        Public Function GetLayerManager() As Object
            Return Nothing
        End Function
    End Class

    Public Class DrawingDoc
        Inherits ModelDoc2

        Friend Sub New(ByVal fullName As String)
            MyBase.New(fullName)
        End Sub

        ''' <summary>
        ''' This stub has zero sheets, with no sheet names, no current sheet and no activation,
        ''' unlike a real drawing, which always has at least one sheet.
        ''' </summary>
        Public Function GetSheetCount() As Integer
            Return 0
        End Function

        Public Function GetSheetNames() As Object
            Return Nothing
        End Function

        Public Function GetCurrentSheet() As Object
            Return Nothing
        End Function

        Public Function ActivateSheet(ByVal Name As String) As Boolean
            Return False
        End Function
    End Class

    Public Class ModelDocExtension
        Private Const SaveFormatError As Integer = 1
        Private Const SaveWriteError As Integer = 2

        Private ReadOnly doc As ModelDoc2

        Friend Sub New(ByVal doc As ModelDoc2)
            Me.doc = doc
        End Sub

        Public Function SaveAs(ByVal Name As String, ByVal Version As Integer, ByVal Options As Integer,
                               ByVal ExportData As Object, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
            Dim formats As String
            Select Case ModelDoc2.DocumentType(doc.FullName)
                Case swDocumentTypes_e.swDocPART
                    formats = " .igs .eprt .x_t .step "
                Case swDocumentTypes_e.swDocASSEMBLY
                    formats = " .igs .easm .x_t .step "
                Case Else
                    formats = " .dxf .dwg .tif .pdf .edrw "
            End Select
            Dim fullName As String = SldWorks.FilePath(Name)
            Dim format As String = Path.GetExtension(fullName).ToLowerInvariant()
            Errors = 0
            Warnings = 0
            If Not formats.Contains(" " & format & " ") Then
                Errors = SaveFormatError
                Return False
            End If
            Try
                File.WriteAllLines(fullName, {"source " & doc.FullName, "format " & format}.Concat(File.ReadAllLines(doc.FullName)))
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Errors = SaveWriteError
                Return False
            End Try
            Return True
        End Function
    End Class

    Public Interface Sheet
        Function GetProperties() As Object
        Function GetName() As String
    End Interface

    Public Interface LayerMgr
        Function GetLayerList() As Object
        Function GetLayer(ByVal Name As String) As Object
        Function DeleteLayer(ByVal Name As String) As Boolean
    End Interface

    Public Interface Layer
        Property Visible As Boolean
    End Interface

    Public Interface ExportPdfData
        Function SetSheets(ByVal Which As Integer, ByVal Sheets As Object) As Boolean
    End Interface

End Namespace
