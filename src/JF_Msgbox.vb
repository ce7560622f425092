' Wraps the Visual Basic MsgBox call so that every dialog title begins with an application prefix
' and, when no title is given, is taken from the message text. Title, text, style and the last
' result are kept as instance state; show overwrites text, title and style on each call before
' displaying the box.
Option Compare Text


Public Class JF_Msgbox
   Private ApplTitleStartWith_lp As String
   Private MsgBoxTitel_lp As String
   Private MsgBoxText_lcls As String
   Private MsgBoxStyle_lcls As MsgBoxStyle
   Private MsgBoxResult_lcls As MsgBoxResult

   Public Sub New(ApplTitleStartWith_inStr As String)
      Me.Reset()
      Me.ApplTitleStartWith = ApplTitleStartWith_inStr
   End Sub

   Property ApplTitleStartWith As String
      Get
         Return ApplTitleStartWith_lp
      End Get
      Set(value As String)
         ApplTitleStartWith_lp = value
      End Set
   End Property

   Property MsgBoxTitel As String
      Get
         If MsgBoxTitel_lp = "" Then
            ' The derived title is stored, so it stays fixed on later reads until Reset or a new
            ' title is set; line breaks become .. -> in the returned title.
            MsgBoxTitel_lp = Left(MsgBoxText, 60)
         End If
         Return (ApplTitleStartWith & " " & MsgBoxTitel_lp).Replace(vbCrLf, ".. ->")
      End Get
      Set(value As String)
         MsgBoxTitel_lp = value
      End Set
   End Property

   Property MsgBoxText As String
      Get
         Return MsgBoxText_lcls
      End Get
      Set(value As String)
         MsgBoxText_lcls = value
      End Set
   End Property

   Property MsgBoxText_With_Reset As String
      Get
         Return MsgBoxText
      End Get
      Set(value As String)
         ' Clears title and style first so a previously derived title is not reused for the new
         ' text.
         Reset()
         MsgBoxText = value
      End Set
   End Property

   Property MsgBoxStyle As MsgBoxStyle
      Get
         Return MsgBoxStyle_lcls
      End Get
      Set(value As MsgBoxStyle)
         MsgBoxStyle_lcls = value
      End Set
   End Property

   Property MsgBoxResult As MsgBoxResult
      Get
         Return MsgBoxResult_lcls
      End Get
      Set(value As MsgBoxResult)
         MsgBoxResult_lcls = value
      End Set
   End Property

   Public Sub Reset()
      MsgBoxTitel = ""
      MsgBoxText = ""
      MsgBoxStyle = MsgBoxStyle.Information
   End Sub

   Function show(Optional MsgBoxText_instr As String = "",
                 Optional MsgBoxStyle_in As MsgBoxStyle = MsgBoxStyle.OkOnly,
                 Optional MsgBoxTitel_instr As String = "") As MsgBoxResult

      Me.MsgBoxText = MsgBoxText_instr
      ' An empty title argument makes the getter derive the title from the text just set.
      Me.MsgBoxTitel = MsgBoxTitel_instr
      Me.MsgBoxStyle = MsgBoxStyle_in

      Me.MsgBoxResult = MsgBox(Me.MsgBoxText, Me.MsgBoxStyle, Me.MsgBoxTitel)

      Return Me.MsgBoxResult
   End Function
End Class
