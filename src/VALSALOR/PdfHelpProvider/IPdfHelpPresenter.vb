Namespace Global.VALSALOR.PdfHelpProvider

	''' <summary>
	''' Shows a PDF document at a search text.
	''' </summary>
	Public Interface IPdfHelpPresenter
		Sub ShowPdf(ByVal pdfFile As System.IO.FileInfo, ByVal searchText As String)
	End Interface
End Namespace
