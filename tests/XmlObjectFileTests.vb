Imports System.IO
Imports System.Text
Imports Xunit

Public Class XmlObjectFileTests

    Public Class Order
        Public Property Id As Integer
        Public Property Customer As String
    End Class

    ''' <summary>
    ''' The readers get this encoding, and 'Müller' survives writing and reading back with it.
    ''' </summary>
    Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)

    Private Shared Function NewFile() As String
        Return Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xml")
    End Function

    <Fact>
    Public Sub XmlObjectFile_IsWrittenAndReadBackAndAMissingFileIsReported()
        Dim file = NewFile()
        Dim serializer As New JF_ObjectSerialization_cls
        ' A round trip keeps the number and the umlaut, and ReturnValues reports success. A
        ' missing file returns Nothing with err0101_FileNotFound instead of throwing.
        serializer.WriteToXML_DPNE(New Order With {.Id = 7, .Customer = "Müller"}, file)
        Dim read = serializer.ReadFromXML_DPNE(Of Order)(file, Ansi)
        Assert.Equal({"7", "Müller"}, {read.Id.ToString, read.Customer})
        Assert.True(serializer.ReturnValues.ResultIsEverythingOk)

        Assert.Null(serializer.ReadFromXML_DPNE(Of Order)(file & ".none"))
        Assert.Equal(JF_ErrHandler_cls.Appl_ErrMsg_Enum.err0101_FileNotFound, serializer.ReturnValues.ErrMsg_enum)
        Assert.False(serializer.ReturnValues.ResultIsEverythingOk)
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub XmlObjectFile_OverloadsInvalidCharacterReferencesAndBrokenFiles()
        Dim file = NewFile()
        ' &#x1; is a character reference that XML 1.0 does not allow. The reader still loads the
        ' file and turns it into a blank.
        IO.File.WriteAllText(file, "<?xml version=""1.0""?><Order><Id>3</Id><Customer>a&#x1;b</Customer></Order>", Encoding.ASCII)
        Dim serializer As New JF_ObjectSerialization_cls
        Dim read As Order = Nothing
        Assert.True(serializer.ReadFromXML_DPNE(file, read, Ansi).ResultIsEverythingOk)
        Assert.Equal("a b", read.Customer)
        ' The TimeSpan overload reads the same file.
        Assert.Equal(3, serializer.ReadFromXML_DPNE(Of Order)(file, TimeSpan.FromSeconds(1)).Id)

        ' On writing, characters 11 and &H1F become blanks, while tab and line feed are kept.
        serializer.WriteToXML_DPNE(New Order With {.Customer = "a" & ChrW(11) & "b" & ChrW(&H1F) & "c" & vbTab & "d" & vbLf & "e"}, file)
        Assert.Equal("a b c" & vbTab & "d" & vbLf & "e", serializer.ReadFromXML_DPNE(Of Order)(file).Customer)

        ' Text that is not XML returns Nothing, sets ExUp and names the file in ExMsg.
        IO.File.WriteAllText(file, "not xml")
        Assert.Null(serializer.ReadFromXML_DPNE(Of Order)(file))
        Assert.True(serializer.ReturnValues.ExUp)
        Assert.Equal("reading XML File:" & file, serializer.ReturnValues.ExMsg)
        IO.File.Delete(file)

        ' ResetToDefaultValues clears the previous error before the write below. That write
        ' targets a folder that does not exist, so it fails with ExUp set.
        serializer.ResetToDefaultValues()
        serializer.WriteToXML_DPNE(New Order, Path.Combine(file, "none", "x.xml"), TimeSpan.FromMilliseconds(50))
        Assert.True(serializer.ReturnValues.ExUp)
        Assert.StartsWith("writing XML_File:", serializer.ReturnValues.ExMsg)
        ' toStringConvert returns the XML as text and keeps the non-ASCII letters.
        Dim text = serializer.toStringConvert(New Order With {.Id = 7, .Customer = "Jürgen Müßig"})
        Assert.Contains("<Id>7</Id>", text)
        Assert.Contains("<Customer>Jürgen Müßig</Customer>", text)
    End Sub

End Class
