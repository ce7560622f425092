Imports VALSALOR.Tools
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Diagnostics
Imports Microsoft.VisualBasic
Imports System

Namespace Global.VALSALOR.PdfHelpProvider

	''' <summary>
	''' Smart-tag panel for PdfHelpProvider. Each property writes through the component's
	''' PropertyDescriptor.
	''' </summary>
	Public Class PdfHelpProviderActionList
		Inherits DesignerActionList

#Region "Implementation"

		Private _pdfHelpProvider As PdfHelpProvider

		Private _designerActionUiService As DesignerActionUIService = Nothing

		' The constructor associates the control with the smart tag list.
		Public Sub New(ByVal component As IComponent)
			MyBase.New(component)

			' The component parameter is automatically passed to the actionlist
			' constructor by instances of DesignerActionList created
			' by the DesignerActionListCollection. 
			_pdfHelpProvider = CType(component, PdfHelpProvider)

			' Save the DesignerActionUIService to invoke its Refresh method at 
			' the end of each property.
			_designerActionUiService = CType(GetService(GetType(DesignerActionUIService)), DesignerActionUIService)
		End Sub

		''' <summary>
		''' Throws ArgumentException if the provider has no property of that name, so a renamed
		''' property fails here rather than silently.
		''' </summary>
		Private Function GetPropertyByName(ByVal propertyName As String) As PropertyDescriptor
			Dim prop = TypeDescriptor.GetProperties(_pdfHelpProvider)(propertyName)
			If prop Is Nothing Then
				Throw New ArgumentException("Matching PdfHelpProvider property [" & propertyName & "] not found.", "propertyName")
			Else
				Return prop
			End If
		End Function

		' The collection of properties for the smart tag.
		Public Property DocumentationRootPath() As String
			Get
				Return _pdfHelpProvider.DocumentationRootPath
			End Get
			Set(ByVal value As String)
				' Setting through the PropertyDescriptor raises the designer's component-change
				' notifications, so the change is recorded and serialized. Refresh then redraws
				' the panel.
				Me.GetPropertyByName("DocumentationRootPath").SetValue(_pdfHelpProvider, value)
				' It is more efficient to call DesignerActionUIService.Refresh 
				' instead of Control.Invalidate.
				_designerActionUiService.Refresh(Me.Component)
			End Set
		End Property

		' The collection of properties for the smart tag.
		Public Property PdfDocument() As String
			Get
				Return _pdfHelpProvider.PdfDocument
			End Get
			Set(ByVal value As String)
				Me.GetPropertyByName("PdfDocument").SetValue(_pdfHelpProvider, value)
				' It is more efficient to call DesignerActionUIService.Refresh 
				' instead of Control.Invalidate.
				_designerActionUiService.Refresh(Me.Component)
			End Set
		End Property

		' The collection of properties for the smart tag.
		Public Property SearchString() As String
			Get
				Return _pdfHelpProvider.SearchString
			End Get
			Set(ByVal value As String)
				Me.GetPropertyByName("SearchString").SetValue(_pdfHelpProvider, value)
				' It is more efficient to call DesignerActionUIService.Refresh 
				' instead of Control.Invalidate.
				_designerActionUiService.Refresh(Me.Component)
			End Set
		End Property

		' The collection of properties for the smart tag.
		Public Property DocumentationSourceDocument() As String
			Get
				Return _pdfHelpProvider.DocumentationSourceDocument
			End Get
			Set(ByVal value As String)
				Me.GetPropertyByName("DocumentationSourceDocument").SetValue(_pdfHelpProvider, value)
				' It is more efficient to call DesignerActionUIService.Refresh 
				' instead of Control.Invalidate.
				_designerActionUiService.Refresh(Me.Component)
			End Set
		End Property


		''' <summary>
		''' Opens the file with its associated application. Process.Start throws on an empty or
		''' unknown path.
		''' </summary>
		Public Sub OpenDocumentationSourceDocument()
			Process.Start(Me.DocumentationSourceDocument)
		End Sub

		' The method containing the programmatic logic to create the property 
		' items and attach them to the event handlers.
		Public Overrides Function GetSortedActionItems() As DesignerActionItemCollection
			' Item names must match the public property and method names of this class, because
			' the panel binds to them by name.
			Dim actionItems As New DesignerActionItemCollection()

			' Add the header item of the smart tag.
			actionItems.Add(New DesignerActionHeaderItem("PDF HelpProvider Settings", "PdfHelp"))

			' Add property items and attach the property item to the associated method name or property.
			actionItems.Add(New DesignerActionPropertyItem("DocumentationRootPath", "DocumentationRootPath", "PdfHelp", "Defines the folder where all PDF documents will be found within. Can be a relative path to the processes executable. If empty the path of the processes executable will be used."))
			actionItems.Add(New DesignerActionPropertyItem("PdfDocument", "PdfDocument", "PdfHelp", "Defines the main PDF document name for all controls on this form. Should be relative to the DocumentationRootPath."))
			actionItems.Add(New DesignerActionPropertyItem("SearchString", "SearchString", "PdfHelp", "Defines the string which will be searched within the PDF document if the control does not specify an individual SearchString."))

			actionItems.Add(New DesignerActionPropertyItem("DocumentationSourceDocument", "DocumentationSourceDocument", "PdfHelp", "Specifies the full path and name of a file which will be opened from the designer when the documentation source is requested."))
			' False keeps the method in the smart-tag panel only, not as a designer verb in the
			' context menu.
			actionItems.Add(New DesignerActionMethodItem(Me, "OpenDocumentationSourceDocument", "Open the documentations SourceDocument", "PdfHelp", False))

			Return actionItems
		End Function

#End Region

	End Class
End Namespace
