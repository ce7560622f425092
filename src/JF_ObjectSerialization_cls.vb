' Turns objects into XML files or strings with XmlSerializer and reads XML files back into typed
' objects. Read and write failures are not thrown but recorded in the shared ReturnValues object,
' which a successful read resets to ok and a successful write leaves as it was. Reading passes the
' file text through ReplaceInvalidCharsinXml first, replacing control character references before
' deserializing from memory. Reading defaults to Encoding.Default, while writing and string
' conversion default to code page 1252.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text
Imports System.IO
Imports System.Math
Imports NLog

Public Class JF_ObjectSerialization_cls

   Private ReturnValues_Obj As New JF_Return_cls
   Property ReturnValues As JF_Return_cls
      Get
         Return Me.ReturnValues_Obj
      End Get
      Set(value As JF_Return_cls)
         Me.ReturnValues_Obj = value
      End Set
   End Property

   Public Sub ResetToDefaultValues()
      ReturnValues.ResetToDefaultValues()
   End Sub

   Public Function ReadFromXML_DPNE(Of T)(XMLFile_DPNE_p As String,
                                          ByRef Obj_p As T,
                                          Optional encoding_p As Text.Encoding = Nothing,
                                          Optional timeout_p As TimeSpan? = Nothing) As JF_Return_cls
      If encoding_p Is Nothing Then encoding_p = Text.Encoding.Default

      ' On failure the inner overload returns the default of T, so Obj_p is overwritten; callers
      ' check the returned ReturnValues to tell failure from an empty result.
      Obj_p = Me.ReadFromXML_DPNE(Of T)(XMLFile_DPNE_p, encoding_p, timeout_p)
      Return Me.ReturnValues
   End Function

   Public Function ReadFromXML_DPNE(Of T)(XMLFile_DPNE As String, Optional timeout As TimeSpan? = Nothing) As T
      Return Me.ReadFromXML_DPNE(Of T)(XMLFile_DPNE, Encoding.Default, timeout)
   End Function

   ''' <summary>
   ''' read the file from the str with encoding encoding
   ''' remove the invalid characters &x0006;
   ''' deserialzise to generic obj
   ''' </summary>
   ''' <param name="XMLFile_DPNE_p"></param>
   ''' <param name="encoding"></param>
   ''' <returns></returns>
   Public Function ReadFromXML_DPNE(Of T)(XMLFile_DPNE_p As String, encoding As Text.Encoding, Optional timeout As TimeSpan? = Nothing) As T

      ReadFromXML_DPNE = Nothing
      Try
         If File.Exists(XMLFile_DPNE_p) = False Then
            ReturnValues.ErrMsg_enum = JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0101_FileNotFound
            ReturnValues.ErrMsg = "fnf:" & XMLFile_DPNE_p
            ' Return Nothing yields the default of T, so for value types the result cannot show
            ' failure; ReturnValues holds the status.
            Return Nothing
         End If
         Dim ReadFromXML_DPNE_local As T
         Dim ser As New XmlSerializer(GetType(T))
         Using FileStream As FileStream = JF_ToolsFile.FileStreamGet(XMLFile_DPNE_p, FileMode.Open, FileAccess.Read, FileShare.Read, timeout)
            Using StreamR As StreamReader = New StreamReader(FileStream, encoding)
               'creat memory stream for replaced text
               Using ReplMemoryStream As MemoryStream = ReplaceInvalidCharsinXml(StreamR, encoding)
                  ReadFromXML_DPNE_local = ser.Deserialize(ReplMemoryStream)
               End Using

            End Using
         End Using
         ' Runs only after deserialization succeeded, so the status left by an earlier failed call
         ' is cleared only then.
         Me.ReturnValues.ResetResultValuesToOk()
         Return ReadFromXML_DPNE_local
      Catch ex As Exception
         Me.ReturnValues.Ex = ex
         Me.ReturnValues.ExMsg = $"reading XML File:{XMLFile_DPNE_p}"
      End Try
   End Function

   ''' <summary>
   ''' The hex "HH" is replaced with a space by the following logic :
   ''' &#xHH;
   ''' </summary>
   ''' <param name="orgFileStream_p"></param>
   ''' <param name="encoding"></param>
   ''' <returns></returns>
   Function ReplaceInvalidCharsinXml(orgFileStream_p As StreamReader, encoding As System.Text.Encoding) As MemoryStream
      Dim memStream_p As New MemoryStream()
      ' The writer is left undisposed because disposing it would also close the memory stream
      ' returned to the caller.
      Dim StreamW = New StreamWriter(memStream_p, encoding)
      Dim orgTextStr As String = orgFileStream_p.ReadToEnd
      orgTextStr = orgTextStr.Replace(ChrW(1), " "c)

      For I = 0 To &H20
         ' Hex gives uppercase digits without leading zeros, so for 6 the matched text is &#x6;
         ' and for 31 it is &#x1F;; forms such as &#x06; or &#x1f; stay as they are.
         orgTextStr = orgTextStr.Replace("&#x" & Hex(I) & ";", " ")
      Next

      StreamW.Write(orgTextStr)
      StreamW.Flush()
      ' Rewinding lets the deserializer read from the start of the replaced text.
      memStream_p.Seek(0, SeekOrigin.Begin)

      Return memStream_p
   End Function


   Public Sub WriteToXML_DPNE(ObjectToSerialize_p As Object, XMLFile_DPNE_p As String, Optional timeout As TimeSpan? = Nothing)
      Me.WriteToXML_DPNE(ObjectToSerialize_p, XMLFile_DPNE_p, Text.Encoding.GetEncoding(1252), timeout)
   End Sub

   Public Sub WriteToXML_DPNE(ObjectToSerialize_p As Object, XMLFile_DPNE_p As String, encoding_p As Text.Encoding, Optional timeout_p As TimeSpan? = Nothing)
      Try
         Dim writer As New XmlSerializer(ObjectToSerialize_p.GetType)
         ' FileMode.Create truncates an existing file, and FileShare.None keeps others from
         ' opening it while it is written.
         Using FileStream As FileStream = JF_ToolsFile.FileStreamGet(XMLFile_DPNE_p, FileMode.Create, FileAccess.Write, FileShare.None, timeout_p)
            Using StreamW As StreamWriter = New StreamWriter(FileStream, encoding_p)
               writer.Serialize(StreamW, ObjectToSerialize_p)
               StreamW.Close()
            End Using
         End Using
      Catch ex As Exception
         Me.ReturnValues.Ex = ex
         Me.ReturnValues.ExMsg = "writing XML_File:" & XMLFile_DPNE_p
      End Try
   End Sub

   Public Function toStringConvert(ObjectToSerialize As Object) As String
      Return toStringConvert(ObjectToSerialize:=ObjectToSerialize, encoding:=Text.Encoding.GetEncoding(1252))
   End Function

   Public Function toStringConvert(ObjectToSerialize As Object, encoding As Text.Encoding) As String
      Dim writer As New XmlSerializer(ObjectToSerialize.GetType)
      Dim memStream_p As New MemoryStream
      Dim StreamW As New StreamWriter(memStream_p, encoding)
      writer.Serialize(StreamW, ObjectToSerialize)
      StreamW.Flush()

      Dim StreamR As New StreamReader(memStream_p, encoding)
      ' The memory stream was left at its end by the writes, so it is rewound before reading the
      ' serialized text back; exceptions from serialization reach the caller, unlike in the file
      ' methods.
      StreamR.BaseStream.Seek(0, SeekOrigin.Begin)
      Return StreamR.ReadToEnd
   End Function


#Region "class for old code"


#End Region '"class for old code"


End Class
