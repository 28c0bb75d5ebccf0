Imports System.Reflection

''' <summary>
''' Each Run below goes through Ui.Run, so the forms live on one message-loop thread and a timer
''' answers any dialog they open.
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub StartOpensTheMainWindowThroughMyApplication()
        Run(Sub()
                Dim app = A_TOC.My.MyProject.Application
                ' OnCreateMainForm is not public, so it is called through reflection on the
                ' application object. It runs before MainForm is read, so the property holds the
                ' default instance that Main() returns.
                GetType(A_TOC.My.MyApplication).GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
                Dim form = GetType(A_TOC.My.MyApplication).GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app)
                Assert.Same(Main(), form)
                Main().Show()
                Assert.True(Main().Visible)
                Assert.Equal("A_TOC", Main().Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub BrowseButtonsPickTheFilesAndACancelledPickWarns()
        Dim file = Station()
        ' The one answer given is the station path, which the timer types into the file dialog's
        ' name box and accepts. The next Run checks that the three browse buttons filled TextBox1,
        ' TextBox4 and TextBox5.
        Run(Sub() Main().Button1.PerformClick(), file)
        Run(Sub() Main().Button7.PerformClick(), file)
        Run(Sub() Main().Button8.PerformClick(), file)
        Run(Sub()
                Assert.Equal(file, Main().TextBox1.Text)
                Assert.Equal(file, Main().TextBox4.Text)
                Assert.Equal(file, Main().TextBox5.Text)
            End Sub)
        ' Cancel answers the file dialog. The warning after it gets OK once the queue is empty, so
        ' both texts are recorded in the order shown.
        Dim said = Run(Sub() Main().Button7.PerformClick(), DialogResult.Cancel)
        Assert.Equal({"Please Select E_CT File", "'E_CT' File Not Selected"}, said)
        ' Only the last text is checked here: the warning that follows a cancelled input pick.
        Assert.Equal("'Input' File Not Selected", Run(Sub() Main().Button1.PerformClick(), DialogResult.Cancel).Last())
    End Sub

    <Fact>
    Public Sub AboutShowsNameVersionAndDescription()
        Run(Sub()
                Main().AboutToolStripMenuItem.PerformClick()
                Dim about = A_TOC.My.MyProject.Forms.AboutBox1
                Assert.True(about.Visible)
                Assert.Equal("ATOC", about.LabelProductName.Text)
                Assert.StartsWith("Version 1.0", about.LabelVersion.Text)
                Assert.Contains("table of control", about.TextBoxDescription.Text)
                ' OK closes the about box so no window of it is left open for later tests.
                about.OKButton.PerformClick()
            End Sub)
    End Sub

    <Fact>
    Public Sub ViewHelpShowsHowToUseTheProgram()
        Run(Sub()
                Main().ViewHelpToolStripMenuItem.PerformClick()
                Dim help = A_TOC.My.MyProject.Forms.Help
                Assert.True(help.Visible)
                Assert.Contains("VALIDATE INPUT", help.TextBox1.Text)
                help.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub CloseClosesTheMainWindow()
        Run(Sub()
                Dim form = Main()
                form.Show()
                form.CloseToolStripMenuItem.PerformClick()
                ' The menu item closes the shown main window, and a closed shown form is disposed,
                ' which makes IsDisposed the check.
                Assert.True(form.IsDisposed)
            End Sub)
    End Sub
End Class
