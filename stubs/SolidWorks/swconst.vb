' Stand-in for SOLIDWORKS' constants (SolidWorks.Interop.swconst): only the enums and members
' that DraneNor names. The values are this stand-in's own; sldworks.vb answers with them.
Namespace SolidWorks.Interop.swconst

    Public Enum swDocumentTypes_e
        swDocPART = 1
        swDocASSEMBLY = 2
        swDocDRAWING = 3
    End Enum

    Public Enum swOpenDocOptions_e
        swOpenDocOptions_Silent = 1
        swOpenDocOptions_LoadModel = 2
    End Enum

    Public Enum swFileLoadError_e
        swFileNotFoundError = 1
        swFutureVersion = 2
    End Enum

    Public Enum swFileLoadWarning_e
        swFileLoadWarning_AlreadyOpen = 1
    End Enum

    Public Enum swSaveAsVersion_e
        swSaveAsCurrentVersion = 0
        swSaveAsStandardDrawing = 1
    End Enum

    Public Enum swSaveAsOptions_e
        swSaveAsOptions_Silent = 1
    End Enum

    Public Enum swDwgPaperSizes_e
        swDwgPapersUserDefined = 1
    End Enum

    Public Enum swExportDataFileType_e
        swExportPdfData = 1
    End Enum

    Public Enum swExportDataSheetsToExport_e
        swExportData_ExportSpecifiedSheets = 1
    End Enum

End Namespace
