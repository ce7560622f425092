Option Explicit On 


Public Class JF_ToolsList

    ''' <summary>Return string with a separator string</summary>
    Public Shared Function ListOfStringAsString(ByVal StringList As Collections.Generic.List(Of String), ByVal SepString As String) As String
        Dim Item As String
        Dim ListOfStringAsString_Res As String = ""
        If Not StringList Is Nothing AndAlso StringList.Count > 0 Then
            For Each Item In StringList
                ListOfStringAsString_Res = ListOfStringAsString_Res + Item + SepString
            Next
            ListOfStringAsString_Res = ListOfStringAsString_Res.Substring(0, (ListOfStringAsString_Res.Length - SepString.Length))
        End If
        Return ListOfStringAsString_Res
    End Function


    ''' <summary>
    ''' <para>INC_cls is a C type iterator I++, I=1 to N</para>
    ''' <para>INC_cls  Statment message like (8/100)</para>
    ''' <para>Can be used to keep track of processed items.</para>
    ''' </summary>
    Public Class INC_cls
        ''' <summary>Iterator value</summary>
        Public I As Integer

        ''' <summary>N short for NUM_lp => Total Number of items</summary>
        Private N_lp As Integer
        ''' <summary>N short for NStrLength_lp => Length of N as string</summary>
        Private NStrLength_lp As Integer

        ''' <summary>Number of successfull processed items</summary>
        Private _N_Ok As Integer

        ''' <summary>Number of processed items with warning</summary>
        Private _N_WRN As Integer

        ''' <summary>Number of processed items with error</summary>
        Private _N_ERR As Integer

        ''' <summary>Creates and initializes an instance of the <see cref="INC_cls "/> class.</summary>
        Public Sub New()
            ResetToDefaultValue()
        End Sub
        ''' <summary>
        ''' Creates instance
        ''' </summary>
        ''' <param name="N_p">The n_p.</param>
        Public Sub New(ByVal N_p As Integer)
            ResetToDefaultValue()
            N = N_p
        End Sub
        ''' <summary>
        ''' Creates instance
        ''' </summary>
        ''' <param name="N_p">The n_p.</param>
        ''' <param name="I_p">The i_p.</param>
        Public Sub New(ByVal N_p As Integer, ByVal I_p As Integer)
            ResetToDefaultValue()
            N = N_p
            I = I_p
        End Sub
        ''' <summary>Gets, Sets the N Number of elements</summary>
        Public Sub ResetToDefaultValue()
            I = 0
            N = 0
        End Sub
        ''' <summary>Gets, Sets the N Number of elements</summary>
        Public Overloads Property N() As Integer
            Get
                Return N_lp
            End Get
            Set
                If N_lp <> Value Then
                    NStrLength_lp = Value.ToString.Length
                End If
                N_lp = Value
            End Set
        End Property
        ''' <summary>Increment I iterator with Iincr_P</summary>
        Public Sub Iincr(Optional ByVal Iincr_P As Integer = 1)
            I += Iincr_P
        End Sub

        ''' <summary>Gets, Sets the N_Ok Number of processed items</summary>
        Public Property N_Ok() As Integer
            Get
                Return _N_Ok
            End Get
            Set(Value As Integer)
                _N_Ok = Value
            End Set
        End Property
        ''' <summary>Gets, Sets the N_WRN Number of processed items with warning</summary>
        Public Property N_WRN() As Integer
            Get
                Return _N_WRN
            End Get
            Set(Value As Integer)
                _N_WRN = Value
            End Set
        End Property
        ''' <summary>Gets, Sets the N_Ok Number of processed items with error</summary>
        Public Property N_ERR() As Integer
            Get
                Return _N_ERR
            End Get
            Set(Value As Integer)
                _N_ERR = Value
            End Set
        End Property
        ''' <summary>Return  Statment message like (8/100/92.3%) with Brakets_L_p</summary>
        Public Function StatMsg(Brakets_L_p As Char) As String
            Return StatMsg(Brakets_L_p, False)
        End Function


        ''' <summary>Return  Statment message like (8/100/92.3%) with postfix info if = true</summary>
        Public Function StatMsg(PercentagesInfo_p As Boolean) As String
            Return StatMsg("("c, PercentagesInfo_p)
        End Function
        ''' <summary>Return  Statment message like (8/100)</summary>
        Public Function StatMsg() As String
            Return StatMsg("("c, False)
        End Function
        ''' <summary>Return  Statment message like (8/100/92.3%) with postfix info and Brakets if = true</summary>
        Public Function StatMsg(Brakets_L_p As Char, PercentagesInfo_p As Boolean) As String
            Dim Brakets_R_lp As String

            Select Case Brakets_L_p
                Case "("c
                    Brakets_R_lp = ")"
                Case "{"c
                    Brakets_R_lp = "}"
                Case "["c
                    Brakets_R_lp = "]"
                Case "'"c
                    Brakets_R_lp = "'"
                Case """"c
                    Brakets_R_lp = """"
                Case Else
                    Brakets_R_lp = ""
            End Select


            Dim StatMsg_res As String = If(Brakets_R_lp = "", "", Brakets_L_p)

            StatMsg_res += I.ToString.PadLeft(NStrLength_lp) + "/"
            StatMsg_res += N.ToString.PadLeft(NStrLength_lp)
            If PercentagesInfo_p Then
                StatMsg_res += String.Format("/{0,5:F1}%", (I / N * 100))
            End If

            StatMsg_res += Brakets_R_lp
            Return StatMsg_res
        End Function
        ''' <summary>Return  Statment message like (8/100)</summary>
        Public Overrides Function ToString() As String
            Return StatMsg()
        End Function
    End Class

End Class
