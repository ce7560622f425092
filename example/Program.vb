Imports System.Drawing
Imports System.Windows.Forms
Imports VALSALOR.PdfHelpProvider
Imports VALSALOR.Tools

''' <summary>
''' A form with a note and a button: F1 on the button opens docs/Manual.pdf at "Export", and the
''' form's size, position and note are kept in the user's registry from one start to the next.
''' </summary>
Module Program
    Sub Main()
        Application.Run(New ExampleForm())
    End Sub
End Module

Public Class ExampleForm
    Inherits Form

    Private ReadOnly Note As New TextBox With {.Name = "Note", .Location = New Point(12, 12), .Width = 260}
    Private ReadOnly Export As New Button With {.Name = "Export", .Text = "Export", .Location = New Point(12, 44)}
    Private ReadOnly Help As New PdfHelpProvider With {.DocumentationRootPath = "docs", .PdfDocument = "Manual"}
    Private ReadOnly GuiTools As New JF_GUIfrmTools("VALSALOR.Tools Example", "Example", "")

    Public Sub New()
        Name = "ExampleForm"
        Text = "VALSALOR.Tools example - F1 on Export opens the manual"
        StartPosition = FormStartPosition.Manual
        Controls.AddRange({Note, Export})
        Help.BeginInit()
        Help.SetSearchString(Export, "Export")
        Help.EndInit()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        GuiTools.ControlOrg_WidthHeight_XYPos(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, Me)
        GuiTools.ControlOrg_SaveRestore_WinControl(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultLoad, Note)
        MyBase.OnLoad(e)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        GuiTools.ControlOrg_WidthHeight_XYPos(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, Me)
        GuiTools.ControlOrg_SaveRestore_WinControl(JF_GUIfrmTools.LoadOrSave_Action.UserDefaultSave, Note)
        MyBase.OnFormClosing(e)
    End Sub
End Class
