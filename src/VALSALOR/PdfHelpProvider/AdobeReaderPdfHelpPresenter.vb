Namespace Global.VALSALOR.PdfHelpProvider

	''' <summary>
	''' Opens the PDF in Adobe Reader (AcroRd32.exe on the PATH) and searches for the text there.
	''' </summary>
	Public Class AdobeReaderPdfHelpPresenter
		Implements IPdfHelpPresenter

		Public Sub ShowPdf(ByVal pdfFile As System.IO.FileInfo, ByVal searchText As String) Implements IPdfHelpPresenter.ShowPdf
			Dim arguments As String = """" & pdfFile.FullName & """"
			If Not String.IsNullOrEmpty(searchText) Then arguments = "/A ""search=" & searchText & """ " & arguments
			Process.Start("AcroRd32.exe", arguments)
		End Sub
	End Class
End Namespace
