' Converts one SolidWorks file into another format through the application object in
' Ckit.swApplication, and writes one result line per output file to the log file FileNo. Make_PDF
' treats the source as a drawing and can split the output by sheet according to g_Multi.
' ChangeFileFormat opens a part, assembly or drawing, chosen by the file's extension, and saves a
' single file. Both run the same steps in order: check the file exists, check SolidWorks can read
' its version history, open it silently, build the output name from CFName and Dstyle, save into
' CDName, and close the document only if this call opened it. The module fields swDoc and swDraw
' carry the open document through these steps, and g_LayerDel makes both delete the visible layers
' of a drawing before certain saves.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Module ConvertFile
    ''' <summary>
    ''' swDoc holds the document of the current conversion, and every return path of both functions
    ''' sets it to Nothing, so it is only meaningful during a call.
    ''' </summary>
    Public swDoc As SolidWorks.Interop.sldworks.ModelDoc2
    ''' <summary>
    ''' swDraw is assigned only when the opened document is a drawing; otherwise it keeps whatever
    ''' an earlier call left. Make_PDF reads it for sheet counts and sheet names in the tif, edrw,
    ''' dxf and dwg paths.
    ''' </summary>
    Public swDraw As SolidWorks.Interop.sldworks.DrawingDoc

    Public swFrame As Object
    Public hWnd As Integer
    ''' <summary>
    ''' Every result line is written to this file number with PrintLine, so the log file must
    ''' already be open for output before either function is called.
    ''' </summary>
    Public FileNo As Integer
    Public SWVer As String
    ''' <summary>
    ''' g_Multi selects how Make_PDF splits a drawing across files. 0 works from the current sheet,
    ''' while 1 and other values handle several sheets in ways that differ per output format, as
    ''' traced at each branch below.
    ''' </summary>
    Public g_Multi As Short
    Public g_OpNum As Integer
    Public g_LoadSW As Boolean
    Public g_LoadSW1 As Boolean
    ''' <summary>
    ''' When True, g_LayerDel makes Make_PDF delete every visible layer before a dxf or dwg save,
    ''' and makes ChangeFileFormat do the same for a drawing in its catch-all format branch.
    ''' </summary>
    Public g_LayerDel As Boolean
    Dim ok As Boolean

    ''-----------------------------------------------------------------------------------------------------------
    Function Make_PDF(ByVal FName As String, _
                      ByVal CDName As String, _
                      ByVal CFName As String, _
                      ByVal Dstyle As String) As Integer
        ' Returns 1 when every output file was written. Returns 0 when any save failed, or when
        ' the source could not be found, identified or opened, and 3 when a runtime error reached
        ' ERR_INPUT. FName is the full source path and CFName the name used for output files and
        ' log lines. CDName is joined directly to file names, so it needs its trailing separator,
        ' and Dstyle is the extension including its dot.
        Dim iRetVal As Integer
        Dim wrErr As String = ""
        ' exportSheets always holds exactly one sheet name, because each ExportPdfData selection
        ' below names a single sheet.
        Dim exportSheets(0) As String
        Dim Errors As Integer
        Dim Warns As Integer
        Dim ret As Boolean
        Dim IsOpen As Boolean
        Dim IsLayerDel As Boolean
        ' From here every runtime error jumps to ERR_INPUT, except inside the per-sheet PDF loop,
        ' which switches to Resume Next for its own duration.
        On Error GoTo ERR_INPUT

        Dim fso As Object
        ' The late-bound FileSystemObject is used only to delete and copy the timestamped
        ' temporary outputs of the tif and edrw paths.
        fso = CreateObject("Scripting.FileSystemObject")

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim fRes As Boolean = True

        ' Dir$ returns an empty string when no file matches FName, so a missing source is logged
        ' through the _Make_PDF exit with result 0 and never reaches SolidWorks.
        If Dir$(FName, vbNormal) = "" Then
            wrErr = "! " & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_NOTEXT, False)
        Else
            Dim Ver As Object
            ' VersionHistory is read before opening; a result of Nothing means SolidWorks could
            ' not identify the file, which is logged as ER_NOIDEN without an open attempt.
            Ver = Ckit.swApplication.VersionHistory(FName)
            If IsNothing(Ver) Then
                wrErr = "!" & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_NOIDEN, False)
            Else
                'OPEN
                Dim iSheetCount As Integer
                ' The open is silent and also loads referenced models. The drawing type is
                ' requested whatever extension FName has.
                swDoc = Ckit.swApplication.OpenDoc6(FName, swDocumentTypes_e.swDocDRAWING, swOpenDocOptions_e.swOpenDocOptions_Silent Or swOpenDocOptions_e.swOpenDocOptions_LoadModel, "", Errors, Warns)
                ' IsOpen marks that this call owns the document and must close it. It is cleared
                ' below when SolidWorks reports the document as already open.
                IsOpen = True
                If swDoc Is Nothing Then
                    wrErr = "! " & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_OPEN, False)
                Else
                    ' The test is for equality, so the already-open case is recognised only when
                    ' it is the only warning returned.
                    If Warns = swFileLoadWarning_e.swFileLoadWarning_AlreadyOpen Then
                        IsOpen = False
                    End If
                    ' Any nonzero Errors counts as an error. A missing file ends the call through
                    ' _Make_PDF, after closing a document this call opened. Any other error only
                    ' records ER_OPEN in wrErr, and the conversion still runs; wrErr then becomes
                    ' the reason on every failure line for this file.
                    If Errors Then
                        If Errors = swFileLoadError_e.swFileNotFoundError Then
                            wrErr = "! " & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_NOTFOUND, False)
                            If IsOpen Then
                                Ckit.swApplication.CloseDoc(FName)
                            End If
                            GoTo _Make_PDF
                        Else
                            wrErr = "! " & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_OPEN, False)
                        End If
                    End If
                    'PDF変換
                    If swDoc.GetType = swDocumentTypes_e.swDocDRAWING Then
                        swDraw = swDoc
                    End If

                    Dim pos As Integer
                    Dim stname As String
                    Dim CompFile As String
                    Dim OutFile As String
                    Dim TimeStamp As String
                    ' stname is CFName without its last extension: "frame.SLDDRW" gives pos 6 and
                    ' stname "frame". A CFName with no dot gives pos 0, and Left$ with length -1
                    ' raises an error that ends in ERR_INPUT.
                    pos = InStrRev(CFName, ".")
                    'drawing title
                    stname = Left$(CFName, pos - 1)

                    ' In the tif and edrw path, iSheetCount keeps the real sheet count only when
                    ' g_Multi is 1. For any other g_Multi it is forced to 1, and one file is
                    ' written from the active sheet.
                    If Dstyle = ".tif" Or Dstyle = ".edrw" Then
                        iSheetCount = swDraw.GetSheetCount
                        If g_Multi = 1 Then
                            iSheetCount = swDraw.GetSheetCount
                        Else
                            iSheetCount = 1
                        End If
                        If iSheetCount = 1 Then 'シート一選択
                            ' Only with g_Multi 0 is application preference 10 set from element 0
                            ' of the sheet properties, the paper size code. For a user-defined
                            ' size, element 6 goes to preference 8 and element 5 to preference 9.
                            If g_Multi = 0 Then
                                Dim swSheet As SolidWorks.Interop.sldworks.Sheet
                                Dim SheetProp As Object
                                Dim sizetype As Integer
                                swSheet = swDraw.GetCurrentSheet
                                SheetProp = swSheet.GetProperties
                                sizetype = SheetProp(0)
                                ok = Ckit.swApplication.SetUserPreferenceIntegerValue(10, sizetype)
                                If sizetype = swDwgPaperSizes_e.swDwgPapersUserDefined Then
                                    ok = Ckit.swApplication.SetUserPreferenceDoubleValue(8, SheetProp(6))
                                    ok = Ckit.swApplication.SetUserPreferenceDoubleValue(9, SheetProp(5))
                                End If
                                swSheet = Nothing
                            End If
                            ' The save goes to a timestamped name first. The final name is deleted
                            ' and replaced by a copy only after SaveAs4 succeeds, so an existing
                            ' output of that name survives a failed save, and the temporary file
                            ' is removed afterwards.
                            TimeStamp = Format(Now, "yyyyMMdHHmmss")
                            CompFile = stname & TimeStamp & Dstyle
                            'PDF
                            OutFile = stname & Dstyle
                            ret = swDoc.SaveAs4(CDName & CompFile, swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Silent, Errors, Warns)
                            If ret Then
                                If Dir$(CDName & OutFile, vbNormal) <> "" Then
                                    fso.DeleteFile(CDName & OutFile) 'OK
                                End If
                                fso.copyfile(CDName & CompFile, CDName & OutFile) 'OK
                                PrintLine(FileNo, OutFile & "　;OK")
                                fso.DeleteFile(CDName & CompFile) 'OK
                            Else
                                ' wrErr is non-empty only when the open reported an error other
                                ' than file-not-found; that message then replaces the generic
                                ' conversion-error text.
                                If wrErr <> "" Then         'エラーNo
                                    PrintLine(FileNo, "! " & OutFile & "　;" & wrErr)
                                Else
                                    PrintLine(FileNo, "! " & OutFile & "　;変換エラー")
                                End If
                                fRes = False
                            End If
                        Else
                            Dim names() As String
                            ' The ReDim is replaced by the array GetSheetNames returns, whose
                            ' 0-based positions match the loop counters below.
                            ReDim names(iSheetCount - 1)
                            names = swDraw.GetSheetNames
                            Dim intm As Integer
                            ' Every sheet is activated once, in order, before the export loop,
                            ' which activates each sheet again.
                            If iSheetCount > 1 Then
                                For intm = 0 To iSheetCount - 1
                                    swDraw.ActivateSheet(names(intm))
                                Next
                            End If
                            ' Each sheet is activated, its paper size is copied into the same
                            ' preferences as in the single-sheet case, and it is saved through a
                            ' temporary name. Output names carry the two-digit sheet index: sheet
                            ' index 1 of "frame" with ".tif" becomes "01_frame.tif".
                            For intm = 0 To iSheetCount - 1
                                swDraw.ActivateSheet(names(intm))
                                Dim swSheet As SolidWorks.Interop.sldworks.Sheet
                                Dim SheetProp As Object
                                Dim sizetype As Integer
                                swSheet = swDraw.GetCurrentSheet
                                SheetProp = swSheet.GetProperties
                                sizetype = SheetProp(0)
                                ok = Ckit.swApplication.SetUserPreferenceIntegerValue(10, sizetype)
                                If sizetype = swDwgPaperSizes_e.swDwgPapersUserDefined Then
                                    ok = Ckit.swApplication.SetUserPreferenceDoubleValue(8, SheetProp(6))
                                    ok = Ckit.swApplication.SetUserPreferenceDoubleValue(9, SheetProp(5))
                                End If
                                swSheet = Nothing
                                TimeStamp = Format(Now, "yyyyMMdHHmmss")
                                CompFile = stname & TimeStamp & Dstyle
                                'PDF
                                OutFile = Format(intm, "00") & "_" & stname & Dstyle

                                ret = swDoc.SaveAs4(CDName & CompFile, swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Silent, Errors, Warns)
                                If ret Then
                                    If Dir$(CDName & OutFile, vbNormal) <> "" Then
                                        fso.DeleteFile(CDName & OutFile) 'OK
                                    End If
                                    fso.copyfile(CDName & CompFile, CDName & OutFile) 'OK
                                    PrintLine(FileNo, OutFile & "　;OK")
                                    fso.DeleteFile(CDName & CompFile) 'OK
                                Else
                                    If wrErr <> "" Then         'エラーNo
                                        PrintLine(FileNo, "! " & OutFile & "　;" & wrErr)
                                    Else
                                        PrintLine(FileNo, "! " & OutFile & "　;変換エラー")
                                    End If
                                    fRes = False
                                End If
                            Next
                        End If
                    Else
                        ' dxf and dwg take one save of the whole document to stname plus Dstyle,
                        ' whatever g_Multi is.
                        OutFile = stname & Dstyle
                        If Dstyle = ".dxf" Or Dstyle = ".dwg" Then
                            ' Layer deletion changes the open document itself. If the user already
                            ' had it open, unsaved changes are saved first, because that document
                            ' is closed and reloaded from disk at the end.
                            If g_LayerDel Then
                                IsLayerDel = True
                                If IsOpen = False Then
                                    If swDoc.GetSaveFlag Then
                                        swDoc.Save2(True)
                                    End If
                                End If
                                Dim swLayerMgr As LayerMgr = swDoc.GetLayerManager
                                Dim layerNames As Object = swLayerMgr.GetLayerList
                                Dim i As Object
                                Dim swLayer As Layer
                                ' Only visible layers are deleted; hidden layers stay in the
                                ' document and in the export.
                                For Each i In layerNames
                                    swLayer = swLayerMgr.GetLayer(CType(i, String))
                                    If swLayer.Visible Then
                                        swLayerMgr.DeleteLayer(CType(i, String))
                                    End If
                                Next
                            End If
                            ' No export data is passed, so the format follows the extension of the
                            ' target name.
                            ret = swDoc.Extension.SaveAs(CDName & OutFile, swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Silent, Nothing, Errors, Warns)
                            iSheetCount = swDraw.GetSheetCount
                            ' With g_Multi 0 and several sheets, the log gets one line per sheet,
                            ' such as "00_frame.dxf" and "01_frame.dxf", each carrying the result
                            ' of the one save. Otherwise one line is written for OutFile.
                            If g_Multi = 0 And iSheetCount > 1 Then
                                Dim n1 As Integer
                                For n1 = 0 To iSheetCount - 1
                                    If ret Then
                                        PrintLine(FileNo, Format(n1, "00") & "_" & OutFile & "　;OK")
                                    Else
                                        If wrErr <> "" Then         'エラーNo
                                            PrintLine(FileNo, "! " & Format(n1, "00") & "_" & OutFile & "　;" & wrErr)
                                        Else
                                            PrintLine(FileNo, "! " & Format(n1, "00") & "_" & OutFile & "　;変換エラー")
                                        End If
                                        fRes = False
                                    End If
                                Next
                            Else
                                If ret Then
                                    PrintLine(FileNo, OutFile & "　;OK")
                                Else
                                    If wrErr <> "" Then         'エラーNo
                                        PrintLine(FileNo, "! " & OutFile & "　;" & wrErr)
                                    Else
                                        PrintLine(FileNo, "! " & OutFile & "　;変換エラー")
                                    End If
                                    fRes = False
                                End If
                            End If
                        Else
                            ' Every Dstyle other than tif, edrw, dxf and dwg is exported as PDF.
                            ' With g_Multi 0 only the active sheet is exported, by passing its
                            ' name through ExportPdfData.
                            If g_Multi = 0 Then
                                Dim expPDF As SolidWorks.Interop.sldworks.ExportPdfData
                                expPDF = Ckit.swApplication.GetExportFileData(swExportDataFileType_e.swExportPdfData)
                                Dim swSheet As SolidWorks.Interop.sldworks.Sheet
                                swSheet = swDraw.GetCurrentSheet
                                exportSheets(0) = swSheet.GetName
                                ret = expPDF.SetSheets(swExportDataSheetsToExport_e.swExportData_ExportSpecifiedSheets, exportSheets)
                                ret = swDoc.Extension.SaveAs(CDName & OutFile, swSaveAsVersion_e.swSaveAsCurrentVersion, 0, expPDF, Errors, Warns)
                            ElseIf g_Multi = 1 Then
                                ret = swDoc.SaveAs4(CDName & OutFile, swSaveAsVersion_e.swSaveAsStandardDrawing, swSaveAsOptions_e.swSaveAsOptions_Silent, Errors, Warns)
                            Else
                                ' Any other g_Multi value writes one file per sheet when there are
                                ' several, named with the two-digit index prefix. A single-sheet
                                ' drawing is saved whole, as with g_Multi 1.
                                iSheetCount = swDraw.GetSheetCount
                                Dim names() As String
                                ReDim names(iSheetCount - 1)
                                names = swDraw.GetSheetNames
                                If iSheetCount > 1 Then
                                    Dim expPDF As SolidWorks.Interop.sldworks.ExportPdfData
                                    expPDF = Ckit.swApplication.GetExportFileData(swExportDataFileType_e.swExportPdfData)
                                    Dim n1 As Integer
                                    For n1 = 0 To iSheetCount - 1
                                        ' Inside this loop, runtime errors continue at the next
                                        ' statement instead of reaching ERR_INPUT, so a failing
                                        ' sheet is caught only by the ret check, which is
                                        ' cleared before each save.
                                        On Error Resume Next
                                        exportSheets(0) = names(n1)
                                        ret = expPDF.SetSheets(swExportDataSheetsToExport_e.swExportData_ExportSpecifiedSheets, exportSheets)
                                        ret = False
                                        ret = swDoc.Extension.SaveAs(CDName & Format(n1, "00") & "_" & OutFile, swSaveAsVersion_e.swSaveAsCurrentVersion, 0, expPDF, Errors, Warns)
                                        If ret Then
                                            PrintLine(FileNo, Format(n1, "00") & "_" & OutFile & "　;OK")
                                        Else
                                            If wrErr <> "" Then         'エラーNo
                                                PrintLine(FileNo, "! " & Format(n1, "00") & "_" & OutFile & "　;" & wrErr)
                                            Else
                                                PrintLine(FileNo, "! " & Format(n1, "00") & "_" & OutFile & "　;変換エラー")
                                            End If
                                            fRes = False
                                        End If
                                    Next
                                    ' The ERR_INPUT handler is restored for the rest of the
                                    ' function.
                                    On Error GoTo ERR_INPUT
                                Else
                                    ret = swDoc.SaveAs4(CDName & OutFile, swSaveAsVersion_e.swSaveAsStandardDrawing, swSaveAsOptions_e.swSaveAsOptions_Silent, Errors, Warns)
                                End If
                            End If
                            ' The single summary line is skipped only for g_Multi 2 with several
                            ' sheets, whose loop already logged each sheet. For g_Multi 0 and 1,
                            ' iSheetCount may still be 0 here, which does not matter because the
                            ' g_Multi test alone decides.
                            If g_Multi <> 2 Or iSheetCount = 1 Then
                                If ret Then
                                    PrintLine(FileNo, OutFile & "　;OK")
                                Else
                                    If wrErr <> "" Then         'エラーNo
                                        PrintLine(FileNo, "! " & OutFile & "　;" & wrErr)
                                    Else
                                        PrintLine(FileNo, "! " & OutFile & "　;変換エラー")
                                    End If
                                    fRes = False
                                End If
                            End If
                        End If
                    End If
                    ' fRes stays True only if no save in any branch failed, which gives the return
                    ' value 1.
                    If fRes Then
                        iRetVal = 1
                    Else
                        iRetVal = 0
                    End If
                    'CLOSE
                    If IsOpen Then
                        ' A document this call opened is closed without saving, so the deleted
                        ' layers never reach the source file.
                        Ckit.swApplication.CloseDoc(FName)
                    ElseIf IsLayerDel Then
                        ' A document the user already had open, but whose layers were deleted, is
                        ' closed and reloaded from disk. The user gets back the copy saved before
                        ' deletion.
                        Ckit.swApplication.CloseDoc(FName)
                        swDoc = Ckit.swApplication.OpenDoc6(FName, swDocumentTypes_e.swDocDRAWING, swOpenDocOptions_e.swOpenDocOptions_Silent Or swOpenDocOptions_e.swOpenDocOptions_LoadModel, "", Errors, Warns)
                    End If
                    ' A reloaded document stays open in SolidWorks; only the module reference is
                    ' cleared.
                    swDoc = Nothing
                    Return iRetVal
                End If
            End If
        End If
_Make_PDF:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' wrErr already carries the "! " prefix and the file name, so the log line is complete.
        ' This exit always returns 0.
        PrintLine(FileNo, wrErr)

        swDoc = Nothing
        Return (0)

' The cursor is reset, the error is shown once and a document this call opened is closed. The
' caller sees 3, which is distinct from an ordinary conversion failure.
ERR_INPUT:          '異常終了処理
        Dim Message As String
        Dim Title As String
        Dim Style As Integer

        ' Err.Number is captured before anything else can reset it.
        Dim lngErCde As Integer = Err.Number
        System.Windows.Forms.Cursor.Current() = System.Windows.Forms.Cursors.Default
        If lngErCde <> 0 Then
            Message = Err.Description
            Title = "連続変換ツール"
            Style = vbExclamation + vbOKOnly
            MsgBox(Message, Style, Title)
            Err.Clear()
        End If
        ' Only a document this call opened is closed; one the user already had open stays open.
        If IsOpen And Not swDoc Is Nothing Then
            Ckit.swApplication.CloseDoc(FName)
        End If
        swDoc = Nothing
        Return (3)
    End Function
    '
    '-----------------------------------------------------------------------------------------------------------
    Function ChangeFileFormat(ByVal FName As String, _
                              ByVal CDName As String, _
                              ByVal CFName As String, _
                              ByVal Dstyle As String) As Integer

        ' Performs the same existence, identification and open checks as Make_PDF and returns the
        ' same 1 or 0. There is no error handler, so a runtime error propagates to the caller
        ' instead of returning 3.
        Dim iRetVal As Integer
        Dim wrErr As String = ""
        Dim Errors As Integer
        Dim Warns As Integer
        Dim ret As Boolean

        Dim fso As Object
        fso = CreateObject("Scripting.FileSystemObject")

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim fRes As Boolean = True
        If Dir$(FName, vbNormal) = "" Then
            wrErr = "! " & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_NOTEXT, False)
        Else
            Dim Ver As Object
            Ver = Ckit.swApplication.VersionHistory(FName)
            If IsNothing(Ver) Then
                wrErr = "!" & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_NOIDEN, False)
            Else
                ' The document type comes from the last six characters of FName, compared
                ' case-insensitively. "pump.sldasm" opens as an assembly, "SLDPRT" opens as a
                ' part, and anything else opens as a drawing.
                If Right$(FName, 6).ToUpper = "SLDPRT" Then
                    swDoc = Ckit.swApplication.OpenDoc6(FName, swDocumentTypes_e.swDocPART, swOpenDocOptions_e.swOpenDocOptions_Silent Or swOpenDocOptions_e.swOpenDocOptions_LoadModel, "", Errors, Warns)
                ElseIf Right$(FName, 6).ToUpper = "SLDASM" Then
                    swDoc = Ckit.swApplication.OpenDoc6(FName, swDocumentTypes_e.swDocASSEMBLY, swOpenDocOptions_e.swOpenDocOptions_Silent Or swOpenDocOptions_e.swOpenDocOptions_LoadModel, "", Errors, Warns)
                Else
                    swDoc = Ckit.swApplication.OpenDoc6(FName, swDocumentTypes_e.swDocDRAWING, swOpenDocOptions_e.swOpenDocOptions_Silent Or swOpenDocOptions_e.swOpenDocOptions_LoadModel, "", Errors, Warns)
                End If
                Dim IsOpen As Boolean = True
                Dim IsLayerDel As Boolean
                If swDoc Is Nothing Then
                    wrErr = "! " & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_OPEN, False)
                Else
                    If Warns = swFileLoadWarning_e.swFileLoadWarning_AlreadyOpen Then
                        IsOpen = False
                    End If
                    ' A missing file stops here. Any other load error is kept in wrErr, and the
                    ' save still runs with that message as its failure reason.
                    If Errors Then
                        If Errors = swFileLoadError_e.swFileNotFoundError Then
                            wrErr = "! " & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_NOTFOUND, False)
                            If IsOpen Then
                                Ckit.swApplication.CloseDoc(FName)
                            End If
                            GoTo _ChangeFileFormat
                        Else
                            wrErr = "! " & CFName & "　;" & ErrMsg.ErrCall(OpErr.ER_OPEN, False)
                        End If
                    End If
                    ' swDraw is refreshed only for drawings and is not read again in this
                    ' function.
                    If swDoc.GetType = swDocumentTypes_e.swDocDRAWING Then
                        swDraw = swDoc
                    End If

                    Dim pos As Integer
                    Dim stname As String
                    Dim CompFile As String
                    Dim OutFile As String
                    Dim TimeStamp As String
                    pos = InStrRev(CFName, ".")
                    'drawing title
                    stname = Left$(CFName, pos - 1)
                    If Dstyle = ".tif" Or Dstyle = ".edrw" Then
                        ' Application preference 237 is set to 2 before every tif or edrw save,
                        ' for parts and assemblies as well as drawings.
                        ret = Ckit.swApplication.SetUserPreferenceIntegerValue(237, 2)
                        ' This uses the same save-to-timestamped-name-then-replace sequence as
                        ' Make_PDF, so an existing output is replaced only after a successful
                        ' save.
                        TimeStamp = Format(Now, "yyyyMMdHHmmss")
                        CompFile = stname & TimeStamp & Dstyle
                        'TIF
                        OutFile = stname & Dstyle
                        ret = swDoc.SaveAs4(CDName & CompFile, swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Silent, Errors, Warns)
                        If ret Then
                            If Dir$(CDName & OutFile, vbNormal) <> "" Then
                                fso.DeleteFile(CDName & OutFile) 'OK
                            End If
                            fso.copyfile(CDName & CompFile, CDName & OutFile) 'OK
                            PrintLine(FileNo, OutFile & "　;OK")
                            fso.DeleteFile(CDName & CompFile) 'OK
                        Else
                            If wrErr <> "" Then         'エラーNo
                                PrintLine(FileNo, "! " & OutFile & "　;" & wrErr)
                            Else
                                PrintLine(FileNo, "! " & OutFile & "　;変換エラー")
                            End If
                            fRes = False
                        End If
                    ElseIf Dstyle = ".pdf" Then
                        ' The pdf path saves the whole document into one file; there is no
                        ' per-sheet splitting here, and g_Multi is not consulted.
                        OutFile = stname & Dstyle
                        'PDF
                        ret = swDoc.SaveAs4(CDName & OutFile, swSaveAsVersion_e.swSaveAsStandardDrawing, swSaveAsOptions_e.swSaveAsOptions_Silent, Errors, Warns)
                        If ret Then
                            PrintLine(FileNo, OutFile & "　;OK")
                        Else
                            If wrErr <> "" Then         'エラーNo
                                PrintLine(FileNo, "! " & OutFile & "　;" & wrErr)
                            Else
                                PrintLine(FileNo, "! " & OutFile & "　;変換エラー")
                            End If
                            fRes = False
                        End If
                    Else
                        ' Every other extension, including .dxf and .dwg, goes here. Only a
                        ' drawing has layers to delete.
                        OutFile = stname & Dstyle
                        'その他
                        If g_LayerDel And swDoc.GetType = swDocumentTypes_e.swDocDRAWING Then
                            ' Setting IsLayerDel makes the close step reload a drawing the user
                            ' already had open. Unsaved changes in it are saved first, so they
                            ' survive that reload.
                            IsLayerDel = True
                            If IsOpen = False Then
                                If swDoc.GetSaveFlag Then
                                    swDoc.Save2(True)
                                End If
                            End If
                            Dim swLayerMgr As LayerMgr = swDoc.GetLayerManager
                            Dim layerNames As Object = swLayerMgr.GetLayerList
                            Dim i As Object
                            Dim swLayer As Layer
                            For Each i In layerNames
                                swLayer = swLayerMgr.GetLayer(CType(i, String))
                                If swLayer.Visible Then
                                    swLayerMgr.DeleteLayer(CType(i, String))
                                End If
                            Next
                        End If
                        ' The whole document is saved once, and the result is logged under OutFile
                        ' alone.
                        ret = swDoc.Extension.SaveAs(CDName & OutFile, swSaveAsVersion_e.swSaveAsCurrentVersion, swSaveAsOptions_e.swSaveAsOptions_Silent, Nothing, Errors, Warns)
                        If ret Then
                            PrintLine(FileNo, OutFile & "　;OK")
                        Else
                            If wrErr <> "" Then         'エラーNo
                                PrintLine(FileNo, "! " & OutFile & "　;" & wrErr)
                            Else
                                PrintLine(FileNo, "! " & OutFile & "　;変換エラー")
                            End If
                            fRes = False
                        End If
                    End If
                    ' The result is 1 only when the single save succeeded.
                    If fRes Then
                        iRetVal = 1
                    Else
                        iRetVal = 0
                    End If

                    'CLOSE
                    If IsOpen Then
                        ' A document this call opened is closed without saving.
                        Ckit.swApplication.CloseDoc(FName)
                    ElseIf IsLayerDel Then
                        Ckit.swApplication.CloseDoc(FName)
                        ' It is reopened as a drawing, which matches the rule that layers are
                        ' deleted only from drawings.
                        swDoc = Ckit.swApplication.OpenDoc6(FName, swDocumentTypes_e.swDocDRAWING, swOpenDocOptions_e.swOpenDocOptions_Silent Or swOpenDocOptions_e.swOpenDocOptions_LoadModel, "", Errors, Warns)
                    End If
                    swDoc = Nothing
                    Return iRetVal
                End If
            End If
        End If

_ChangeFileFormat:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' This exit serves missing, unidentifiable and unopenable files: it logs wrErr and returns
        ' 0.
        PrintLine(FileNo, wrErr)

        swDoc = Nothing
        Return (0)

    End Function

End Module
