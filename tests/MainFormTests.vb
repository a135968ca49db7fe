' Drives MainForm as the program builds it, against the morphprg stand-in of stubs/, whose modules
' come from MORPHPRG_MODULES.
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>
    ''' Three Name=serial entries separated by semicolons, two of them sharing the name MorphIC,
    ''' which the form lists as Name(serial).
    ''' </summary>
    Private Const Modules As String = "MorphIC=FT000001;MorphIC=FT000002;Loader=FT000003"
    ''' <summary>
    ''' Every form a test starts is kept here so that Dispose can close it.
    ''' </summary>
    Private ReadOnly Forms As New List(Of MainForm)
    Private ReadOnly Design As String = Path.GetTempFileName()

    Public Sub New()
        ' The program is given a non-empty file to read, and the variable is set for each new test
        ' instance because it is process-wide.
        File.WriteAllBytes(Design, New Byte() {1, 2, 3})
        Environment.SetEnvironmentVariable("MORPHPRG_MODULES", Modules)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Tests leave the variable changed, so the full list is put back before the forms are
        ' closed.
        Environment.SetEnvironmentVariable("MORPHPRG_MODULES", Modules)
        For Each Form As MainForm In Forms
            Form.Close()
        Next
        File.Delete(Design)
    End Sub

    Private Function Started() As MainForm
        Dim Form As New MainForm()
        Form.Show()
        Forms.Add(Form)
        Return Form
    End Function

    ' Runs Action while a timer answers the first other window that it opens: with Answer, or by
    ' closing it. Returns the text of that window when it is a message box, else Nothing.
    Private Function Shown(ByVal Action As Action, Optional ByVal Answer As Action(Of Form) = Nothing) As String
        Dim Message As String = Nothing
        ' A Windows Forms timer ticks on the UI thread, so it can only fire while a modal window
        ' opened by Action runs its message loop.
        Dim Timer As New Timer With {.Interval = 50}
        AddHandler Timer.Tick,
            Sub()
                ' Each tick looks for any open window other than a MainForm and does nothing until
                ' one exists.
                Dim Other As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(Open) Not TypeOf Open Is MainForm)
                If Other Is Nothing Then Return
                ' Stopping first means only the first such window is read and answered.
                Timer.Stop()
                Dim Text As FieldInfo = Other.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                ' A window without the private msgbox_text field gives "" rather than Nothing, and
                ' trailing NUL characters are cut from the text.
                Message = If(Text Is Nothing, "", CStr(Text.GetValue(Other)).TrimEnd(ControlChars.NullChar))
                If Answer Is Nothing Then Other.Close() Else Answer(Other)
            End Sub
        Timer.Start()
        Action()
        Timer.Dispose()
        ' If no window opened during Action, Message is still Nothing, which is what Assert.Null
        ' checks for.
        Return Message
    End Function

    Private Function Selected(ByVal Form As MainForm, ByVal Index As Integer) As String
        Return Shown(Sub() Form.DeviceNamesComboBox.SelectedIndex = Index)
    End Function

    <Fact>
    Public Sub StartListsEachModuleOnceWithButtonsDisabled()
        Dim Form As MainForm = Started()
        Assert.Equal("Morph-IC Configuration Data Loader V1.0", Form.Text)
        ' Both MorphIC entries stay separate because their serials differ.
        Assert.Equal({"MorphIC(FT000001)", "MorphIC(FT000002)", "Loader(FT000003)"}, Form.DeviceNamesComboBox.Items.Cast(Of String)())
        Assert.False(Form.ProgramButton.Enabled Or Form.ResetButton.Enabled)

        ' An empty list gives an empty combo box and no message.
        Environment.SetEnvironmentVariable("MORPHPRG_MODULES", "")
        Dim Empty As MainForm = Started()
        Assert.Empty(Empty.DeviceNamesComboBox.Items)
        Assert.False(Empty.ProgramButton.Enabled Or Empty.ResetButton.Enabled)

        ' A name contained in an entry listed before it is still another module.
        Environment.SetEnvironmentVariable("MORPHPRG_MODULES", "MorphIC-II=FT000005;MorphIC=FT000001")
        Assert.Equal({"MorphIC-II(FT000005)", "MorphIC(FT000001)"}, Started().DeviceNamesComboBox.Items.Cast(Of String)())

        ' A name longer than the form's name buffer is a driver error.
        Environment.SetEnvironmentVariable("MORPHPRG_MODULES", "Loader=FT000003;" & New String("X"c, 60) & "=FT000004")
        ' The form is started inside Shown because the driver error appears as a message box while
        ' the form starts, and the 60-character name is what triggers it.
        Assert.Equal("buffer too small", Shown(Sub() Started()))
    End Sub

    <Fact>
    Public Sub SelectOpensTheModuleAndClosesTheOneBefore()
        Dim Form As MainForm = Started()
        ' The status is preset so that its reset to "" shows that selecting clears it.
        Form.StatusDisplayLabel.Text = "Reset OK"
        Assert.Null(Selected(Form, 0))
        Assert.Equal("", Form.StatusDisplayLabel.Text)
        Assert.True(Form.ProgramButton.Enabled And Form.ResetButton.Enabled)

        ' Selecting index 2 opens Loader and frees MorphIC(FT000001), so Other can open index 0
        ' but finds Loader still held by Form.
        Assert.Null(Selected(Form, 2))
        Dim Other As MainForm = Started()
        Assert.Null(Selected(Other, 0))
        Assert.Equal("device already open", Selected(Other, 2))
    End Sub

    <Fact>
    Public Sub ProgramWritesTheChosenFile()
        Dim Form As MainForm = Started()
        ' Index 1 is MorphIC(FT000002).
        Selected(Form, 1)
        Form.ConfigurationFileNameTextBox.Text = Design
        Assert.Null(Shown(AddressOf Form.ProgramButton.PerformClick))
        Assert.Equal("Programmed OK", Form.StatusDisplayLabel.Text)

        ' A path that does not exist makes the program fail with the driver's message.
        Form.ConfigurationFileNameTextBox.Text = Design & ".missing"
        Assert.Equal("file can't be read", Shown(AddressOf Form.ProgramButton.PerformClick))
        Assert.Equal("Programming FAILED", Form.StatusDisplayLabel.Text)
    End Sub

    <Fact>
    Public Sub ProgramAsksForAFileBeforeCallingTheDriver()
        Dim Form As MainForm = Started()
        Selected(Form, 0)
        ' Both an empty box and the bare "*.RBF" pattern count as no file, so the status is left
        ' untouched.
        For Each NoFile As String In {"", "*.RBF"}
            Form.ConfigurationFileNameTextBox.Text = NoFile
            Assert.Equal("Select a configuration RBF file.", Shown(AddressOf Form.ProgramButton.PerformClick))
            Assert.Equal("", Form.StatusDisplayLabel.Text)
        Next
    End Sub

    <Fact>
    Public Sub ResetFailsOnceTheModuleIsUnplugged()
        Dim Form As MainForm = Started()
        Selected(Form, 2)
        Assert.Null(Shown(AddressOf Form.ResetButton.PerformClick))
        Assert.Equal("Reset OK", Form.StatusDisplayLabel.Text)

        ' Dropping Loader from the list makes the module already opened at index 2 look unplugged.
        Environment.SetEnvironmentVariable("MORPHPRG_MODULES", "MorphIC=FT000001")
        Assert.Equal("device no longer attached", Shown(AddressOf Form.ResetButton.PerformClick))
        Assert.Equal("Reset FAILED", Form.StatusDisplayLabel.Text)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowFreesTheModule()
        Dim Form As MainForm = Started()
        Selected(Form, 0)
        Form.Close()
        ' A new form opens index 0 without a message only if closing the first form released it.
        Assert.Null(Selected(Started(), 0))
    End Sub

    <Fact>
    Public Sub BrowsePutsTheChosenFileInTheBox()
        Dim Form As MainForm = Started()
        Shown(AddressOf Form.BrowseButton.PerformClick,
            Sub(Dialog)
                Dim Controls As Control() = Dialog.Controls.Cast(Of Control)().ToArray()
                ' In the file dialog, the empty ComboBox receives the path and the Open button is
                ' clicked.
                Controls.First(Function(Box) Box.GetType() Is GetType(ComboBox) AndAlso Box.Text = "").Text = Design
                CType(Controls.First(Function(Button) Button.Text = "Open"), Button).PerformClick()
            End Sub)
        Assert.Equal(Design, Form.ConfigurationFileNameTextBox.Text)
    End Sub

End Class
