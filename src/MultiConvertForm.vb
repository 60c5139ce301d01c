' Builds a list of SolidWorks part, assembly and drawing files in ListView1 and batch-converts
' them into one chosen folder through ConvertFile.ChangeFileFormat. Rows come from a file dialog,
' a folder scan that can recurse, drag-and-drop, or a saved .lmc list. Each row keeps name,
' folder, size, kind and format name in columns 0 to 4, and the conversion writes OK or NG into
' column 5. Before converting, the list is checked against documents open in SolidWorks and
' against existing outputs, and a log is written through the file number shared in
' ConvertFile.FileNo. INISettings stores the last-used folders and the subfolder checkbox between
' runs.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Partial Public Class MultiConvertForm
    ''チェック処理用変数============================
    Private SFCheck As Boolean
    ''' <summary>
    ''' Reset to False before each conversion's pre-check; FileCheck sets it True when the user
    ''' agrees to overwrite, and the pre-check loop then stops checking further rows.
    ''' </summary>
    Private OverWrite As Boolean

    ''' <summary>
    ''' Indexes into INISettings.ChangeType; the typeName found there becomes column 4 of a newly
    ''' added row, 2d for drawings and 3d for parts and assemblies.
    ''' </summary>
    Const ChangeTypeIni_2d As Integer = 0
    Const ChangeTypeIni_3d As Integer = 7

    ''' <summary>
    ''' Stores "1" when CheckBox1 is ticked and "0" otherwise; MultiConvertForm_Load re-ticks the
    ''' box only when it reads back exactly "1".
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim ChkSubFol As String
        ChkSubFol = "0"
        If CheckBox1.Checked = True Then
            ChkSubFol = "1"
        End If

        INISettings.WriteValueString(INISettings.INI_Setting_Section, INISettings.INI_Setting_Folder, ChkSubFol, My.Application.Info.DirectoryPath & "\" & INISettings.INI_FileName)

        Me.Close()

    End Sub

    ''' <summary>
    ''' Removes every row, including any OK/NG results; nothing in the settings file changes.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        ListView1.Items.Clear()
    End Sub

    ''' <summary>
    ''' Loads an .lmc list written by Button7 and appends its rows after the rows already listed,
    ''' without removing duplicates. The dialog opens in the folder Button7 last saved to, or the
    ''' application folder if none is stored.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim strTemp(4) As String
        Dim iniString As String


        ' A line with fewer than five fields makes lines(iCol) raise; execution resumes at the
        ' next statement, so that row keeps only the columns read so far and loading goes on, and
        ' the error is cleared at the end.
        On Error Resume Next


        ' Turning sorting off keeps new rows in file order at the end of the list instead of
        ' placing them by name.
        ListView1.Sorting = SortOrder.None

        ''前回開いていたフォルダ
        iniString = INISettings.GetIniString(INISettings.INI_SetList_Section, INISettings.INI_SetList_Path, My.Application.Info.DirectoryPath & "\" & INISettings.INI_FileName)
        OpenFileDialog1.Filter = "図面リスト(*.lmc) |*.lmc"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.Title = "ファイルを開く"
        OpenFileDialog1.RestoreDirectory = True

        If iniString <> "" Then
            OpenFileDialog1.InitialDirectory = iniString
        Else
            OpenFileDialog1.InitialDirectory = My.Application.Info.DirectoryPath
        End If

        '複数のファイルを選択するか（False）
        OpenFileDialog1.Multiselect = False

        'ダイアログを表示する
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim strPathName As String
            Dim strFileName As String
            Dim n As Integer

            strPathName = OpenFileDialog1.FileName
            strFileName = strPathName

            n = InStrRev(strFileName, "\")
            strFileName = Microsoft.VisualBasic.Right(strFileName, Microsoft.VisualBasic.Len(strFileName) - n)
            strFileName = Microsoft.VisualBasic.Left(strFileName, Microsoft.VisualBasic.Len(strFileName) - 4)

            Dim nCnt As Integer
            nCnt = ListView1.Items.Count

            Using sr As New System.IO.StreamReader(OpenFileDialog1.FileName, System.Text.Encoding.GetEncoding("UTF-8"))
                Dim itmX As ListViewItem
                ' Replacing CRLF with LF first lets files with either line ending split the same
                ' way; a final line break leaves an empty last element, which the <> "" test
                ' skips.
                Dim arStr As String() = sr.ReadToEnd().Replace(vbCrLf, vbLf).Split(vbLf)

                ' A file with one line and no final line break splits into a single element
                ' (UBound 0) and adds no row; Button7 ends every row it writes with a line break.
                If UBound(arStr) > 0 Then
                    For n = 0 To UBound(arStr)
                        If arStr(n) <> "" Then
                            Dim lines As List(Of String) = ParseCsvLine(arStr(n))
                            '先頭に1列追加
                            itmX = ListView1.Items.Add(lines(0).Replace("""", ""), 1)

                            '2列目以降を登録
                            For iCol As Integer = 1 To 4
                                ' Items.Add creates the row with only column 0, so Count is 1 and
                                ' each later column is inserted at its index; the Else branch only
                                ' runs for a row that already has that column.
                                If Not itmX.SubItems.Count > iCol Then
                                    itmX.SubItems.Insert(iCol, New ListViewItem.ListViewSubItem(Nothing, lines(iCol).Replace("""", "")))
                                Else
                                    itmX.SubItems(iCol).Text = lines(iCol).Replace("""", "")
                                End If
                            Next
                        End If
                    Next
                End If

            End Using

            ListView1.Refresh()

        End If

        Err.Clear()

    End Sub

    ''' <summary>
    ''' Splits one CSV line on commas that fall outside double quotes and trims each field. Each
    ''' quote character toggles the quoted state and is dropped, so a doubled quote inside a field
    ''' disappears. Example: "a.slddrw","C:\x, y", " 12 KB" gives a.slddrw, then C:\x, y, then 12
    ''' KB. An empty line yields one empty field.
    ''' </summary>
    Public Function ParseCsvLine(ByVal line As String) As List(Of String)
        Dim resultList As List(Of String) = New List(Of String)()

        Dim isInQuote As Boolean = False
        Dim curr As String = ""

        For Each c As Char In line
            If c = """"c Then
                isInQuote = Not isInQuote
            ElseIf c = ","c AndAlso Not isInQuote Then
                resultList.Add(curr.Trim())
                curr = ""
            Else
                curr &= c
            End If
        Next

        ' The last field has no comma after it, so it is added here; this also means "a," yields
        ' two fields, "a" and "".
        resultList.Add(curr.Trim())

        Return resultList
    End Function

    ''' <summary>
    ''' Saves columns 0 to 4 of every row as quoted comma-separated fields, replacing any existing
    ''' file; the OK/NG column is not saved. On success the folder is stored so both Button6 and
    ''' Button7 open there next time.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim strPathName As String
        Dim strFileName As String
        Dim n As Integer

        strPathName = INISettings.GetIniString(INISettings.INI_SetList_Section, INISettings.INI_SetList_Path, My.Application.Info.DirectoryPath & "\" & INISettings.INI_FileName)

        If strPathName <> "" Then
            SaveFileDialog1.InitialDirectory = strPathName
        Else
            SaveFileDialog1.InitialDirectory = My.Application.Info.DirectoryPath
        End If

        SaveFileDialog1.Title = "名前を付けて保存"

        SaveFileDialog1.FileName = ""

        SaveFileDialog1.Filter = "図面リスト(*.lmc) |*.lmc"

        'ダイアログを表示する
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then
            If SaveFileDialog1.FileName <> "" Then
                strFileName = SaveFileDialog1.FileName
                '    ''フォルダパスを取得
                n = InStrRev(strFileName, IO.Path.DirectorySeparatorChar)
                '    ' フォルダパス
                strPathName = Microsoft.VisualBasic.Left(strFileName, n - 1)
                '    ''ファイル名を取得
                strFileName = Microsoft.VisualBasic.Right(strFileName, Microsoft.VisualBasic.Len(strFileName) - n)
                '    '拡張子抜きファイル名
                strFileName = Microsoft.VisualBasic.Left(strFileName, Microsoft.VisualBasic.Len(strFileName) - 4)
                ''新規ファイルに書き込み
                Dim sw As IO.StreamWriter
                Try
                    Dim i As Integer
                    ' UTF8Encoding(False) writes no byte-order mark; Button6 reads the file back
                    ' as UTF-8.
                    sw = New IO.StreamWriter(SaveFileDialog1.FileName, False, New System.Text.UTF8Encoding(False))

                    'ファイル名、フォルダ、サイズ、変換種類の順
                    For i = 0 To ListView1.Items.Count - 1
                        ' Quoting each field keeps commas inside folder paths from splitting the
                        ' value when ParseCsvLine reads it back.
                        sw.WriteLine("""" & ListView1.Items(i).Text & """,""" & ListView1.Items(i).SubItems(1).Text &
                                    """,""" & ListView1.Items(i).SubItems(2).Text & """,""" & ListView1.Items(i).SubItems(3).Text &
                                     """,""" & ListView1.Items(i).SubItems(4).Text & """")
                    Next
                    ' The writer is closed before the folder is recorded, so the folder is stored
                    ' only when every row was written; only IOException is caught and reported.
                    sw.Close()
                    ''最後に使用したフォルダを保存
                    INISettings.WriteValueString(INISettings.INI_SetList_Section, INISettings.INI_SetList_Path, strPathName, My.Application.Info.DirectoryPath & "\" & INISettings.INI_FileName)
                Catch ex As IO.IOException
                    MsgBox("ファイルの保存に失敗しました。", MsgBoxStyle.Critical, "連続変換ツール")
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes all selected rows. The index advances only past a kept row, because RemoveAt shifts
    ''' later rows down; with rows 0 and 1 selected, row 0 is removed and the old row 1, now at 0,
    ''' is tested again.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'ファイル名、フォルダ、サイズ、変換種類の順
        Dim i As Integer

        '選択されているものを全て削除
        i = 0
        Do While i <= ListView1.Items.Count - 1
            If (ListView1.Items(i).Selected) Then
                ListView1.Items.RemoveAt(i)
            Else
                i = i + 1
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Adds the files chosen in a multi-select dialog, skipping names that NameIsForSolidWorksFile
    ''' rejects. Each accepted path is split on its last separator into folder and name, and size,
    ''' kind and default format are filled in from the file. The stored start folder becomes the
    ''' folder of the last accepted file.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim strPathName As String
        Dim strFolderPath As String
        Dim n As Integer
        Dim dblFileSize As Double

        Dim strConvertName As String = ""

        ListView1.Sorting = SortOrder.None
        OpenFileDialog1.Filter = "SolidWorksファイル(*.sldprt,*.sldasm,*.slddrw)|*.sldprt;*.sldasm;*.slddrw"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.Title = "ファイルを開く"
        OpenFileDialog1.RestoreDirectory = True

        Dim strDefaultFolder As String = INISettings.GetIniString(INISettings.INI_CvFile_Section, INISettings.INI_CvFile_Path, My.Application.Info.DirectoryPath & "\" & INISettings.INI_FileName)
        If Not strDefaultFolder = "" Then
            OpenFileDialog1.InitialDirectory = strDefaultFolder
        Else
            OpenFileDialog1.InitialDirectory = My.Application.Info.DirectoryPath
        End If
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.CheckFileExists = True
        OpenFileDialog1.CheckPathExists = True

        'ダイアログを表示する
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            ''ファイル名が存在しない場合は終了
            If OpenFileDialog1.FileName <> "" Then
                ' フォルダパス
                strFolderPath = ""
                ' With Multiselect on, FileNames holds every chosen path in full; the loop handles
                ' each one separately.
                For n = 0 To UBound(OpenFileDialog1.FileNames)
                    'ファイルのパス（配列に複数のパスが入る）
                    strPathName = OpenFileDialog1.FileNames(n)
                    If NameIsForSolidWorksFile(System.IO.Path.GetFileName(strPathName)) = True Then
                        'フォルダパスを取得
                        Dim i As Integer
                        i = InStrRev(strPathName, IO.Path.DirectorySeparatorChar)
                        ' フォルダパス
                        strFolderPath = Microsoft.VisualBasic.Left(strPathName, i - 1)
                        'ファイル名
                        strConvertName = Microsoft.VisualBasic.Right(strPathName, Microsoft.VisualBasic.Len(strPathName) - i)

                        Dim itmX As ListViewItem

                        ''先頭に1列追加
                        itmX = ListView1.Items.Add(strConvertName, 1)

                        If Not itmX.SubItems.Count > 1 Then
                            itmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, strFolderPath))
                        Else
                            itmX.SubItems(1).Text = strFolderPath
                        End If

                        '-------------------
                        dblFileSize = FileLen(strPathName) / 1024
                        If Not itmX.SubItems.Count > 2 Then
                            itmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, FormatNumber(dblFileSize, 0, TriState.False, TriState.False, TriState.True) & "　KB"))
                        Else
                            itmX.SubItems(2).Text = FormatNumber(dblFileSize, 0, TriState.False, TriState.False, TriState.True) & "　KB"
                        End If
                        '-------------------
                        Dim strFileKind As String
                        Dim strNewConvertType As String

                        ' ListView1_SelectedIndexChanged compares against the kind strings set
                        ' here. The default format is ChangeTypeIni_3d for parts and assemblies
                        ' and ChangeTypeIni_2d for drawings.
                        If UCase$(System.IO.Path.GetExtension(strPathName)) = ".SLDPRT" Then
                            strFileKind = "部品"
                            strNewConvertType = INISettings.ChangeType(ChangeTypeIni_3d).typeName
                        Else
                            If UCase$(System.IO.Path.GetExtension(strPathName)) = ".SLDASM" Then
                                strFileKind = "アセンブリ"
                                strNewConvertType = INISettings.ChangeType(ChangeTypeIni_3d).typeName
                            Else
                                If UCase$(System.IO.Path.GetExtension(strPathName)) = ".SLDDRW" Then
                                    strFileKind = "図面"
                                    strNewConvertType = INISettings.ChangeType(ChangeTypeIni_2d).typeName
                                End If
                            End If
                        End If

                        '-------------------
                        If Not itmX.SubItems.Count > 3 Then
                            itmX.SubItems.Insert(3, New ListViewItem.ListViewSubItem(Nothing, strFileKind))
                        Else
                            itmX.SubItems(3).Text = strFileKind
                        End If
                        '-------------------
                        If Not itmX.SubItems.Count > 4 Then
                            itmX.SubItems.Insert(4, New ListViewItem.ListViewSubItem(Nothing, strNewConvertType))
                        Else
                            itmX.SubItems(4).Text = strNewConvertType
                        End If

                    End If
                Next n

                ListView1.Refresh()

                ' strFolderPath stays "" when no chosen file passes the name filter, so the stored
                ' start folder is then left unchanged.
                If strFolderPath <> "" Then
                    INISettings.WriteValueString(INISettings.INI_CvFile_Section, INISettings.INI_CvFile_Path, strFolderPath, My.Application.Info.DirectoryPath & "\" & INISettings.INI_FileName)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Accepts only the three SolidWorks extensions in any letter case and rejects names beginning
    ''' with "~$"; for example "A.SldPrt" passes, while "~$A.SLDPRT" and "a.txt" do not.
    ''' </summary>
    Private Function NameIsForSolidWorksFile(name As String) As Boolean
        If UCase$(System.IO.Path.GetExtension(name)) = ".SLDDRW" Then
            NameIsForSolidWorksFile = Microsoft.VisualBasic.Left(name, 2) <> "~$"
        ElseIf UCase$(System.IO.Path.GetExtension(name)) = ".SLDASM" Then
            NameIsForSolidWorksFile = Microsoft.VisualBasic.Left(name, 2) <> "~$"
        ElseIf UCase$(System.IO.Path.GetExtension(name)) = ".SLDPRT" Then
            NameIsForSolidWorksFile = Microsoft.VisualBasic.Left(name, 2) <> "~$"
        Else
            NameIsForSolidWorksFile = False
        End If
    End Function

    '========================================================
    'フォルダを選択してフォルダの中のファイルデータを取得する
    '========================================================
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' Both objects are late-bound to the COM FileSystemObject, so their members are resolved
        ' only at run time.
        Dim fso As Object
        Dim myFolder As Object
        Dim strFolder As String

        ' With On Error Resume Next, an error raised inside sFolderSearch or any of its
        ' recursive calls returns here and ends the whole search. Rows added before the error
        ' stay in the list.
        On Error Resume Next

        strFolder = ""
        ListView1.Sorting = SortOrder.None

        ' The checkbox state is captured once here for the whole recursive scan.
        SFCheck = CheckBox1.Checked

        FolderBrowserDialog1.Description = "対象フォルダを選択"

        'フォルダを選択する部分
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            strFolder = FolderBrowserDialog1.SelectedPath()
        End If

        fso = CreateObject("Scripting.FileSystemObject")

        ' Cancelling the dialog leaves strFolder empty and nothing is scanned.
        If strFolder <> "" Then

            myFolder = fso.GetFolder(strFolder) 'FileSystemObjectを使って選択したフォルダを取得
            If Not myFolder Is Nothing Then
                sFolderSearch(myFolder)
            End If

        End If


    End Sub

    ''' <summary>
    ''' Adds the matching files directly inside myFolder, then, when SFCheck is set, calls itself
    ''' for each subfolder, so a folder's files come before those of its subfolders. The parameter
    ''' is untyped and all its members are late-bound FileSystemObject calls. Columns are filled the
    ''' same way as in Button1_Click, and the list is redrawn after each folder.
    ''' </summary>
    Private Sub sFolderSearch(ByVal myFolder)
        Dim subFolder
        Dim myItem
        Dim dblFileSize As Double

        '上位フォルダのファイルデータを取得
        For Each myItem In myFolder.Files
            If NameIsForSolidWorksFile(myItem.name) = True Then

                ''フルパス
                Dim strPathName As String
                ' The full path is needed only for FileLen; the row itself stores the name and
                ' folder separately.
                strPathName = myFolder.path & "\" & myItem.name

                Dim itmX As ListViewItem

                ''==============================================
                ''先頭に1列追加
                itmX = ListView1.Items.Add(myItem.name, 1)

                ' The branches are in the opposite order to the other adders but give the same
                ' result: a new row has one column, so the Else branch inserts.
                If itmX.SubItems.Count > 1 Then
                    itmX.SubItems(1).Text = myFolder.path

                Else
                    itmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, myFolder.path))
                End If

                '-------------------
                dblFileSize = FileLen(strPathName) / 1024
                If itmX.SubItems.Count > 2 Then
                    itmX.SubItems(2).Text = FormatNumber(dblFileSize, 0, TriState.False, TriState.False, TriState.True) & "　KB"
                Else
                    itmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, FormatNumber(dblFileSize, 0, TriState.False, TriState.False, TriState.True) & "　KB"))
                End If
                '-------------------

                Dim strFileKind As String
                Dim strNewConvertType As String

                If UCase$(System.IO.Path.GetExtension(myItem.name)) = ".SLDPRT" Then
                    strFileKind = "部品"
                    strNewConvertType = INISettings.ChangeType(ChangeTypeIni_3d).typeName
                Else
                    If UCase$(System.IO.Path.GetExtension(myItem.name)) = ".SLDASM" Then
                        strFileKind = "アセンブリ"
                        strNewConvertType = INISettings.ChangeType(ChangeTypeIni_3d).typeName
                    Else
                        If UCase$(System.IO.Path.GetExtension(myItem.name)) = ".SLDDRW" Then
                            strFileKind = "図面"
                            strNewConvertType = INISettings.ChangeType(ChangeTypeIni_2d).typeName
                        End If
                    End If
                End If

                '-------------------
                If Not itmX.SubItems.Count > 3 Then
                    itmX.SubItems.Insert(3, New ListViewItem.ListViewSubItem(Nothing, strFileKind))
                Else
                    itmX.SubItems(3).Text = strFileKind
                End If

                '-------------------
                '変換種別
                If Not itmX.SubItems.Count > 4 Then
                    itmX.SubItems.Insert(4, New ListViewItem.ListViewSubItem(Nothing, strNewConvertType))
                Else
                    itmX.SubItems(4).Text = strNewConvertType
                End If

            End If
        Next

        ListView1.Refresh()

        If SFCheck Then
            If myFolder.SubFolders.Count > 0 Then
                For Each subFolder In myFolder.SubFolders
                    sFolderSearch(subFolder)
                Next
            End If
        End If

        ' Drops the late-bound COM references held by this call before it returns.
        myItem = Nothing
        subFolder = Nothing

    End Sub

    '##################################################
    '   From Ctrl_Manager 190301
    '   ListViewへのドロップを許可
    '##################################################
    Private Sub ListView1_DragEnter(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) _
        Handles ListView1.DragEnter

        ' Copy is offered only for data that carries file paths; setting None blocks the drop, so
        ' DragDrop never sees other data.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    '##################################################
    '   From Ctrl_Manager 190301
    '   ドロップされたとき
    '##################################################
    Private Sub ListView1_DragDrop(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) _
        Handles ListView1.DragDrop

        ' Adds each dropped path the same way as Button1_Click does. Dropped folders fail the
        ' extension test and are ignored, and unlike the dialog this handler stores no start
        ' folder.
        Dim strPathName As String
        Dim strFolderPath As String
        Dim n As Integer
        Dim dblFileSize As Double
        Dim s As String()

        Dim strConvertName As String = ""

        'ドロップされたすべてのファイル名を取得
        s = CType(e.Data.GetData(DataFormats.FileDrop, False), String())

        'ListViewに追加する
        For n = 0 To s.Length - 1
            ''フルパス
            strPathName = s(n)
            If NameIsForSolidWorksFile(System.IO.Path.GetFileName(strPathName)) = True Then
                'フォルダパスを取得
                Dim i As Integer
                i = InStrRev(strPathName, IO.Path.DirectorySeparatorChar)
                ' フォルダパス
                strFolderPath = Microsoft.VisualBasic.Left(strPathName, i - 1)

                ''ファイル名
                strConvertName = Microsoft.VisualBasic.Right(strPathName, Microsoft.VisualBasic.Len(strPathName) - i)

                Dim itmX As ListViewItem

                '先頭に1列追加
                itmX = ListView1.Items.Add(strConvertName, 1)

                If Not itmX.SubItems.Count > 1 Then
                    itmX.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, strFolderPath))
                Else
                    itmX.SubItems(1).Text = strFolderPath
                End If

                '-------------------
                dblFileSize = FileLen(strPathName) / 1024
                If Not itmX.SubItems.Count > 2 Then
                    itmX.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, FormatNumber(dblFileSize, 0, TriState.False, TriState.False, TriState.True) & "　KB"))
                Else
                    itmX.SubItems(2).Text = FormatNumber(dblFileSize, 0, TriState.False, TriState.False, TriState.True) & "　KB"
                End If
                '-------------------
                Dim strFileKind As String
                Dim strNewConvertType As String

                If UCase$(System.IO.Path.GetExtension(strPathName)) = ".SLDPRT" Then
                    strFileKind = "部品"
                    strNewConvertType = INISettings.ChangeType(ChangeTypeIni_3d).typeName
                Else
                    If UCase$(System.IO.Path.GetExtension(strPathName)) = ".SLDASM" Then
                        strFileKind = "アセンブリ"
                        strNewConvertType = INISettings.ChangeType(ChangeTypeIni_3d).typeName
                    Else
                        If UCase$(System.IO.Path.GetExtension(strPathName)) = ".SLDDRW" Then
                            strFileKind = "図面"
                            strNewConvertType = INISettings.ChangeType(ChangeTypeIni_2d).typeName
                        End If
                    End If
                End If

                '-------------------
                If Not itmX.SubItems.Count > 3 Then
                    itmX.SubItems.Insert(3, New ListViewItem.ListViewSubItem(Nothing, strFileKind))
                Else
                    itmX.SubItems(3).Text = strFileKind
                End If
                '-------------------
                If Not itmX.SubItems.Count > 4 Then
                    itmX.SubItems.Insert(4, New ListViewItem.ListViewSubItem(Nothing, strNewConvertType))
                Else
                    itmX.SubItems(4).Text = strNewConvertType
                End If

            End If
        Next n

        ListView1.Refresh()

    End Sub

    ''' <summary>
    ''' Forwards a command number to the SolidWorks session held in Ckit.swApplication; no list
    ''' state is read or changed.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ''オプションダイアログを表示
        Ckit.swApplication.RunCommand(342, "")
    End Sub

    ''' <summary>
    ''' Runs the batch in a fixed order: list not empty, output folder chosen, log file writable, no
    ''' listed file open in SolidWorks, overwrite accepted, old results cleared. Each row is then
    ''' converted and its result written to column 5. A return of 3 from ChangeFileFormat abandons
    ''' the run at Graceful_exit without the summary prompt.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        '変換処理
        Dim strFol As String


        ' From here on a failing statement is skipped rather than ending the method, which the log
        ' probe and the result-clearing loop both depend on.
        On Error Resume Next

        'ファイルが無ければ処理を終了
        If (ListView1.Items.Count = 0) Then
            MsgBox("ファイルを選択して下さい。", MsgBoxStyle.Critical, "連続変換ツール")
            Exit Sub
        End If

        'フォルダを選択する部分
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then

            '選択したフォルダのパスを取得 
            strFol = FolderBrowserDialog1.SelectedPath
        End If


        'フォルダが選択されなければ（キャンセルした）処理を終了
        If strFol = "" Then
            Exit Sub
        End If

        'ログファイルに書き込み
        Dim sw As IO.StreamWriter
        ' Opening with append False truncates the log. If the file is locked, the constructor
        ' fails, sw stays Nothing, and the next test reports it.
        sw = New IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & INISettings.LogFileN, False, New System.Text.UTF8Encoding(False))

        If sw Is Nothing Then
            MsgBox("ログファイルが開かれているため実行できません。", MsgBoxStyle.Critical, "連続変換ツール")
            Exit Sub
        End If
        ' The writer only tests that the log can be opened; logging itself goes through FileOpen
        ' below.
        sw.Close()

        If fncCheckOpenFile() = False Then Exit Sub

        Dim strConvertFileName As String

        Dim i As Integer
        Dim nRet As Integer

        Dim StrSldName As String        'SLD名
        Dim StrSldPath As String        '図面のパス名
        Dim StrFilefull As String       '図面の完全パス名
        Dim ErrMsgBack As String        'エラーメッセージ(戻り)

        Dim NGCheck As Boolean
        Dim StartTime As Date

        ''LCチェック
        Dim TmpSldName As String

        TmpSldName = ""
        ' Resetting here keeps a Yes from an earlier run from skipping this run's check.
        OverWrite = False

        'フォルダ内、ファイルの存在を確認
        For i = 0 To ListView1.Items.Count - 1

            ' A row without a folder is not converted (message 20), so it has no output to check.
            If Trim(ListView1.Items(i).SubItems(1).Text) = "" Then Continue For
            TmpSldName = ListView1.Items(i).Text        '図面名

            ' The output extension comes from the row's format name, and FileCheck looks for the
            ' source base name plus that extension in strFol.
            strConvertFileName = GetExtensionByFileType(ListView1.Items(i).SubItems(4).Text, TmpSldName)

            If FileCheck(TmpSldName, strConvertFileName, strFol) = False Then
                Exit Sub
            End If
            ' Rows are checked until the first same-name output, whose Yes covers the rest.
            If OverWrite Then Exit For
        Next
        ''前回の変換結果をクリア
        For i = 0 To ListView1.Items.Count - 1
            ' A row never converted has no column 5, so indexing it raises; On Error Resume Next
            ' passes over that row, and the result step below inserts the column instead.
            ListView1.Items(i).SubItems(5).Text = ""
        Next

        nRet = 0
        NGCheck = False

        ' T_Msg is hidden again on both the normal path and the Graceful_exit path.
        T_Msg.Visible = True

        StartTime = Now

        ' FreeFile returns an unused file number, kept in the shared ConvertFile.FileNo so every
        ' PrintLine in this method writes to the same log.
        ConvertFile.FileNo = FreeFile()
        ''ログをオープン
        FileOpen(ConvertFile.FileNo, My.Application.Info.DirectoryPath & "\" & INISettings.LogFileN, OpenMode.Output)

        ''ログ書込み 開始時間
        PrintLine(ConvertFile.FileNo, StartTime & "　" & "変換開始")


        For i = 0 To ListView1.Items.Count - 1

            '図面名を取得
            StrSldName = ListView1.Items(i).Text        '図面名
            StrSldPath = ListView1.Items(i).SubItems(1).Text    'パス

            strConvertFileName = GetExtensionByFileType(ListView1.Items(i).SubItems(4).Text, StrSldName)

            'パス名が無い場合はエラーとする（ドラッグ＆ドロップで順番が後で取り込まれた時用184111）
            If Trim(StrSldPath) = "" Then

                'DrwNameにはドットが無ければつける
                If Len(StrSldName) > 7 Then
                    If UCase(Microsoft.VisualBasic.Right(StrSldName, 7)) <> ".SLDDRW" Then
                        StrSldName = StrSldName & ".slddrw"
                    End If
                Else
                    StrSldName = StrSldName & ".slddrw"
                End If

                ErrMsgBack = "! " & StrSldName & "　;" & ErrMsg.ErrCall(20, False)
                If ErrMsgBack <> "" Then
                    PrintLine(ConvertFile.FileNo, "! " & ErrMsgBack)
                Else
                    PrintLine(ConvertFile.FileNo, "! " & StrSldName & "　" & ";変換エラー")
                End If

                nRet = 0
            Else
                'パスに"\"が付いてなければ付加
                If Microsoft.VisualBasic.Right(StrSldPath, 1) <> "\" Then
                    StrFilefull = StrSldPath & "\" & StrSldName
                Else
                    StrFilefull = StrSldPath & StrSldName
                End If
                ' A call that raises an error leaves nRet at 0, so its row is NG and not the last row's result.
                nRet = 0
                nRet = ConvertFile.ChangeFileFormat(StrFilefull, strFol & "\", StrSldName, strConvertFileName)
            End If


            ' 変換成功='1'、失敗='0'、途中終了='3'
            If nRet = 1 Then
                ' Rows added by the dialogs, the scan or a loaded list have only five columns, so
                ' the first result for a row inserts column 5 and later runs overwrite it.
                If ListView1.Items(i).SubItems.Count > 5 Then
                    ListView1.Items(i).SubItems(5).Text = "OK"
                Else
                    ListView1.Items(i).SubItems.Insert(5, New ListViewItem.ListViewSubItem(Nothing, "OK"))
                End If
            ElseIf nRet = 0 Then
                ' Any single NG row switches the closing message to the failure text; return
                ' values other than 0, 1 and 3 leave the row and the flag unchanged.
                NGCheck = True
                If ListView1.Items(i).SubItems.Count > 5 Then
                    ListView1.Items(i).SubItems(5).Text = "NG"
                Else
                    ListView1.Items(i).SubItems.Insert(5, New ListViewItem.ListViewSubItem(Nothing, "NG"))
                End If

            ElseIf nRet = 3 Then
                ' Jumps past the end-of-run log line and the summary prompt; the log is still
                ' closed at Graceful_exit.
                GoTo Graceful_exit
            End If

        Next

        PrintLine(ConvertFile.FileNo, Now & "　" & "変換終了")
        ''ログをクローズ
        FileClose(ConvertFile.FileNo)

        Dim result As Object
        ' The message differs only in its first line; either way the user can choose to open the
        ' log.
        If (NGCheck) Then
            result = MsgBox("変換に失敗したファイルがあります" & vbCr & "変換ログを表示しますか？", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "連続変換ツール")
        Else
            result = MsgBox("変換正常終了" & vbCr & "変換ログを表示しますか？", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "連続変換ツール")
        End If
        If (result = MsgBoxResult.Yes) Then
            ' Opens the log with the program Windows associates with its file type.
            INISettings.ShellExecute(0, "open", My.Application.Info.DirectoryPath & "\" & INISettings.LogFileN,
                                 "", "", 5)
        End If
        T_Msg.Visible = False

        Exit Sub

Graceful_exit:
        ' Puts the cursor back to the default and closes every file opened with FileOpen, since
        ' FileClose with no argument closes them all.
        Cursor.Current = Cursors.Default

        Select Case Err.Number
            Case -2147417848
            Case 462
            Case -2147023170
            Case Else
        End Select

        FileClose()

        T_Msg.Visible = False

    End Sub

    ''' <summary>
    ''' Fills ComboBox1 with the 2D or 3D format names to match the kinds of the selected rows,
    ''' using the kind strings the row adders write into column 3. A mix of drawings and 3D files
    ''' empties the box so no single format applies to both. With nothing selected, or only rows of
    ''' unknown kind, the box is left unchanged.
    ''' </summary>
    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        Dim TwoDcheck, ThDcheck As Boolean
        TwoDcheck = False
        ThDcheck = False

        If ListView1.SelectedItems.Count > 0 Then
            For Each SelectItem As ListViewItem In ListView1.SelectedItems
                If SelectItem.SubItems(3).Text = "図面" Then
                    TwoDcheck = True
                ElseIf SelectItem.SubItems(3).Text = "部品" Or SelectItem.SubItems(3).Text = "アセンブリ" Then
                    ThDcheck = True
                End If
            Next

            If TwoDcheck = True And ThDcheck = True Then
                ComboBox1.Items.Clear()
            ElseIf TwoDcheck = True And ThDcheck = False Then
                ComboBox1.Items.Clear()
                ComboBox1.Items.AddRange(INISettings.ComboBoxItem_2D)
            ElseIf TwoDcheck = False And ThDcheck = True Then
                ComboBox1.Items.Clear()
                ComboBox1.Items.AddRange(INISettings.ComboBoxItem_3D)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes the chosen format name into column 4 of every selected row; GetExtensionByFileType
    ''' later has to recognise this exact text, or the row gets an empty output extension.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        For Each listViewItemTmp As ListViewItem In ListView1.SelectedItems
            listViewItemTmp.SubItems(4).Text = ComboBox1.Text
        Next

    End Sub

    '変換対象のファイルがSOLIDWORKSで開かれていないか確認する
    Public Function fncCheckOpenFile() As Boolean
        ' Returns False and lists the clashes when any listed file, matched by name and folder, is
        ' open in SolidWorks, and True otherwise. Only open documents with one of the three
        ' SolidWorks extensions are compared. A document counts once even if several rows match
        ' it.
        Dim nCount As Integer = ListView1.Items.Count
        ' VB array bounds are inclusive, so these arrays have nCount + 1 slots and only 0 to
        ' nCount - 1 are filled.
        Dim strListName(nCount) As String
        Dim strListPath(nCount) As String
        Dim strDocPath As String = ""
        Dim strDocName As String = ""
        Dim strDocFolder As String = ""
        Dim strMsg As String = ""
        Dim strOpenNames() As String = Nothing
        Dim vDocs As Object = Nothing
        Dim swApp As SldWorks = Nothing
        Dim swDocs() As ModelDoc2 = Nothing
        Dim nOpen As Integer = 0
        Dim nFlag As Integer = 0

        swApp = Ckit.swApplication
        Dim i, j As Integer
        ' With no documents open, nFlag stays 0 and the function returns True without reading the
        ' list.
        If swApp.GetDocumentCount() <> 0 Then
            vDocs = swApp.GetDocuments()
            ReDim swDocs(UBound(vDocs))
            For i = 0 To UBound(vDocs)
                ' Copies the untyped array from GetDocuments into a ModelDoc2 array so GetPathName
                ' can be called on each element.
                swDocs(i) = vDocs(i)
            Next
            i = 0
            For i = 0 To nCount - 1
                strListName(i) = ListView1.Items(i).SubItems(0).Text
                strListPath(i) = ListView1.Items(i).SubItems(1).Text
            Next
            i = 0
            For i = 0 To UBound(swDocs)
                strDocPath = swDocs(i).GetPathName()
                If ".SLDDRW" = System.IO.Path.GetExtension(strDocPath).ToUpper() Or ".SLDPRT" = System.IO.Path.GetExtension(strDocPath).ToUpper() Or ".SLDASM" = System.IO.Path.GetExtension(strDocPath).ToUpper() Then
                    strDocName = System.IO.Path.GetFileName(strDocPath)
                    strDocFolder = System.IO.Path.GetDirectoryName(strDocPath)
                    For j = 0 To nCount - 1
                        ' Neither side has a trailing backslash, so equal folders compare
                        ' equal. GetDirectoryName drops it, and the folder column is cut with
                        ' Left(path, i - 1) before the last separator. The comparison ignores case.
                        If strListName(j).ToUpper() = strDocName.ToUpper() And strListPath(j).ToUpper() = strDocFolder.ToUpper() Then
                            ReDim Preserve strOpenNames(nOpen)
                            strOpenNames(nOpen) = strDocName
                            nOpen = nOpen + 1
                            nFlag = 1
                            Exit For
                        End If
                    Next
                End If
            Next
        End If
        i = 0
        j = 0
        ' The message lists at most ten names: with twelve matches, names 0 to 9 are shown and a
        ' colon line marks the rest.
        If nFlag = 1 Then
            For i = 0 To UBound(strOpenNames)
                If i = 0 Then
                    strMsg = strOpenNames(i)
                Else
                    If i = 10 Then
                        strMsg &= vbCrLf & "               :"
                        Exit For
                    End If
                    strMsg = strMsg & vbCrLf & strOpenNames(i)
                End If
            Next
            MsgBox("変換対象のファイルが開かれています。" & vbCrLf & "閉じてから実行してください" & vbCrLf & "  <ファイル名>" & vbCrLf & strMsg, MsgBoxStyle.Exclamation, "連続変換ツール")
            fncCheckOpenFile = False
        Else
            fncCheckOpenFile = True
        End If
    End Function

    '変換先に同名ファイルが存在するか確認する
    Public Function FileCheck(ByVal fileName As String, ByVal ChkStyle As String, ByVal strFolderPath As String) As Boolean
        ' Returns True when no output of that name exists or the user agrees to overwrite every
        ' output; a No shows a cancel notice and returns False so Button5 stops. The base name
        ' runs up to the last dot, so "a.slddrw" checked for ".pdf" looks for "a.pdf" in the
        ' output folder.
        Dim strFolder As String = strFolderPath
        If Microsoft.VisualBasic.Right(strFolder, 1) = "\" Then
            Microsoft.VisualBasic.Left(strFolder, Len(strFolder) - 1)
        Else
            strFolder = strFolder & "\"
        End If
        Dim strBaseName As String
        Dim nPos As Integer = InStrRev(fileName, ".")
        strBaseName = Microsoft.VisualBasic.Left(fileName, nPos - 1)
        ' Dir returns "" when nothing matches; when ChkStyle is "" for an unknown format, the bare
        ' base name is looked for.
        If Dir(strFolder & strBaseName & ChkStyle, FileAttribute.Normal) <> "" Then
            Dim result As DialogResult = MessageBox.Show("変換先に同名ファイルが存在します。全て上書きしますか？", "連続変換ツール", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
            If result = DialogResult.Yes Then
                OverWrite = True
                Return True
            End If
            If result = DialogResult.No Then
                MessageBox.Show("変換を中止しました。", "連続変換ツール", MessageBoxButtons.OK)
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' SetChangeType runs before any row can be added, because every adder reads
    ''' INISettings.ChangeType for the default format name.
    ''' </summary>
    Private Sub MultiConvertForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        INISettings.SetChangeType()
        If INISettings.GetIniString(INISettings.INI_Setting_Section, INISettings.INI_Setting_Folder, _
                          My.Application.Info.DirectoryPath & "\" & INISettings.INI_FileName) = "1" Then
            CheckBox1.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Maps the format name in column 4 to the output extension, matching the whole string exactly,
    ''' including its 2D or 3D prefix. For the 3D eDrawings format the source extension decides: a
    ''' part gives ".eprt", an assembly ".easm", and a drawing "". Any unknown name also gives "".
    ''' </summary>
    Private Function GetExtensionByFileType(ByVal fileType As String,
                                     ByVal fileName As String) As String
        Select Case fileType
            Case "[2D] DXF"
                Return ".dxf"
            Case "[2D] DWG"
                Return ".dwg"
            Case "[2D] TIFF"
                Return ".tif"
            Case "[2D] PDF"
                Return ".pdf"
            Case "[2D] eDrawings(2D)"
                Return ".edrw"
            Case "[3D] IGES"
                Return ".igs"
            Case "[3D] eDrawings(3D)"
                If UCase$(Microsoft.VisualBasic.Right(fileName, 7)) = ".SLDPRT" Then
                    Return ".eprt"
                ElseIf UCase$(Microsoft.VisualBasic.Right(fileName, 7)) = ".SLDASM" Then
                    Return ".easm"
                Else
                    Return ""
                End If
            Case "[3D] Parasolid"
                Return ".x_t"
            Case "[3D] STEP"
                Return ".step"
            Case Else
                Return ""
        End Select
    End Function
End Class
