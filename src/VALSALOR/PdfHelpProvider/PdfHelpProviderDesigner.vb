' Gives PdfHelpProvider its designer smart tag. ActionLists builds a collection holding one
' PdfHelpProviderActionList for the component on first access and returns that same collection
' afterwards.
Imports VALSALOR.Tools
Imports System.Security.Permissions
Imports System.ComponentModel.Design
Namespace Global.VALSALOR.PdfHelpProvider

	<PermissionSet(SecurityAction.Demand, Name:="FullTrust")> _
	Public Class PdfHelpProviderDesigner
		Inherits ComponentDesigner

		Private _actionLists As DesignerActionListCollection

		Public Overrides ReadOnly Property ActionLists() As DesignerActionListCollection
			Get
				If _actionLists Is Nothing Then
					_actionLists = New DesignerActionListCollection()
					_actionLists.Add(New PdfHelpProviderActionList(Me.Component))
				End If
				Return _actionLists
			End Get
		End Property

	End Class
End Namespace
