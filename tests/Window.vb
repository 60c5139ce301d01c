''' <summary>
''' Opens MultiConvertForm as Ckit.Main opens it once the licence check has passed, and answers
''' the dialogs that a step shows.
''' </summary>
Module Window
    Public ReadOnly ProgramFolder As String = DraneNor.My.MyProject.Application.Info.DirectoryPath
    Public ReadOnly IniFile As String = Path.Combine(ProgramFolder, "SetDefault.ini")
    Public ReadOnly LogFile As String = Path.Combine(ProgramFolder, "DraneNor.txt")

    ''' <summary>What the message boxes that were answered said, in order.</summary>
    Public ReadOnly Messages As New List(Of String)

    Private answering As Timer

    ''' <summary>Connects to SOLIDWORKS as Ckit.Main does, then shows the window.</summary>
    Public Function Open() As DraneNor.MultiConvertForm
        DraneNor.Ckit.swApplication = CreateObject("SldWorks.Application")
        Dim form As New DraneNor.MultiConvertForm
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Clicks the window's button, answering the dialogs it shows.</summary>
    Public Sub Click(ByVal form As Form, ByVal button As String, ByVal ParamArray answers() As Action(Of Form))
        Answer(answers)
        CType(form.Controls(button), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Answers the dialogs that the next step shows, one answer each, in order. Message boxes'
    ''' texts are kept in Messages.
    ''' </summary>
    Public Sub Answer(ByVal ParamArray answers() As Action(Of Form))
        Dim waiting As New Queue(Of Action(Of Form))(answers)
        Dim answered As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        answering = timer
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                    Dim kind As String = dialog.GetType().Name
                    If dialog.Visible AndAlso (kind = "DialogForm" OrElse kind = "MessageBoxForm") AndAlso answered.Add(dialog) Then
                        If kind = "MessageBoxForm" Then Messages.Add(MessageText(dialog))
                        Dim reply As Action(Of Form) = waiting.Dequeue()
                        If waiting.Count = 0 Then timer.Stop()
                        reply(dialog)
                        Exit For
                    End If
                Next
            End Sub
        If waiting.Count > 0 Then timer.Start()
    End Sub

    ''' <summary>The text of Mono's message box, which it draws itself.</summary>
    Private Function MessageText(ByVal box As Form) As String
        Return box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
    End Function

    ''' <summary>Types these paths into a file dialog's name box and presses Open or Save.</summary>
    Public Function ChooseFile(ByVal ParamArray paths() As String) As Action(Of Form)
        Return Sub(dialog)
                   Dim nameBox As ComboBox = AllControls(dialog).OfType(Of ComboBox).First(Function(c) c.Focused)
                   nameBox.Text = If(paths.Length = 1, paths(0), String.Join(" ", paths.Select(Function(p) """" & p & """")))
                   Dim button As Button = If(FindButton(dialog, "Open"), FindButton(dialog, "Save"))
                   button.PerformClick()
               End Sub
    End Function

    Private Function AllControls(ByVal control As Control) As IEnumerable(Of Control)
        Return control.Controls.Cast(Of Control).SelectMany(Function(c) AllControls(c).Concat({c}))
    End Function

    ''' <summary>Closes every window that a test left open, and answers no more dialogs.</summary>
    Public Sub CloseAll()
        If answering IsNot Nothing Then answering.Dispose()
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            form.Dispose()
        Next
    End Sub

    ''' <summary>Presses the dialog's button with this text.</summary>
    Public Function Press(ByVal text As String) As Action(Of Form)
        Return Sub(dialog) FindButton(dialog, text).PerformClick()
    End Function

    Private Function FindButton(ByVal control As Control, ByVal text As String) As Button
        For Each child As Control In control.Controls
            If TypeOf child Is Button AndAlso child.Text = text Then Return child
            Dim found As Button = FindButton(child, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Public Sub AddRow(ByVal form As DraneNor.MultiConvertForm, ByVal ParamArray columns() As String)
        form.ListView1.Items.Add(New ListViewItem(columns))
    End Sub

    ''' <summary>Each row's columns, joined with "|".</summary>
    Public Function RowTexts(ByVal form As DraneNor.MultiConvertForm) As String()
        Return form.ListView1.Items.Cast(Of ListViewItem).
            Select(Function(row) String.Join("|", row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(c) c.Text))).ToArray()
    End Function
End Module

''' <summary>
''' Each test starts without SetDefault.ini or DraneNor.txt, and closes the windows it opened.
''' </summary>
Public MustInherit Class WindowTest
    Implements IDisposable

    Protected Sub New()
        Messages.Clear()
        File.Delete(IniFile)
        File.Delete(LogFile)
    End Sub

    ''' <summary>An empty folder of this name in the temporary folder.</summary>
    Protected Shared Function EmptyFolder(ByVal name As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), name)
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub
End Class
