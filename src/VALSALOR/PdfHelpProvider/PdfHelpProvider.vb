' Extends each Windows Forms control with PdfDocument and SearchString values and, when help is
' requested on a control, opens a PDF at a search text. Values set per control are kept in a
' dictionary. Outside design mode, EndInit hooks HelpRequested on each stored control, and Dispose
' unhooks them. For a help request, the control's values are merged with those of its parents and
' then with the provider's own defaults. The file is looked up as given and then under
' DocumentationRootPath, and the result goes to the configured IPdfHelpPresenter.
Imports VALSALOR.Tools
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports VALSALOR.PdfHelpProvider
Namespace Global.VALSALOR.PdfHelpProvider

	''' <summary>
	''' The help provider for pdf files.
	''' </summary>
	<Designer(GetType(PdfHelpProviderDesigner))>
	<ProvideProperty("PdfDocument", GetType(Control))>
	<ProvideProperty("SearchString", GetType(Control))>
	Public Class PdfHelpProvider
		Inherits Component
		Implements IExtenderProvider,
		           ISupportInitialize

#Region "Implementation"

		''' <summary>
		''' Per-control settings. A value of Nothing or empty in either field means the value is
		''' inherited from the parent chain.
		''' </summary>
		Private Class Properties
			Public PdfDocument As String
			Public SearchString As String
		End Class

		''' <summary>
		''' Keyed by control. Any Get or Set made through GetPropertiesOf adds an entry, and EndInit
		''' hooks help for exactly the controls stored at that moment.
		''' </summary>
		Private ReadOnly propertiesStore As New Dictionary(Of Control, Properties)()

		''' <summary>
		''' The Initialize overloads replace this presenter. When it is Nothing, an existing help
		''' file is silently not shown.
		''' </summary>
		Private PdfHelpPresenter As IPdfHelpPresenter = New AdobeReaderPdfHelpPresenter()

		Private UseFormHelpButton_lp As Boolean

		Public Sub New()
		End Sub

		''' <summary>
		''' Accepting any Control makes the designer offer the PdfDocument and SearchString extender
		''' properties on every control of the form.
		''' </summary>
		Public Function CanExtend(ByVal extendee As Object) As Boolean Implements IExtenderProvider.CanExtend
			Return TypeOf extendee Is Control
		End Function

		''' <summary>
		''' Creates and stores an empty entry on first access, so even reading a control's value
		''' registers that control.
		''' </summary>
		Private Function GetPropertiesOf(ByVal control As Control) As Properties
			Dim retVal As Properties = Nothing
			If Not propertiesStore.TryGetValue(control, retVal) Then
				retVal = New Properties()
				propertiesStore.Add(control, retVal)
			End If
			Return retVal
		End Function

		Public Sub Initialize(ByVal documentationRootPath As String)
			Me.DocumentationRootPath = documentationRootPath
		End Sub

		Public Sub Initialize(ByVal documentationRootPath As String, ByVal pdfHelpPresenter As IPdfHelpPresenter)
			Me.Initialize(documentationRootPath)
			Me.Initialize(pdfHelpPresenter)
		End Sub

		Public Sub Initialize(ByVal pdfHelpPresenter As IPdfHelpPresenter)
			Me.PdfHelpPresenter = pdfHelpPresenter
		End Sub

#Region "Properties"

		<Description("When set, the forms help button is shows and registered for displaying context sensitive help."), Category("PdfHelp")>
		Public Property UseFormHelpButton() As Boolean
			Get
				' Without a ContainerControl, the getter reports False and the setter does
				' nothing. The value is kept only in the form's HelpButton.
				Return If(Me.ContainerControl IsNot Nothing, Me.ContainerControl.HelpButton, False)
			End Get
			Set(value As Boolean)
				If (Me.ContainerControl Is Nothing) Then Exit Property
				Me.ContainerControl.HelpButton = value
			End Set
		End Property

		<Description("Defines the folder where all PDF documents will be found within. Can be a relative path to the processes executable. If empty the path of the processes executable will be used."), Category("PdfHelp")>
		Public Property DocumentationRootPath() As String
			Get
				Return m_DocumentationRootPath
			End Get
			Set(value As String)
				m_DocumentationRootPath = value
			End Set
		End Property
		Private m_DocumentationRootPath As String

		<Description("Defines the main PDF document name for all controls on this form. Should be relative to the DocumentationRootPath."), Category("PdfHelp")>
		Public Property PdfDocument() As String
			Get
				Return m_PdfDocument
			End Get
			Set(value As String)
				m_PdfDocument = value
			End Set
		End Property
		Private m_PdfDocument As String

		<Description("Defines the string which will be searched within the PDF document if the control does not specify an individual SearchString."), Category("PdfHelp")>
		Public Property SearchString() As String
			Get
				Return m_SearchString
			End Get
			Set(value As String)
				m_SearchString = value
			End Set
		End Property
		Private m_SearchString As String

		<Description("Specifies the full path and name of a file which will be opened from the designer when the documentation source is requested."), Category("PdfHelp")>
		Public Property DocumentationSourceDocument() As String
			Get
				Return m_DocumentationSourceDocument
			End Get
			Set(value As String)
				m_DocumentationSourceDocument = value
			End Set
		End Property
		Private m_DocumentationSourceDocument As String

		''' <summary>
		''' Here you can set an alternative pdf document name to override the forms main pdf document. Can be a relative path.
		''' </summary>
		<Description("Set this property to an alternative PDF document name to override the forms main PDF document. Can be a relative path."), Category("PdfHelp")>
		Public Function GetPdfDocument(ByVal control As Control) As String
			Return GetPropertiesOf(control).PdfDocument
		End Function
		Public Sub SetPdfDocument(ByVal control As Control, ByVal pdfDocument As String)
			GetPropertiesOf(control).PdfDocument = pdfDocument
		End Sub

		<Description("Defines the string which will be searched within the PDF document."), Category("PdfHelp")>
		Public Function GetSearchString(ByVal control As Control) As String
			Return GetPropertiesOf(control).SearchString
		End Function
		Public Sub SetSearchString(ByVal control As Control, ByVal searchString As String)
			GetPropertiesOf(control).SearchString = searchString
		End Sub

#End Region

		Public Sub BeginInit() Implements ISupportInitialize.BeginInit
		End Sub

		Public Sub EndInit() Implements ISupportInitialize.EndInit
			' No handlers are attached at design time. Controls that enter the store after this
			' call are not hooked.
			If Me.DesignMode Then Exit Sub

			For Each control In propertiesStore.Keys
				AddHandler control.HelpRequested, AddressOf ControlHelpRequestedHandler
			Next
		End Sub

		Private Sub ControlHelpRequestedHandler(ByVal sender As Object, ByVal hlpevent As HelpEventArgs)
			Dim control As Control = CType(sender, Control)
			Me.ShowHelpForControl(control)
		End Sub

		''' <summary>
		''' Descends recursively: it takes the direct child under the desktop point and then
		''' searches that child's children. When nothing deeper matches, it falls back to the child
		''' itself, and it returns Nothing when topControl has no child at that point.
		''' </summary>
		Private Function GetYoungestChildAtDesktopPoint(topControl As Control, desktopPoint As Point) As Control
			' Get the direct child control of topControl at the point in desktop coordinates.
			Dim currentChild = topControl.GetChildAtPoint(topControl.PointToClient(desktopPoint))

			' If a child control at the desktopPoint was found, search for any childs of deeper level
			If currentChild IsNot Nothing AndAlso currentChild.HasChildren Then
				Dim deeperChild = Me.GetYoungestChildAtDesktopPoint(currentChild, desktopPoint)
				Return If(deeperChild, currentChild)
			Else
				Return currentChild
			End If
		End Function

		''' <summary>
		''' The form whose help button UseFormHelpButton reads and writes. The Site setter fills it
		''' in the designer, or it can be assigned directly.
		''' </summary>
		Public Property ContainerControl As Form

		Public Overrides Property Site As ISite
			Get
				Return MyBase.Site
			End Get
			Set(value As ISite)
				MyBase.Site = value

				If value IsNot Nothing Then
					' In a designer, the host's root component is the component being edited. It
					' is taken as ContainerControl only when it is a Form; otherwise the previous
					' value remains.
					Dim designer = CType(value.GetService(GetType(IDesignerHost)), IDesignerHost)
					If designer IsNot Nothing Then
						Dim rootComponent = designer.RootComponent
						If TypeOf rootComponent Is Form Then
							Me.ContainerControl = CType(rootComponent, Form)
						End If
					End If
				End If
			End Set
		End Property

		''' <summary>
		''' Resolves each value bottom-up: the control's own non-empty value wins, then the nearest
		''' ancestor's, then the provider's form-wide default. Example: a button with only
		''' SearchString "Save", inside a panel with PdfDocument "Manual", resolves to ("Manual",
		''' "Save") even when the provider's PdfDocument is "Main". TryGetValue keeps these lookups
		''' from adding store entries.
		''' </summary>
		Private Function GetRecursivePropertiesOf(ByVal control As Control) As Properties
			Dim retVal As Properties = Nothing
			If propertiesStore.TryGetValue(control, retVal) Then
				' A copy, so the inherited values below never overwrite the control's own ones.
				retVal = New Properties() With {.PdfDocument = retVal.PdfDocument, .SearchString = retVal.SearchString}
			Else
				retVal = New Properties()
			End If

			Dim parentControlProperies As Properties
			If control.Parent IsNot Nothing Then
				parentControlProperies = GetRecursivePropertiesOf(control.Parent)
			Else
				parentControlProperies = New Properties() With {
					.PdfDocument = PdfDocument,
					.SearchString = SearchString
				}
			End If

			If retVal.PdfDocument Is Nothing OrElse retVal.PdfDocument = String.Empty Then
				retVal.PdfDocument = parentControlProperies.PdfDocument
			End If
			If retVal.SearchString Is Nothing OrElse retVal.SearchString = String.Empty Then
				retVal.SearchString = parentControlProperies.SearchString
			End If

			Return retVal
		End Function

		''' <summary>
		''' Reacts only to F1 and then shows the same help as a HelpRequested event.
		''' </summary>
		Private Sub PreviewKeyDownHandler(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs)
			If e.KeyCode = Keys.F1 Then
				Dim control As Control = CType(sender, Control)
				Me.ShowHelpForControl(control)
			End If
		End Sub

		Private Sub ShowHelpForControl(ByVal control As Control)
			Dim controlProperties As Properties = GetRecursivePropertiesOf(control)
			' No document anywhere gives an empty name, which ends in the "not found" message.
			Dim pdfFileName As String = If(controlProperties.PdfDocument, String.Empty)
			Dim searchText As String = controlProperties.SearchString

			' Appends .pdf unless the name already ends with it in any letter case: "Manual"
			' becomes "Manual.pdf", while "Guide.PDF" stays as it is.
			If Not pdfFileName.ToLower().EndsWith(".pdf") Then pdfFileName = pdfFileName & ".pdf"

			Dim rootPath As String = Me.DocumentationRootPath
			' An empty root falls back to the folder of the entry assembly, and a relative one is
			' taken from there.
			If rootPath Is Nothing OrElse rootPath = String.Empty Then
				rootPath = System.IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location)
			ElseIf Not System.IO.Path.IsPathRooted(rootPath) Then
				rootPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location), rootPath)
			End If
			' The name is first tried as given, either absolute or relative to the current
			' directory. Only when no such file exists is it combined with the root path, and
			' Path.Combine leaves an absolute name unchanged.
			Dim PdfPathAndFileName = pdfFileName
			If Not System.IO.File.Exists(PdfPathAndFileName) Then
				PdfPathAndFileName = System.IO.Path.Combine(rootPath, pdfFileName)
			End If

			' With no presenter and an existing file, nothing is shown. A missing file always
			' produces a message box naming the last path tried.
			If Not Me.PdfHelpPresenter Is Nothing AndAlso System.IO.File.Exists(PdfPathAndFileName) Then
				Me.PdfHelpPresenter.ShowPdf(New System.IO.FileInfo(PdfPathAndFileName), searchText)
			ElseIf Not System.IO.File.Exists(PdfPathAndFileName) Then
				MsgBox("Hilfedatei [" & PdfPathAndFileName & "] nicht gefunden.")
			End If
		End Sub

#Region "Dispose"
		''' <summary>
		''' Removes the help handlers from all extended controls.
		''' </summary>
		Protected Overrides Sub Dispose(disposing As Boolean)
			' Uses the same design-mode check as EndInit. Removing a handler that was never added,
			' as for controls stored after EndInit, has no effect.
			If Not Me.DesignMode Then
				For Each control In propertiesStore.Keys
					RemoveHandler control.HelpRequested, AddressOf ControlHelpRequestedHandler
				Next
			End If
			MyBase.Dispose(disposing)
		End Sub
#End Region

#End Region
	End Class
End Namespace
