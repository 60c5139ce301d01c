Public Class RowsTests
    Inherits WindowTest

    Private ReadOnly folder As String = EmptyFolder("DraneNor rows")

    Public Sub New()
        ' Because a sub contains deeper, the folder walk has two levels to go down.
        Directory.CreateDirectory(Path.Combine(folder, "a sub", "deeper"))
        Directory.CreateDirectory(Path.Combine(folder, "b sub"))
        ' The extensions vary in case to show that they are matched without regard to case.
        For Each name As String In {"b.SLDDRW", "a.sldprt", "~$a.sldprt", "notes.txt", "c.SldAsm",
                                    Path.Combine("a sub", "d.sldprt"), Path.Combine("b sub", "e.slddrw"),
                                    Path.Combine("a sub", "deeper", "f.sldasm")}
            File.WriteAllBytes(Path.Combine(folder, name), New Byte(2999) {})
        Next
    End Sub

    Private Function InFolder(ByVal ParamArray names() As String) As String
        Return Path.Combine(folder, Path.Combine(names))
    End Function

    <Fact>
    Public Sub AddFilesMakesARowEachSkipsOtherFilesAndRemembersTheFolder()
        Dim form = Open()
        ' Several paths are typed into the name box in quotes; the ~$ file and notes.txt get no
        ' row, and the rest keep the order they were chosen in.
        Click(form, "Button1", ChooseFile(InFolder("a.sldprt"), InFolder("c.SldAsm"), InFolder("b.SLDDRW"),
                                          InFolder("~$a.sldprt"), InFolder("notes.txt")))

        Assert.Equal({"a.sldprt|" & folder & "|3　KB|部品|[3D] Parasolid",
                      "c.SldAsm|" & folder & "|3　KB|アセンブリ|[3D] Parasolid",
                      "b.SLDDRW|" & folder & "|3　KB|図面|[2D] DXF"}, RowTexts(form))
        Assert.Equal(folder, DraneNor.INISettings.GetIniString("ConvFile", "FileFol", IniFile))

        ' Cancelling still shows the dialog, which now starts in the remembered folder.
        Click(form, "Button1", Press("Cancel"))
        Assert.Equal(folder, form.OpenFileDialog1.InitialDirectory)
    End Sub

    <Fact>
    Public Sub AddFolderTakesSubfoldersDepthFirstOnlyWhenChecked()
        Dim form = Open()
        form.FolderBrowserDialog1.SelectedPath = folder
        ' With the box unchecked, only the top folder's three models are taken, sorted by name.
        Click(form, "Button2", Press("OK"))
        Assert.Equal({"a.sldprt", "b.SLDDRW", "c.SldAsm"}, Names(form))

        form.ListView1.Items.Clear()
        form.CheckBox1.Checked = True
        Click(form, "Button2", Press("OK"))
        ' With the box checked, a folder's own files come before its subfolders: d from a sub,
        ' then f from a sub/deeper, then e from b sub.
        Assert.Equal({"a.sldprt", "b.SLDDRW", "c.SldAsm", "d.sldprt", "f.sldasm", "e.slddrw"}, Names(form))
        ' Split with a count of 2 drops the name, leaving row 4's folder, size, kind and format.
        Assert.Equal(InFolder("a sub", "deeper") & "|3　KB|アセンブリ|[3D] Parasolid", RowTexts(form)(4).Split({"|"c}, 2)(1))
    End Sub

    <Fact>
    Public Sub DroppedSolidWorksFilesAreAdded()
        Dim form = Open()
        Dim drop As New DataObject(DataFormats.FileDrop, New String() {InFolder("b sub", "e.slddrw"), InFolder("notes.txt"), InFolder("a sub")})
        ' OnDragDrop is protected, so reflection is used to reach it; only e.slddrw is added, and
        ' the text file and the folder are ignored.
        GetType(Control).GetMethod("OnDragDrop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(form.ListView1, {New DragEventArgs(drop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})

        Assert.Equal({"e.slddrw|" & InFolder("b sub") & "|3　KB|図面|[2D] DXF"}, RowTexts(form))
    End Sub

    <Fact>
    Public Sub RemoveTakesOnlySelectedRowsAndClearTakesAll()
        Dim form = Open()
        For Each name As String In {"a", "b", "c", "d"}
            AddRow(form, name, folder, "1　KB", "部品", "[3D] IGES")
        Next
        form.ListView1.Items(1).Selected = True
        form.ListView1.Items(2).Selected = True
        ' Only the selected rows, b and c, are removed.
        Click(form, "Button3")
        Assert.Equal({"a", "d"}, Names(form))

        Click(form, "Button8")
        Assert.Empty(Names(form))
    End Sub

    <Fact>
    Public Sub FormatChoicesFollowTheSelectedKinds()
        Dim form = Open()
        AddRow(form, "a.sldprt", folder, "1　KB", "部品", "[3D] Parasolid")
        AddRow(form, "c.sldasm", folder, "1　KB", "アセンブリ", "[3D] Parasolid")
        AddRow(form, "b.slddrw", folder, "1　KB", "図面", "[2D] DXF")
        AddRow(form, "e.slddrw", folder, "1　KB", "図面", "[2D] DXF")
        Dim choices = Function() form.ComboBox1.Items.Cast(Of String).ToArray()

        ' Selecting only drawings offers the 2D list, and choosing an item rewrites the format of
        ' just the selected rows.
        Selecting(form, 2, 3)
        Assert.Equal(DraneNor.INISettings.ComboBoxItem_2D, choices())
        form.ComboBox1.SelectedItem = "[2D] PDF"
        Assert.Equal({"[3D] Parasolid", "[3D] Parasolid", "[2D] PDF", "[2D] PDF"}, Formats(form))

        Selecting(form, 0, 1)
        Assert.Equal(DraneNor.INISettings.ComboBoxItem_3D, choices())
        form.ComboBox1.SelectedItem = "[3D] STEP"
        Assert.Equal({"[3D] STEP", "[3D] STEP", "[2D] PDF", "[2D] PDF"}, Formats(form))

        ' A selection that mixes an assembly and a drawing offers no choices.
        Selecting(form, 1, 2)
        Assert.Empty(choices())
    End Sub

    Private Sub Selecting(ByVal form As DraneNor.MultiConvertForm, ByVal ParamArray rows() As Integer)
        form.ListView1.SelectedItems.Clear()
        For Each row As Integer In rows
            form.ListView1.Items(row).Selected = True
        Next
        ' DoEvents lets the selection handlers run before the combo box is read.
        Application.DoEvents()
    End Sub

    Private Function Names(ByVal form As DraneNor.MultiConvertForm) As String()
        Return form.ListView1.Items.Cast(Of ListViewItem).Select(Function(row) row.Text).ToArray()
    End Function

    Private Function Formats(ByVal form As DraneNor.MultiConvertForm) As String()
        Return form.ListView1.Items.Cast(Of ListViewItem).Select(Function(row) row.SubItems(4).Text).ToArray()
    End Function
End Class
