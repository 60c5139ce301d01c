''' <summary>
''' Checks what the window keeps in SetDefault.ini and in saved row lists. It covers the subfolder
''' box, which is read on opening and written on closing, the INISettings read and write calls
''' themselves, and saving and loading .lmc lists as quoted CSV. The ini file is removed before each
''' test, and the lists go in an emptied temporary folder.
''' </summary>
Public Class SettingsTests
    Inherits WindowTest

    Private ReadOnly lists As String = EmptyFolder("DraneNor lists")

    <Fact>
    Public Sub LoadChecksSubFoldersOnlyWhenTheSettingIsOne()
        ' The section and key match in any case, even with spaces around the key, while
        ' SubFolder=0 or a missing file leaves the box unchecked.
        File.WriteAllText(IniFile, "[Other]" & vbLf & "SubFolder=1" & vbLf & "[formsetting]" & vbLf & " subfolder = 1" & vbLf)
        Assert.True(Open().CheckBox1.Checked)

        File.WriteAllText(IniFile, "[FormSetting]" & vbLf & "SubFolder=0" & vbLf)
        Assert.False(Open().CheckBox1.Checked)

        File.Delete(IniFile)
        Assert.False(Open().CheckBox1.Checked)
    End Sub

    <Fact>
    Public Sub CloseWritesTheSubFolderSettingAndKeepsTheOthers()
        ' Closing rewrites only SubFolder, so the SetList path survives.
        File.WriteAllText(IniFile, "[SetList]" & vbLf & "ListPath=/lists" & vbLf & "[FormSetting]" & vbLf & "SubFolder=0" & vbLf)
        Dim form = Open()
        form.CheckBox1.Checked = True
        Click(form, "Button9")

        Assert.True(form.IsDisposed)
        Assert.Equal("1", DraneNor.INISettings.GetIniString("FormSetting", "SubFolder", IniFile))
        Assert.Equal("/lists", DraneNor.INISettings.GetIniString("SetList", "ListPath", IniFile))

        form = Open()
        form.CheckBox1.Checked = False
        Click(form, "Button9")
        Assert.Equal("0", DraneNor.INISettings.GetIniString("FormSetting", "SubFolder", IniFile))
    End Sub

    <Fact>
    Public Sub IniValuesAreCutToTheBufferAndFailedWritesReturnZero()
        ' Writing 600 characters succeeds, but reading gives back only the first 511; a missing
        ' key gives an empty string, and writing into a folder that does not exist returns 0.
        Assert.NotEqual(0, DraneNor.INISettings.WriteValueString("SetList", "ListPath", New String("x"c, 600), IniFile))
        Assert.Equal(New String("x"c, 511), DraneNor.INISettings.GetIniString("SetList", "ListPath", IniFile))
        Assert.Equal("", DraneNor.INISettings.GetIniString("SetList", "Missing", IniFile))
        Assert.Equal(0, DraneNor.INISettings.WriteValueString("SetList", "ListPath", "x", Path.Combine(lists, "no folder", "a.ini")))
    End Sub

    <Fact>
    Public Sub SaveWritesTheRowsAsQuotedCsvAndRemembersTheFolder()
        Dim form = Open()
        ' The comma in the name tests the quoting, and the extra OK column tests that only five
        ' columns are saved.
        AddRow(form, "a,b.SLDPRT", "/parts", "3　KB", "部品", "[3D] STEP")
        AddRow(form, "c.SLDDRW", "/drawings", "1　KB", "図面", "[2D] PDF")
        form.ListView1.Items(0).SubItems.Add("OK")
        Dim list As String = Path.Combine(lists, "saved.lmc")
        Click(form, "Button7", ChooseFile(list))

        Dim bytes As Byte() = File.ReadAllBytes(list)
        ' A first byte other than 0xEF means the file has no UTF-8 byte order mark.
        Assert.NotEqual(&HEF, bytes(0))
        Assert.Equal({"""a,b.SLDPRT"",""/parts"",""3　KB"",""部品"",""[3D] STEP""",
                      """c.SLDDRW"",""/drawings"",""1　KB"",""図面"",""[2D] PDF"""},
                     Text.Encoding.UTF8.GetString(bytes).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Equal(lists, DraneNor.INISettings.GetIniString("SetList", "ListPath", IniFile))
    End Sub

    <Fact>
    Public Sub LoadReadsRowsFromTheRememberedFolderWithEitherLineEnd()
        DraneNor.INISettings.WriteValueString("SetList", "ListPath", lists, IniFile)
        Dim rows As String = """a,b.SLDPRT"",""/parts"",""3　KB"",""部品"",""[3D] STEP""" & vbCrLf &
                             """c.SLDDRW"",""/drawings"",""1　KB"",""図面"",""[2D] PDF""" & vbCrLf
        File.WriteAllText(Path.Combine(lists, "crlf.lmc"), rows)
        File.WriteAllText(Path.Combine(lists, "lf.lmc"), rows.Replace(vbCrLf, vbLf))

        For Each name As String In {"crlf.lmc", "lf.lmc"}
            Dim form = Open()
            Click(form, "Button6", ChooseFile(Path.Combine(lists, name)))

            ' The remembered ListPath becomes the dialog's starting folder, and files with CRLF
            ' and LF line ends load the same.
            Assert.Equal(lists, form.OpenFileDialog1.InitialDirectory)
            Assert.Equal({"a,b.SLDPRT|/parts|3　KB|部品|[3D] STEP", "c.SLDDRW|/drawings|1　KB|図面|[2D] PDF"}, RowTexts(form))
        Next
    End Sub
End Class
