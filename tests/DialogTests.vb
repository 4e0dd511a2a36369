Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class DialogTests

    ' Shows a dialog and answers it from a timer, the way a person would, once its form is open.
    Private Shared Function Answer(Of T)(Show As Func(Of T), Reply As Action(Of Form)) As T
        ' A Windows Forms timer ticks through the message loop, which the modal dialog keeps
        ' running while Show blocks.
        Dim Clock As New Timer With {.Interval = 200}
        AddHandler Clock.Tick, Sub()
                                   ' Ticks that come before the dialog's form opens do nothing, so
                                   ' the timer just waits for it.
                                   If Application.OpenForms.Count = 0 Then Return
                                   ' Stopping the timer first means the reply is sent only once.
                                   Clock.Stop()
                                   ' The newest open form is taken to be the dialog.
                                   Reply(Application.OpenForms(Application.OpenForms.Count - 1))
                               End Sub
        Clock.Start()
        Try
            Return Show()
        Finally
            ' Finally disposes the timer even when Show throws.
            Clock.Dispose()
        End Try
    End Function

    Private Shared Sub Press(Dialog As Form, Button As String)
        Dialog.Controls.OfType(Of Button)().First(Function(B) B.Text = Button).PerformClick()
    End Sub

    Private Shared Sub TypeFileName(Dialog As Form, Text As String, Button As String)
        ' The file name box is the first ComboBox with the DropDown style; its text is set before
        ' the button is pressed.
        Dialog.Controls.OfType(Of ComboBox)().First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown).Text = Text
        Press(Dialog, Button)
    End Sub

    <Fact>
    Public Sub OpenDialogGivesTheChosenFileOrNothingOnCancel()
        ' GetTempFileName creates the file, so the Open dialog is given a name that exists.
        Dim Chosen As String = Path.GetTempFileName()
        Assert.Equal(Chosen, Answer(Function() Dialogs.OpenDialog("Pick"), Sub(Dialog) TypeFileName(Dialog, Chosen, "Open")))
        ' Closing the form without pressing a button counts as cancelling, and OpenDialog then
        ' returns Nothing.
        Assert.Null(Answer(Function() Dialogs.OpenDialog(), Sub(Dialog) Dialog.Close()))
    End Sub

    <Fact>
    Public Sub OpenMultiDialogGivesEveryChosenFile()
        Dim First As String = Path.GetTempFileName(), Second As String = Path.GetTempFileName()
        ' Both names are typed in quotes, separated by a space, and both lists are sorted before
        ' comparing, so their order does not matter.
        Dim Chosen As String() = Answer(Function() Dialogs.OpenMultiDialog(), Sub(Dialog) TypeFileName(Dialog, """" & First & """ """ & Second & """", "Open"))
        Assert.Equal(New String() {First, Second}.OrderBy(Function(S) S), Chosen.OrderBy(Function(S) S))
    End Sub

    <Fact>
    Public Sub SaveDialogAddsTheExtension()
        Dim Chosen As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        ' The typed name has no extension, so the expected result is that name with ".txt" added.
        Assert.Equal(Chosen & ".txt", Answer(Function() Dialogs.SaveDialog(AutoAddExtention:="txt"), Sub(Dialog) TypeFileName(Dialog, Chosen, "Save")))
    End Sub

    <Fact>
    Public Sub BrowseDialogGivesTheChosenFolder()
        Dim Chosen As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Guid.NewGuid().ToString("N"))
        ' The folder is made under Personal, the dialog's root, so it shows as a child of the
        ' tree's first node.
        Directory.CreateDirectory(Chosen)
        Try
            Assert.Equal(Chosen, Answer(Function() Dialogs.BrowseDialog(RootFolder:=Environment.SpecialFolder.Personal),
                                        Sub(Dialog)
                                            Dim Tree As TreeView = Dialog.Controls.OfType(Of TreeView)().First()
                                            Tree.SelectedNode = Tree.Nodes(0).Nodes.Cast(Of TreeNode)().First(Function(N) N.Text = Path.GetFileName(Chosen))
                                            Press(Dialog, "OK")
                                        End Sub))
        Finally
            ' Finally removes the folder whether or not the assert passes.
            Directory.Delete(Chosen)
        End Try
    End Sub

End Class
