Option Compare Text
Option Explicit On 

Imports VALSALOR.Tools.JF_ToolsFile


Namespace JF_Ora

    ''' <summary>
    ''' <para>Item with the data related to a TNS entry</para>
    ''' </summary>
    Public Class TnsItem_cls
        ''' <summary> The TNS connect name</summary>
        Private TnsName_lp As String

        ''' <summary> The TNS connection string</summary>
        Private TnsConnection_lp As String

        ''' <summary> Sucessful parse</summary>
        Private TnsItemParseOK_lp As Boolean
        ''' <summary>Creates and initializes an instance of the <see cref="TnsItem_cls "/> class.</summary>
        Public Sub New()
            RestetToDefaultValue()
        End Sub

        ''' <summary>Reset to default values</summary>
        Public Sub RestetToDefaultValue()
            TnsName = ""
            TnsConnection = ""
            TnsItemParseOK = False
        End Sub

        ''' <summary>Gets, Sets the TNS connect name</summary>
        Public Property TnsName() As String
            Get
                Return TnsName_lp
            End Get
            Set
                TnsName_lp = Value
            End Set
        End Property

        ''' <summary>Gets, Sets The TNS connection string</summary>
        Public Property TnsConnection() As String
            Get
                Return TnsConnection_lp
            End Get
            Set
                TnsConnection_lp = Value
            End Set
        End Property


        ''' <summary>Gets, Sets sucessful parse</summary>
        Public Property TnsItemParseOK() As Boolean
            Get
                Return TnsItemParseOK_lp
            End Get
            Set
                TnsItemParseOK_lp = Value
            End Set
        End Property

        ''' <summary>String representation of a TnsItem_cls object</summary>
        Public Overrides Function ToString() As String
            Return "TnsName:[" + TnsName + "] ParseOk:[" + TnsItemParseOK.ToString + "] Connection:[" + TnsConnection + "]"
        End Function

    End Class

    ''' <summary>
    ''' <para> Class to hadle a tnamnames.ora file</para>
    ''' <para>e.g. read, write</para>
    ''' <para>Reference:http://www.dba-oracle.com/oracle_tips_tnsnames_sample.htm </para>
    ''' </summary>
    Public Class TnsNamesOra_cls
        ''' <summary> List of TNS items</summary>
        Private TnsItems_lp As New Collections.Generic.List(Of TnsItem_cls)
        ''' <summary>
        ''' list of TnsItem item object
        ''' </summary>
        ''' <value>JF_FileProcessing list of text strings.</value>
        ''' <returns>string representation </returns>
        Public Property TnsItems() As Collections.Generic.List(Of TnsItem_cls)
            Get
                Return TnsItems_lp
            End Get
            Set(value As Collections.Generic.List(Of TnsItem_cls) )
                TnsItems_lp = value
            End Set
        End Property

        ''' <summary> Get a TnsItem_clsbased on the TnsItem name search for or return an empty item if not found </summary>
        Public Function TnsItem(ByVal TnsItem_NameSearchFor_p As String) As TnsItem_cls
            Dim TnsItem_toReturn As New TnsItem_cls

            For Each TnsItem_tmp As TnsItem_cls In TnsItems
                If TnsItem_tmp.TnsName = TnsItem_NameSearchFor_p Then
                    TnsItem_toReturn = TnsItem_tmp
                    Exit For
                End If
            Next
            If Not TnsItem_toReturn.TnsItemParseOK Then
                TnsItem_toReturn.TnsName = TnsItem_NameSearchFor_p
            End If

            Return TnsItem_toReturn
        End Function

        ''' <summary>Get a TnsItem_cls copy  based on TnsItem_Name_p to TnsItem_Obj_p based on the TnsItem name search for </summary>
        Public Function TnsItemCopy(ByVal TnsItem_Name_p As String, ByRef TnsItem_Obj_p As TnsItem_cls) As Boolean
            Dim TnsItem_tmp As TnsItem_cls = TnsItem(TnsItem_Name_p)

            With TnsItem_Obj_p
                .RestetToDefaultValue()
                .TnsName = TnsItem_tmp.TnsName
                .TnsConnection = TnsItem_tmp.TnsConnection
                .TnsItemParseOK = TnsItem_tmp.TnsItemParseOK
            End With
            Return TnsItem_tmp.TnsItemParseOK
        End Function

        ''' <summary> tnsnames.ora DPNE</summary>
        Public Property tnsNames_Ora_DPNE() As String
            Set
                tnsNames_Ora_JF_FileProcessing_Obj.FileDef.File_DPNE = Value
                TnsItemsParse()
            End Set
            Get
                Return tnsNames_Ora_JF_FileProcessing_Obj.FileDef.File_DPNE
            End Get

        End Property
        ''' <summary> tnsnames.ora JF_FileProcessing object</summary>
        Private tnsNames_Ora_JF_FileProcessing_Obj As New JF_FileProcessing_cls("")

        ''' <summary>Creates and initializes an instance of the <see cref="TnsNamesOra_cls "/> class.</summary>
        ''' <param name="tnsNames_Ora_DPNE_p">The tns names_ ora_ DPNE_p.</param>
        Public Sub New(ByVal tnsNames_Ora_DPNE_p As String)

            tnsNames_Ora_DPNE = tnsNames_Ora_DPNE_p
        End Sub

        ''' <summary> Parse TnsItems</summary>
        Public Sub TnsItemsParse()
            Dim ParOpen As Integer = 0
            Dim ParClos As Integer = 0
            Dim ParSearchName As Boolean = True
            Dim ParToSearchToEndOfLine As Boolean = False


            Dim TnsItemIndex As Integer = -1
            TnsItems.Clear()
            tnsNames_Ora_JF_FileProcessing_Obj.FileReadAllText()
            With tnsNames_Ora_JF_FileProcessing_Obj
                For Each line As String In .ListOfString_LinesWithOutEmpty_TextLines
                    If line.Trim.StartsWith("#") Then
                        Continue For
                    End If
                    If ParSearchName Then
                        ' TC8wx =
                        '   (DESCRIPTION_LIST =
                        If line.Trim.EndsWith("=") Then
                            TnsItemIndex += 1
                            TnsItems.Add(New TnsItem_cls)
                            TnsItems(TnsItemIndex).TnsName = line.Trim(" "c, "="c)
                            TnsItems(TnsItemIndex).TnsConnection = ""
                            ParSearchName = False
                            ParToSearchToEndOfLine = True
                        End If
                    ElseIf ParToSearchToEndOfLine Then

                        For Index As Integer = 0 To line.Length - 1
                            If line(Index) = "("c Then ParOpen += 1
                            If line(Index) = ")"c Then ParClos += 1
                        Next
                        TnsItems(TnsItemIndex).TnsConnection += line.Trim.Replace(" ", "")
                        If ParOpen = ParClos Then
                            TnsItems(TnsItemIndex).TnsItemParseOK = True
                            ParOpen = 0
                            ParClos = 0
                            ParSearchName = True
                            ParToSearchToEndOfLine = False
                        End If
                    End If

                Next
            End With
        End Sub
        ''' <summary> </summary>
        Public Sub test()
            Dim TnsItemToGet As New TnsItem_cls
            Call TnsItemCopy("tc8wx", TnsItemToGet)
            For Each TnsItemTmp As TnsItem_cls In TnsItems
            Next


        End Sub
    End Class

End Namespace
