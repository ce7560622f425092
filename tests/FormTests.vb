Imports System.ComponentModel.Design
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports PdfHelp = VALSALOR.PdfHelpProvider
Imports Xunit

''' <summary>
''' Real forms, message boxes and a designer surface, under a display (Xvfb). All in one class, so
''' they run one after another.
''' </summary>
Public Class FormTests

    ''' <summary>Runs show; the message box it opens is read and closed by a click on the named button.</summary>
    Private Shared Function Dialog(show As Func(Of MsgBoxResult), button As String) As (Result As MsgBoxResult, Title As String, Text As String)
        ' Set by the timer handler while the message box is open, read after show returns.
        Dim title As String = Nothing, text As String = Nothing
        ' A Forms timer ticks through the message loop, and the modal box runs its own loop, so
        ' ticks keep firing while show() blocks.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                ' The newest open form is taken as the box; before it opens there is none and the
                ' handler waits for the next tick.
                Dim box = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                If box Is Nothing Then Return
                timer.Stop()
                title = box.Text
                ' Form has no member for the message text, so it is read from the box's non-public
                ' field of that name.
                text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                ' Clicking the button closes the box, and show() returns that button's result.
                box.Controls.OfType(Of Button)().First(Function(b) b.Text = button).PerformClick()
            End Sub
        timer.Start()
        Dim result = show()
        timer.Dispose()
        Return (result, title, text)
    End Function

    <Fact>
    Public Sub MessageBoxes_ShowTheirTitleAndTextAndReturnTheResult()
        Dim shown = Dialog(Function() New JF_Msgbox("Importer").show("Line one" & vbCrLf & "two", MsgBoxStyle.OkCancel), "OK")
        Assert.Equal(MsgBoxResult.Ok, shown.Result)
        ' With a line break in the text, the title is the prefix, the first line, ".. ->" and the
        ' rest.
        Assert.Equal("Importer Line one.. ->two", shown.Title)
        Assert.Equal("Line one" & vbCrLf & "two", shown.Text)

        Dim longText = New String("x"c, 70)
        ' A 70-character text gives only its first 60 characters in the title.
        Assert.Equal("Importer " & New String("x"c, 60), Dialog(Function() New JF_Msgbox("Importer").show(longText), "OK").Title)

        shown = Dialog(Function() New JF_Msgbox("Importer").show("Go on?", MsgBoxStyle.YesNo, "Question"), "No")
        Assert.Equal(MsgBoxResult.No, shown.Result)
        ' A title passed in replaces the part taken from the text.
        Assert.Equal("Importer Question", shown.Title)

        shown = Dialog(Function()
                           JF_ErrHandler_cls.MyAppl_ErrorMsgbox_Show("Disk full" & vbNewLine & "on D:", JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0103_FileSystem)
                           Return MsgBoxResult.Ok
                       End Function, "OK")
        ' The error box title is "ApplInf: " with the text shown the same way; the body starts
        ' with the code and category text, a blank line, then the message.
        Assert.Equal("ApplInf: Disk full.. ->on D:", shown.Title)
        Assert.Equal("0103 file system!!" & vbNewLine & vbNewLine & "Disk full" & vbNewLine & "on D:", shown.Text)

        shown = Dialog(Function()
                           JF_ErrHandler_cls.MyAppl_ExceptionMsgbox_Show("Import", New InvalidOperationException("No rows"))
                           Return MsgBoxResult.Ok
                       End Function, "OK")
        ' For an exception the caption is the whole title, and the body lists the exception
        ' details.
        Assert.Equal("Import", shown.Title)
        Assert.StartsWith("- Ex.Details:", shown.Text)
        Assert.Contains("Ex.Msg...: No rows", shown.Text)
    End Sub

    <Fact>
    Public Sub WindowLayout_IsSavedAndRestoredThroughTheRegistry()
        ' A new key name per run, so saved values of other runs cannot leak in; the Finally block
        ' removes the key tree.
        Dim title = "Tests-" & Guid.NewGuid().ToString("N")
        Dim tools As New JF_GUIfrmTools(title, "T", "Station1")
        Dim form As New Form With {.Name = "MainForm", .StartPosition = FormStartPosition.Manual, .Left = 50, .Top = 60, .Width = 400, .Height = 300}
        Dim remark As New TextBox With {.Name = "Remark", .Text = "first note"}
        Dim picker As New DateTimePicker With {.Name = "Since", .ShowCheckBox = True, .Value = New Date(2024, 3, 5), .Checked = True}
        Dim menuItem As New ToolStripMenuItem With {.Name = "ShowAll", .Checked = True}
        form.Controls.AddRange({remark, picker})
        Try
            ' Each kind of value is saved, the controls are changed, and a load must bring back
            ' every saved value.
            tools.ControlOrg_WidthHeight_XYPos(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, form)
            tools.ControlOrg_SaveRestore_WinControl(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, remark)
            tools.ControlOrg_SaveRestore_DateTimePicker(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, picker)
            tools.ControlOrg_SaveRestore_ToolStripMenuItem(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, menuItem)

            form.SetBounds(0, 0, 200, 150)
            remark.Text = ""
            picker.Value = New Date(2020, 1, 1)
            picker.Checked = False
            menuItem.Checked = False
            tools.ControlOrg_WidthHeight_XYPos(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, form)
            tools.ControlOrg_SaveRestore_WinControl(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, remark)
            tools.ControlOrg_SaveRestore_DateTimePicker(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, picker)
            tools.ControlOrg_SaveRestore_ToolStripMenuItem(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, menuItem)

            Assert.Equal(New Drawing.Rectangle(50, 60, 400, 300), form.Bounds)
            Assert.Equal("first note", remark.Text)
            Assert.Equal(New Date(2024, 3, 5), picker.Value)
            Assert.True(picker.Checked)
            Assert.True(menuItem.Checked)
        Finally
            ' The values live under Software, then MyApplBase_PP, then the title, in the current
            ' user's hive.
            My.Computer.Registry.CurrentUser.DeleteSubKeyTree("Software\" & tools.MyApplBase_PP & "\" & title, False)
        End Try
    End Sub

    <Fact>
    Public Sub WindowLayout_ClampsPositionsToTheScreensAndKeepsValues()
        Dim title = "Tests-" & Guid.NewGuid().ToString("N")
        Dim tools As New JF_GUIfrmTools(title, "T", "")
        Dim form As New Form With {.Name = "Wide", .StartPosition = FormStartPosition.Manual, .Width = 300, .Height = 200}
        Try
            ' Loading with nothing saved leaves the size as it is.
            tools.ControlOrg_WidthHeight(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, form)
            Assert.Equal(New Drawing.Size(300, 200), form.Size)
            tools.ControlOrg_WidthHeight(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, form, "Left")
            ' A Panel with the same name saved under "Right" does not touch the value saved under
            ' "Left".
            tools.ControlOrg_WidthHeight(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, New Panel With {.Name = "Wide", .Width = 250}, "Right")
            tools.ControlOrg_WidthHeight(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, form, "Left")
            Assert.Equal(300, form.Width)

            ' A position past the working areas of all screens is saved as it is, and on load the
            ' form is put at 0,0.
            form.Left = Screen.AllScreens.Sum(Function(s) s.WorkingArea.Width) - 50
            form.Top = Screen.AllScreens.Min(Function(s) s.WorkingArea.Height) - 50
            tools.ControlOrg_PosLeft(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, form)
            tools.ControlOrg_PosTop(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, form)
            form.SetBounds(10, 10, 300, 200)
            tools.ControlOrg_PosLeft(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, form)
            tools.ControlOrg_PosTop(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, form)
            Assert.Equal(New Drawing.Point(0, 0), form.Location)

            ' The saved value stays -20; only the load puts the form inside the screen, at 0.
            form.Left = -20
            tools.ControlOrg_PosLeft(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, form)
            Assert.Equal(-20, tools.MyApplSoftwareRegKey.GetValue("Wide_Control_PosLeft"))
            tools.ControlOrg_PosLeft(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, form)
            Assert.Equal(0, form.Left)

            ' Load returns the default when nothing is saved; the save call also returns the
            ' default, and a later load returns the saved value.
            Assert.Equal("none", tools.VarOrg_SaveRestore_Value(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, "LastFile", Nothing, "none"))
            Assert.Equal("none", tools.VarOrg_SaveRestore_Value(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, "LastFile", "a.csv", "none"))
            Assert.Equal("a.csv", tools.VarOrg_SaveRestore_Value(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, "LastFile", Nothing, "none"))

            ' A control with no saved value keeps its current text on load.
            Dim remark As New TextBox With {.Name = "Remark", .Text = "unchanged"}
            tools.ControlOrg_SaveRestore_WinControl(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, remark)
            Assert.Equal("unchanged", remark.Text)
        Finally
            My.Computer.Registry.CurrentUser.DeleteSubKeyTree("Software\" & tools.MyApplBase_PP & "\" & title, False)
        End Try
    End Sub

    <Fact>
    Public Sub GetChildControls_WalksTheTreeWithOrWithoutTheRoot()
        Dim form As New Form, panel As New Panel, first As New Button, second As New Button, label As New Label
        panel.Controls.AddRange({first, second})
        form.Controls.AddRange({panel, label})
        ' The walk takes the last child first, and each control's children follow it; with True
        ' the root comes first.
        Assert.Equal(New Control() {label, panel, second, first}, JF_GUIfrmTools.GetChildControls(form).ToArray())
        Assert.Equal(New Control() {panel, second, first}, JF_GUIfrmTools.GetChildControls(panel, True).ToArray())
    End Sub

    <Fact>
    Public Sub ApplicationValues_AreFormattedAndRegisteredInTheContainer()
        Dim tools As New JF_GUIfrmTools("Long title", "Short", "")
        ' The version reads like "V1.02 (Build:dd.dd.n)".
        Assert.Matches("^V\d+\.\d\d \(Build:\d\d\.\d\d\.\d+\)$", tools.MyAppl_Ver)

        Dim args = New List(Of String) From {"/run"}.AsReadOnly()
        ' Setting these properties also registers them by name in the shared container;
        ' MyApplBase_PP is registered as "MyApplBase_TP".
        tools.MyAppl_CommandLineArgs = args
        tools.MyApplBase_PP = "OtherBase"
        Dim container = JF_Unity.GetUnityContainer()
        Assert.Same(args, container.Resolve(Of ObjectModel.ReadOnlyCollection(Of String))("MyAppl_CommandLineArgs"))
        Assert.Equal("OtherBase", container.Resolve(Of String)("MyApplBase_TP"))
        ' With an empty third argument the key ends in Development_WorkInst_DesignTime under the
        ' base and title.
        Assert.EndsWith("OtherBase\Long title\Development_WorkInst_DesignTime", tools.MyApplSoftwareRegKey.Name, StringComparison.OrdinalIgnoreCase)
        My.Computer.Registry.CurrentUser.DeleteSubKeyTree("Software\OtherBase", False)
    End Sub

    ''' <summary>Raises HelpRequested as WinForms does on F1.</summary>
    Private Class HelpButton
        Inherits Button
        Public Sub PressF1()
            ' Calls the protected handler directly, as WinForms does when F1 is pressed on the
            ' control.
            OnHelpRequested(New HelpEventArgs(Drawing.Point.Empty))
        End Sub
    End Class

    <Fact>
    Public Sub PdfHelp_OnAControlShowsItsDocumentAtItsSearchTextInAdobeReader()
        Dim docs = FileTests.NewFolder()
        File.WriteAllText(Path.Combine(docs, "Manual.pdf"), "")
        Dim log = Path.Combine(docs, "acrord32.log")
        ' The stubs folder goes first on PATH, so Process.Start finds its AcroRd32.exe, and the
        ' test reads the file named by ACRORD32_LOG for the command line it received.
        Dim stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs"))
        Environment.SetEnvironmentVariable("PATH", stubs & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Environment.SetEnvironmentVariable("ACRORD32_LOG", log)

        Dim form As New Form, panel As New Panel, export As New HelpButton
        panel.Controls.Add(export)
        form.Controls.Add(panel)
        ' The provider's own "Start" is the fallback; the button's "Export" takes precedence.
        Dim provider As New PdfHelp.PdfHelpProvider With {.DocumentationRootPath = docs, .PdfDocument = "Manual", .SearchString = "Start"}
        provider.BeginInit()
        provider.SetSearchString(export, "Export")
        provider.EndInit()

        export.PressF1()
        Dim waited = 0
        ' The viewer runs as its own process, so the log is polled for up to 5 seconds.
        While Not File.Exists(log) AndAlso waited < 5000
            Threading.Thread.Sleep(50)
            waited += 50
        End While
        Assert.Equal({"AcroRd32 /A search=Export " & Path.Combine(docs, "Manual.pdf")}, File.ReadAllLines(log))
        Directory.Delete(docs, True)
    End Sub

    Private Class RecordingPresenter
        Implements PdfHelp.IPdfHelpPresenter
        Public ReadOnly Shown As New List(Of String)
        ''' <summary>
        ''' Records the file name and search text instead of starting a viewer.
        ''' </summary>
        Public Sub ShowPdf(pdfFile As FileInfo, searchText As String) Implements PdfHelp.IPdfHelpPresenter.ShowPdf
            Shown.Add(pdfFile.Name & "|" & searchText)
        End Sub
    End Class

    <Fact>
    Public Sub PdfHelp_TakesValuesFromParentsAndTheProviderAndReportsAMissingFile()
        Dim docs = FileTests.NewFolder()
        File.WriteAllText(Path.Combine(docs, "Manual.pdf"), "")
        File.WriteAllText(Path.Combine(docs, "Guide.pdf"), "")
        Dim form As New Form, panel As New Panel, save As New HelpButton, clear As New HelpButton, about As New HelpButton, missing As New HelpButton, other As New HelpButton
        panel.Controls.AddRange({save, clear})
        form.Controls.AddRange({panel, about, missing, other})
        Dim presenter As New RecordingPresenter
        Dim provider As New PdfHelp.PdfHelpProvider With {.PdfDocument = "Manual", .SearchString = "Start"}
        ' Sets the documentation folder and the presenter the provider calls.
        provider.Initialize(docs, presenter)
        provider.SetPdfDocument(panel, "Guide")
        provider.SetSearchString(panel, "Panel")
        provider.SetSearchString(save, "Save")
        provider.SetPdfDocument(clear, "Manual.pdf")
        ' Only asking for about's search text makes the provider handle F1 on it; "other" is never
        ' named to the provider and shows nothing.
        provider.GetSearchString(about)
        provider.SetPdfDocument(missing, "Missing")
        provider.EndInit()

        save.PressF1()
        clear.PressF1()
        about.PressF1()
        other.PressF1()
        ' save takes Guide from its panel and its own text; clear names Manual.pdf itself (with
        ' the extension) and takes "Panel" from its parent; about gets the provider's values.
        Assert.Equal({"Guide.pdf|Save", "Manual.pdf|Panel", "Manual.pdf|Start"}, presenter.Shown)
        ' A document that does not exist opens a message box with its full path instead of calling
        ' the presenter.
        Assert.Equal("Hilfedatei [" & Path.Combine(docs, "Missing.pdf") & "] nicht gefunden.",
                     Dialog(Function()
                                missing.PressF1()
                                Return MsgBoxResult.Ok
                            End Function, "OK").Text)

        ' A later change to the provider's search string reaches controls without one of their
        ' own.
        provider.SearchString = "Begin"
        about.PressF1()
        Assert.Equal("Manual.pdf|Begin", presenter.Shown.Last())
        ' With no document name the path becomes just ".pdf" in the folder, which is not found.
        provider.PdfDocument = Nothing
        Assert.Equal("Hilfedatei [" & Path.Combine(docs, ".pdf") & "] nicht gefunden.",
                     Dialog(Function()
                                about.PressF1()
                                Return MsgBoxResult.Ok
                            End Function, "OK").Text)

        ' After Dispose F1 is no longer handled, so the count stays at 4.
        provider.Dispose()
        save.PressF1()
        Assert.Equal(4, presenter.Shown.Count)
        Directory.Delete(docs, True)
    End Sub

    <Fact>
    Public Sub PdfHelpProvider_IsSitedOnADesignSurfaceWithItsSmartTagItems()
        Using surface As New DesignSurface()
            surface.BeginLoad(GetType(Form))
            Dim host = CType(surface.GetService(GetType(IDesignerHost)), IDesignerHost)
            Dim provider = CType(host.CreateComponent(GetType(PdfHelp.PdfHelpProvider)), PdfHelp.PdfHelpProvider)
            Dim designedForm = CType(host.RootComponent, Form)
            ' Sited on a design surface, the provider takes the root form as its ContainerControl.
            Assert.Same(designedForm, provider.ContainerControl)

            provider.UseFormHelpButton = True
            ' UseFormHelpButton sets the HelpButton of that form.
            Assert.True(designedForm.HelpButton)

            Dim actionList = Assert.IsType(Of PdfHelp.PdfHelpProviderActionList)(CType(host.GetDesigner(provider), PdfHelp.PdfHelpProviderDesigner).ActionLists.Item(0))
            ' The smart tag offers six items.
            Assert.Equal(6, actionList.GetSortedActionItems().Count)
            ' Setting a property ends in a Refresh through Visual Studio's DesignerActionUIService,
            ' which the surface does not offer; the value has reached the provider before that.
            Assert.Throws(Of NullReferenceException)(Sub() actionList.PdfDocument = "Manual")
            Assert.Equal("Manual", provider.PdfDocument)

            Dim presenter As New RecordingPresenter
            Dim button As New HelpButton
            ' Even with a presenter and a registered button, F1 through the provider sited on the
            ' surface leads to no call.
            provider.Initialize(presenter)
            provider.SetSearchString(button, "Export")
            provider.EndInit()
            button.PressF1()
            Assert.Empty(presenter.Shown)
        End Using
    End Sub

End Class
