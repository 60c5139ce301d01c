Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Public Class ConversionTests
    Inherits WindowTest

    ''' <summary>
    ''' These are the C library's dup, dup2 and close, which Stdout uses to point file descriptor 1
    ''' at a file and then back.
    ''' </summary>
    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    Private Declare Function close Lib "libc" (ByVal fd As Integer) As Integer

    ''' <summary>
    ''' EmptyFolder deletes and recreates both folders each time the class is built, so no outputs
    ''' or documents from an earlier test remain.
    ''' </summary>
    Private ReadOnly sources As String = EmptyFolder("DraneNor sources")
    Private ReadOnly output As String = EmptyFolder("DraneNor output")
    Private ReadOnly form As DraneNor.MultiConvertForm

    ''' <summary>
    ''' All three refs resolve (b refers to c, which refers to a), and every year is 2025 or
    ''' earlier, so each of these documents opens without error.
    ''' </summary>
    Public Sub New()
        Document("a.sldprt", "SOLIDWORKS 2024")
        Document("c.sldasm", "SOLIDWORKS 2025", "ref a.sldprt")
        Document("b.slddrw", "SOLIDWORKS 2023", "ref c.sldasm")
        form = Open()
        ' Pressing OK on the folder dialog then picks the output folder.
        form.FolderBrowserDialog1.SelectedPath = output
    End Sub

    Private Sub Document(ByVal name As String, ByVal ParamArray lines() As String)
        File.WriteAllLines(Path.Combine(sources, name), lines)
    End Sub

    ''' <summary>
    ''' The kind column is left empty, and the size uses the full-width space that the window's own
    ''' rows show.
    ''' </summary>
    Private Sub List(ByVal name As String, ByVal format As String)
        AddRow(form, name, sources, "1　KB", "", format)
    End Sub

    ''' <summary>An output file from an earlier run, holding "old".</summary>
    Private Function OldOutput(ByVal name As String) As String
        Dim existing As String = Path.Combine(output, name)
        File.WriteAllText(existing, "old")
        Return existing
    End Function

    ''' <summary>
    ''' Column 5 is the result that a run adds after the five listed columns.
    ''' </summary>
    Private Function Results() As String()
        Return form.ListView1.Items.Cast(Of ListViewItem).Select(Function(row) row.SubItems(5).Text).ToArray()
    End Function

    Private Function LogLines() As String()
        Return File.ReadAllLines(LogFile)
    End Function

    ''' <summary>What native code wrote on standard output while the action ran.</summary>
    Private Function Stdout(ByVal action As Action) As String
        ' dup(1) keeps the current standard output so the Finally block can restore it, and dup2
        ' makes descriptor 1 the capture file; this restore must come before Using closes the
        ' stream.
        Dim captured As String = Path.GetTempFileName()
        Using capture As New FileStream(captured, FileMode.Create)
            Dim saved As Integer = dup(1)
            dup2(capture.SafeFileHandle.DangerousGetHandle().ToInt32(), 1)
            Try
                action()
            Finally
                dup2(saved, 1)
                close(saved)
            End Try
        End Using
        Dim text As String = File.ReadAllText(captured)
        File.Delete(captured)
        Return text
    End Function

    <Fact>
    Public Sub RunExportsEachRowLogsItAndOpensTheLog()
        List("a.sldprt", "[3D] STEP")
        List("c.sldasm", "[3D] eDrawings(3D)")
        List("b.slddrw", "[2D] TIFF")
        Dim shown As String = Stdout(Sub() Click(form, "Button5", Press("OK"), Press("Yes")))

        ' Each output takes the source's name with the format's extension: STEP gives .step,
        ' eDrawings for an assembly gives .easm, and TIFF gives .tif.
        Assert.Equal({"a.step", "b.tif", "c.easm"}, Directory.GetFiles(output).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Assert.Equal({"source " & Path.Combine(sources, "b.slddrw"), "format .tif", "SOLIDWORKS 2023", "ref c.sldasm"},
                     File.ReadAllLines(Path.Combine(output, "b.tif")))
        Assert.Equal({"OK", "OK", "OK"}, Results())
        Dim log As String() = LogLines()
        Assert.EndsWith("　変換開始", log(0))
        ' The log rows follow list order, not file-name order, and each ends in a full-width space
        ' and ;OK.
        Assert.Equal({"a.step　;OK", "c.easm　;OK", "b.tif　;OK"}, log.Skip(1).Take(3))
        Assert.EndsWith("　変換終了", log(4))
        Assert.Equal(5, log.Length)
        Assert.StartsWith("変換正常終了", Messages.Single())
        Assert.StartsWith(LogFile & vbLf & log(0), shown)
        ' The run closes every document it opened, so SldWorks is left with none.
        Assert.Empty(DirectCast(DraneNor.Ckit.swApplication.GetDocuments(), Object()))
    End Sub

    <Fact>
    Public Sub OptionsRunsTheSolidWorksOptionsCommand()
        Click(form, "Button4")
        ' The button makes one RunCommand call with id 342, and CommandsRun keeps the ids in call
        ' order.
        Assert.Equal({342}, DraneNor.Ckit.swApplication.CommandsRun)
    End Sub
    <Fact>
    Public Sub RunNeedsRowsAndAFolder()
        ' With no rows, the first dialog is this message box, so OK answers it and no folder is
        ' asked for.
        Click(form, "Button5", Press("OK"))
        Assert.Equal({"ファイルを選択して下さい。"}, Messages)

        List("a.sldprt", "[3D] STEP")
        ' Cancelling the folder dialog ends the run before any output or log is written.
        Click(form, "Button5", Press("Cancel"))
        Assert.Empty(Directory.GetFiles(output))
        Assert.False(File.Exists(LogFile))
    End Sub

    <Fact>
    Public Sub AnExistingOutputIsOverwrittenOnlyWhenAllowed()
        List("b.slddrw", "[2D] DXF")
        List("a.sldprt", "[3D] STEP")
        Dim existing As String = OldOutput("a.step")
        ' OK picks the folder, No refuses the overwrite, and OK closes the abort message, so
        ' a.step keeps its old text.
        Click(form, "Button5", Press("OK"), Press("No"), Press("OK"))
        Assert.Equal({"変換先に同名ファイルが存在します。全て上書きしますか？", "変換を中止しました。"}, Messages)
        Assert.Equal("old", File.ReadAllText(existing))

        ' One Yes covers both rows' outputs.
        OldOutput("b.dxf")
        Messages.Clear()
        ' Although both a.step and b.dxf exist, only one overwrite prompt appears; No then answers
        ' the closing message, which makes two messages in all.
        Click(form, "Button5", Press("OK"), Press("Yes"), Press("No"))
        Assert.StartsWith("source ", File.ReadAllText(existing))
        Assert.Equal({"OK", "OK"}, Results())
        Assert.Equal(2, Messages.Count)
    End Sub

    <Fact>
    Public Sub LayerDeletionLeavesPartsAndDocumentsTheUserHasOpenAsTheyWere()
        List("a.sldprt", "[3D] Parasolid")
        List("b.slddrw", "[2D] PDF")
        OldOutput("a.x_t")
        Dim solidWorks As SldWorks = DraneNor.Ckit.swApplication
        Dim opened As Object() = Nothing
        ' The user opens both files while the overwrite prompt waits.
        Dim openThenYes As Action(Of Form) =
            Sub(dialog)
                ' The literals given for the ByRef Errors and Warnings go into temporaries, so
                ' these load results are discarded.
                opened = {solidWorks.OpenDoc6(Path.Combine(sources, "a.sldprt"), swDocumentTypes_e.swDocPART, 0, "", 0, 0),
                          solidWorks.OpenDoc6(Path.Combine(sources, "b.slddrw"), swDocumentTypes_e.swDocDRAWING, 0, "", 0, 0)}
                Press("Yes")(dialog)
            End Sub
        ' The flag is shared, so the Finally block resets it and later tests run without layer
        ' deletion.
        DraneNor.ConvertFile.g_LayerDel = True
        Try
            Click(form, "Button5", Press("OK"), openThenYes, Press("No"))
        Finally
            DraneNor.ConvertFile.g_LayerDel = False
        End Try
        Assert.Equal({"OK", "OK"}, Results())
        ' OpenDoc6 hands back an already open document with the AlreadyOpen warning, yet only the
        ' user's two documents may remain, so the run must close just what it opened itself.
        Assert.Equal(opened, solidWorks.GetDocuments())
    End Sub

    <Fact>
    Public Sub AnOutputThatCannotBeReplacedLeavesItsRowNg()
        List("a.sldprt", "[3D] STEP")
        List("b.slddrw", "[2D] TIFF")
        Dim existing As String = OldOutput("b.tif")
        ' Being read-only, the old b.tif can be neither deleted nor overwritten, so b's row alone
        ' goes NG while a still converts.
        File.SetAttributes(existing, FileAttributes.ReadOnly)
        Click(form, "Button5", Press("OK"), Press("Yes"), Press("No"))
        Assert.Equal({"OK", "NG"}, Results())
        Assert.Equal("old", File.ReadAllText(existing))
    End Sub

    <Fact>
    Public Sub AListedFileOpenInSolidWorksStopsTheRun()
        List("a.sldprt", "[3D] STEP")
        List("b.slddrw", "[2D] DXF")
        ' Opening b.slddrw beforehand stops the run: the single message ends with that file's
        ' name, and no output is written.
        DraneNor.Ckit.swApplication.OpenDoc6(Path.Combine(sources, "b.slddrw"), swDocumentTypes_e.swDocDRAWING, 0, "", 0, 0)
        Click(form, "Button5", Press("OK"), Press("OK"))

        Assert.EndsWith("  <ファイル名>" & vbCrLf & "b.slddrw", Messages.Single())
        Assert.Empty(Directory.GetFiles(output))
    End Sub

    <Fact>
    Public Sub RowsThatCannotBeConvertedGoNgWithTheirMessageInTheLog()
        ' Each new document fails in one way: gone is deleted after listing, plain lacks the
        ' version line, new is dated past 2025, and broken refers to a missing part.
        Document("gone.sldprt", "SOLIDWORKS 2024")
        Document("plain.sldprt", "not a model")
        Document("new.sldprt", "SOLIDWORKS 2030")
        Document("broken.sldasm", "SOLIDWORKS 2024", "ref missing.sldprt")
        For Each name As String In {"gone.sldprt", "plain.sldprt", "new.sldprt", "broken.sldasm", "b.slddrw"}
            ' b.slddrw fails at saving, because a drawing accepts only .dxf .dwg .tif .pdf .edrw
            ' and STEP is not among them.
            List(name, "[3D] STEP")
        Next
        List("a.sldprt", "[3D] IGES")
        ' A row with an empty folder column is the last failing case.
        AddRow(form, "nofolder", "", "", "", "[2D] DXF")
        File.Delete(Path.Combine(sources, "gone.sldprt"))
        Click(form, "Button5", Press("OK"), Press("No"))

        ' Only a.sldprt succeeds, exported as IGES to a.igs, and each failed row starts with ! in
        ' the log.
        Assert.Equal({"NG", "NG", "NG", "NG", "NG", "OK", "NG"}, Results())
        Assert.Equal({"! gone.sldprt　;その図面は移動または削除されています",
                      "!plain.sldprt　;変換元のファイルが開けません。ファイルのバージョンを確認して下さい",
                      "! new.sldprt　;変換元のファイルが開けません",
                      "! broken.sldasm　;変換元のデータの構成ファイルが不完全です",
                      "! b.step　;変換エラー",
                      "a.igs　;OK",
                      "! ! nofolder.slddrw　;PDMから取得できません。"}, LogLines().Skip(1).Take(7))
        Assert.StartsWith("変換に失敗したファイルがあります", Messages.Single())
        ' Documents from failed rows are closed too, including broken.sldasm, which OpenDoc6
        ' returns despite its load error.
        Assert.Equal(0, DraneNor.Ckit.swApplication.GetDocumentCount())
    End Sub
End Class
