Option Compare Text
Imports System.ComponentModel
Imports System.Windows.Forms
''' <summary>
''' Stores and restores control sizes, positions and contents per user under
''' HKEY_CURRENT_USER\Software\[MyApplBase_PP]\[MyAppl_TitleLong]\[MyAppl_WorkInstanceNameFull].
''' Changing any of these values moves all stored settings to another key.
''' </summary>
Public Class JF_GUIfrmTools

#Region "Definitionen"
#Region "Default Werte für Public Properties"
    ''' <summary>
    ''' Basisstruktur hinter Solution. Pfad bis zum Solution-Ordner
    ''' </summary>
    Public Property MySolutionBase_PP As String = "JobManagerV3"
    ''' <summary>
    '''  Standartwert für den  langen Titel der Application
    ''' </summary>
    Public Property MyAppl_TitleLong As String = ""

    ''' <summary>
    ''' Standartwert für den  kurzen Titel der Application
    ''' </summary>
    Public Property MyAppl_TitleShort As String = ""

#End Region

#Region "Default Werte für interne Variablen"
    ''' <summary>
    ''' ProcessID, falls nicht anders programmiert - Setmethode
    ''' </summary>
    Private MyAppl_ProcessID_default As String = My.Computer.Name & "_" & JF_ToolsFile.DateTimeCompact(Now, JF_ToolsFile.DateTimeFormat_enum.Format_YYMMDDHMS)

#End Region

#End Region

#Region "New"

    ''' <summary>
    ''' New-Methode
    ''' </summary>
    Public Sub New(ByVal MyAppl_TitleLong_p As String, ByVal MyAppl_TitleShort_p As String, ByVal MyAppl_WorkInstanceNameFull_p As String)

        ' An empty or Nothing work instance name falls back to "Development_WorkInst_DesignTime"
        ' in the getter. That name becomes the last part of the registry path.
        MyAppl_TitleLong = MyAppl_TitleLong_p
        MyAppl_TitleShort = MyAppl_TitleShort_p
        MyAppl_WorkInstanceNameFull = MyAppl_WorkInstanceNameFull_p
    End Sub

#End Region

#Region "Control_Save_Methoden"
    ''' <summary>
    ''' Gibt die Parameter Höhe und Breite an die Regestry zurück oder lädt diese aus der Regestry - für das übergebene Control_p.
    ''' </summary>
    Public Sub ControlOrg_WidthHeight(LoadOrSave_p As LoadOrSave_Action,
                                      Control_p As Control,
                                      Optional ByVal Control_NameExtend_p As String = "")

        'Übergabeparameter Nr.1: Beinhaltet, ob es sich um einen Laden (LoadOrSave_Action.UserDefaultLoad) oder Speichern (LoadOrSave_Action.UserDefaultSave)-Vorgang handelt
        ControlOrg_Height(LoadOrSave_p, Control_p, Control_NameExtend_p)

        'Übergabeparameter Nr.2: Beinhaltet die die Referenz auf das Control
        ControlOrg_Width(LoadOrSave_p, Control_p, Control_NameExtend_p)

    End Sub
    ''' <summary>
    ''' Size is applied before position. The checks in ControlOrg_PosLeft and ControlOrg_PosTop look
    ''' only at the stored coordinate and the screen sizes, never at the control's size.
    ''' </summary>
    Public Sub ControlOrg_WidthHeight_XYPos(LoadOrSave_p As LoadOrSave_Action,
                                            Control_p As Control,
                                            Optional ByVal Control_NameExtend_p As String = "")

        'Übergabeparameter Nr.1: Beinhaltet, ob es sich um einen Laden (LoadOrSave_Action.UserDefaultLoad) oder Speichern (LoadOrSave_Action.UserDefaultSave)-Vorgang handelt
        ControlOrg_Height(LoadOrSave_p, Control_p, Control_NameExtend_p)

        'Übergabeparameter Nr.2: Beinhaltet die die Referenz auf das Control
        ControlOrg_Width(LoadOrSave_p, Control_p, Control_NameExtend_p)

        Call ControlOrg_PosLeft(LoadOrSave_p, Control_p, Control_NameExtend_p)
        Call ControlOrg_PosTop(LoadOrSave_p, Control_p, Control_NameExtend_p)

    End Sub
    ''' <summary>
    ''' Gibt die linke Position an die Regestry zurück oder lädt diese aus der Regestry - für das übergebene Control_p.
    ''' Sorgt zusätzlich dafür, daß das Fenster nicht über den Bildschirm ragt.
    ''' </summary>
    ''' <param name="Control_NameExtend_p">Gibt eine Präfix um den Steuerelementnamen mit einzubeziehen</param>
    Public Sub ControlOrg_PosLeft(LoadOrSave_Action_p As LoadOrSave_Action, Control_p As Control,
                                  Optional ByVal Control_NameExtend_p As String = "")

        ' The key is "[extension]__[name]_Control_PosLeft", for example
        ' "Main__Grid_Control_PosLeft". The height key puts the extension after the name, so
        ' changing either format orphans the values already stored.
        Dim CtrName_lv As String = Control_p.Name

        If Control_NameExtend_p <> "" Then
            'Name des Controls mit zusätzlichen Namen erweitern um eindeutigen Control-Namen zu erhalten
            CtrName_lv = Control_NameExtend_p & "__" & CtrName_lv
        End If

        'Eindeutig machen, damit überhaupt und eindeutig gesetzt werden kann
        CtrName_lv = CtrName_lv & "_Control_PosLeft"

        Select Case LoadOrSave_Action_p
            ' A missing value converts from Nothing to 0, so the left edge lands at 0. A stored
            ' value that is not numeric makes CType throw, and nothing here catches it.
            Case LoadOrSave_Action.UserDefaultLoad
                'NeuePos als Variable (Veränderbar)
                Dim NewPos_lv As Integer = CType(MyApplSoftwareRegKey.GetValue(CtrName_lv), Integer)

                ' The limit is the sum of all working-area widths. With 1920 + 1280 = 3200, a
                ' stored left of 3150 gives 3250 >= 3200 and is reset to 0.
                If NewPos_lv + 100 >= ScreenInfoXMax() Then
                    'Fall vermeiden, daß Fenster über Bildschirmrand hinausragt; Fenster auf Position 0 setzen, wo es immer gesehen wird
                    NewPos_lv = 0
                End If

                'Bildschirmkoord immer positiv
                Control_p.Left = Math.Max(NewPos_lv, 0)
            Case LoadOrSave_Action.UserDefaultSave
                ' Negative values are saved as they are and only clamped on load.
                MyApplSoftwareRegKey.SetValue(CtrName_lv, Control_p.Left)
        End Select

    End Sub

    Public Sub ControlOrg_PosTop(LoadOrSave_Action_p As LoadOrSave_Action, Control_p As Control,
                                 Optional ByVal Control_NameExtend_p As String = "")

        ' The key is "[extension]__[name]_Control_PosTop", in the same order as the left-position
        ' key.
        Dim CtrName_lv As String = Control_p.Name

        If Control_NameExtend_p <> "" Then
            'Name des Controls mit zusätzlichen Namen erweitern um eindeutigen Control-Namen zu erhalten
            CtrName_lv = Control_NameExtend_p & "__" & CtrName_lv
        End If

        'Eindeutig machen, damit überhaupt und eindeutig gesetzt werden kann
        CtrName_lv = CtrName_lv & "_Control_PosTop"

        Select Case LoadOrSave_Action_p
            Case LoadOrSave_Action.UserDefaultLoad
                'NeuePos als Variable (Veränderbar)
                Dim NewPos_lv As Integer = CType(MyApplSoftwareRegKey.GetValue(CtrName_lv), Integer)

                ' The limit is the smallest working-area height. With heights 1040 and 760, a
                ' stored top of 700 gives 800 >= 760 and is reset to 0.
                If NewPos_lv + 100 >= ScreenInfoYminHeightOfallScreens() Then
                    'Fall vermeiden, daß Fenster über Bildschirmrand hinausragt; Fenster darf max. die Höhe des kleinsten Monitors bekommen


                    'Prüfung, daß das fenster immer als Ganzes dargestellt wird
                    '--------------------------------------------------------
                    NewPos_lv = 0
                End If
                'Bildschirmkoord immer positiv
                Control_p.Top = Math.Max(NewPos_lv, 0)
            Case LoadOrSave_Action.UserDefaultSave
                ' Unlike the left position, the top is clamped to 0 before it is saved.
                MyApplSoftwareRegKey.SetValue(CtrName_lv, Math.Max(Control_p.Top, 0))
        End Select

    End Sub
    ''' <summary>
    ''' Adds up the working-area widths, for example 1920 + 1280 = 3200. Screen arrangement is
    ''' ignored, so screens stacked vertically still count as side by side.
    ''' </summary>
    Private Function ScreenInfoXMax() As Integer
        Dim Screen_lv() As Screen
        Dim Counter_lv As Integer
        Dim WidthMax_lv As Integer = 0
        Screen_lv = Screen.AllScreens
        For Counter_lv = 0 To Screen_lv.GetUpperBound(0)
            WidthMax_lv = WidthMax_lv + Screen_lv(Counter_lv).WorkingArea.Size.Width
        Next

        Return WidthMax_lv
    End Function

    Private Function ScreenInfoYminHeightOfallScreens() As Integer
        Dim Screen_lv() As Screen
        Dim Counter_lv As Integer
        Dim HeightMin_lv As Integer = 0

        Screen_lv = Screen.AllScreens

        ' Starting from the first screen instead of 0 keeps Math.Min from always returning 0.
        HeightMin_lv = Screen_lv(0).WorkingArea.Size.Height

        For Counter_lv = 0 To Screen_lv.GetUpperBound(0)
            HeightMin_lv = Math.Min(HeightMin_lv, Screen_lv(Counter_lv).WorkingArea.Size.Height)
        Next

        Return HeightMin_lv
    End Function

    ''' <summary>
    ''' Returns the stored string on load, or ValueDefault when the entry is missing or empty. Any
    ''' registry error is swallowed.
    ''' </summary>
    Public Function VarOrg_SaveRestore_Value(doLoadOrSave As LoadOrSave_Action, VarName As String, ValueToSaveInRegestry As String, ValueDefault As String) As String

        Dim CtrName_lv As String
        Dim RetValue_lv As String = ""

        CtrName_lv = VarName

        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad
                    ' A missing entry yields Nothing, and ToString then throws. The Catch swallows
                    ' it, and the value falls back to ValueDefault below.
                    RetValue_lv = MyApplSoftwareRegKey.GetValue(CtrName_lv).ToString
                Case LoadOrSave_Action.UserDefaultSave
                    Call MyApplSoftwareRegKey.SetValue(CtrName_lv, ValueToSaveInRegestry)
            End Select
        Catch ex As Exception
        End Try

        ' After a save RetValue_lv is still "", so a save call always returns ValueDefault.
        If RetValue_lv = "" Then
            'Dann ist der Eintrag leer oder noch gar nicht vorhanden
            RetValue_lv = ValueDefault
        End If

        Return RetValue_lv

    End Function

#Region "Speichert und Lädt den Textinhalt"
    ''' <summary>
    ''' The key is "[name]_Control_Text". A missing entry throws, the exception is swallowed, and
    ''' the control keeps its current text.
    ''' </summary>
    Public Sub ControlOrg_SaveRestore_WinControl(doLoadOrSave As LoadOrSave_Action, Control_in As Control)

        Dim CtrName_lv As String

        CtrName_lv = Control_in.Name & "_Control_Text"

        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad
                    Control_in.Text = MyApplSoftwareRegKey.GetValue(CtrName_lv).ToString
                Case LoadOrSave_Action.UserDefaultSave
                    Call MyApplSoftwareRegKey.SetValue(CtrName_lv, Control_in.Text)
            End Select
        Catch ex As Exception
            'Nothing to do
        End Try

    End Sub

    ''' <summary>
    ''' This key format matches ControlOrg_SaveRestore_WinControl and
    ''' ControlOrg_SaveRestore_ToolStripMenuItem. Items with the same name in these three methods
    ''' share one registry value.
    ''' </summary>
    Public Sub ControlOrg_SaveRestore_WinControl_ToolStripComboBox(doLoadOrSave As LoadOrSave_Action, Control_in As ToolStripComboBox)

        Dim CtrName_lv As String

        CtrName_lv = Control_in.Name & "_Control_Text"

        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad
                    Control_in.Text = MyApplSoftwareRegKey.GetValue(CtrName_lv).ToString
                Case LoadOrSave_Action.UserDefaultSave
                    Call MyApplSoftwareRegKey.SetValue(CtrName_lv, Control_in.Text)
            End Select
        Catch ex As Exception
            'Nothing to do
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Uses two entries: "[name]_Control_Value" for the date and "[name]_Control_CheckedValue" for
    ''' the check state.
    ''' </summary>
    Public Sub ControlOrg_SaveRestore_DateTimePicker(doLoadOrSave As LoadOrSave_Action, DateTimePicker_In As DateTimePicker)

        Dim CtrName_lv As String
        Dim CtrCheckedName_lv As String

        CtrName_lv = DateTimePicker_In.Name & "_Control_Value"
        CtrCheckedName_lv = DateTimePicker_In.Name & "_Control_CheckedValue"
        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad
                    ' A missing or unreadable date keeps the picker's current value.
                    If MyApplSoftwareRegKey.GetValue(CtrName_lv) IsNot Nothing Then
                        DateTimePicker_In.Value = JF_Tools.CTypeTryDefault(Of Date)(MyApplSoftwareRegKey.GetValue(CtrName_lv), DateTimePicker_In.Value)
                    End If
                    ' Option Compare Text makes this comparison case-insensitive, so "true" also
                    ' counts. A missing entry unchecks the picker.
                    If Not MyApplSoftwareRegKey.GetValue(CtrCheckedName_lv) Is Nothing AndAlso
                       MyApplSoftwareRegKey.GetValue(CtrCheckedName_lv).ToString = "True" Then
                        DateTimePicker_In.Checked = True
                    Else
                        DateTimePicker_In.Checked = False
                    End If
                Case LoadOrSave_Action.UserDefaultSave
                    Call MyApplSoftwareRegKey.SetValue(CtrName_lv, DateTimePicker_In.Value)
                    ' Checked is stored as the text "True" or "False", which is what the load
                    ' branch compares against.
                    Call MyApplSoftwareRegKey.SetValue(CtrCheckedName_lv, DateTimePicker_In.Checked.ToString())
            End Select
        Catch ex As Exception
            'Nothing to do
        End Try

    End Sub

    ''' <summary>
    ''' Checked is stored under the "_Control_Text" suffix. False is passed as the fallback for a
    ''' missing or unreadable value.
    ''' </summary>
    Public Sub ControlOrg_SaveRestore_ToolStripMenuItem(doLoadOrSave As LoadOrSave_Action, Control_in As ToolStripMenuItem)

        Dim CtrName_lv As String

        CtrName_lv = Control_in.Name & "_Control_Text"

        Try
            Select Case doLoadOrSave
                Case LoadOrSave_Action.UserDefaultLoad
                    With Control_in
                        .Checked = JF_Tools.CTypeTryDefault(Of Boolean)(MyApplSoftwareRegKey.GetValue(CtrName_lv), False)
                    End With
                Case LoadOrSave_Action.UserDefaultSave
                    Call MyApplSoftwareRegKey.SetValue(CtrName_lv, Control_in.Checked)
            End Select
        Catch ex As Exception
            'Nothing to do
        End Try

    End Sub

    ''' <summary>
    ''' Gibt die Parameter "CtrOrg_Height" an die Regestry zurück oder lädt diese aus der Regestry - für das übergebene Control_p.
    ''' </summary>
    ''' <param name="LoadOrSave_Action_p">
    ''' LoadOrSave_Action.UserDefaultLoad - die Höhe wird aus der Regestry geladen
    ''' LoadOrSave_Action.UserDefaultSave - die Höhe wird in der Regestry gespeichert
    ''' </param>
    ''' <param name="Control_p">Beinhaltet die die Referenz auf das Control</param>
    Public Sub ControlOrg_Height(LoadOrSave_Action_p As LoadOrSave_Action, Control_p As Control,
                                 Optional ByVal Control_NameExtend_p As String = "")

        ' The key is "[name]_[extension]_Control_Height", for example "Grid_Main_Control_Height".
        ' This order is the reverse of the position keys.
        Dim CtrName_lv As String = Control_p.Name


        If Control_NameExtend_p <> "" Then
            'Name des Controls mit zusätzlichen Namen erweitern um eindeutigen Control-Namen zu erhalten
            CtrName_lv = CtrName_lv & "_" & Control_NameExtend_p
        End If

        'Eindeutig machen, damit überhaupt und eindeutig gesetzt werden kann
        CtrName_lv = CtrName_lv & "_Control_Height"

        Select Case LoadOrSave_Action_p
            Case LoadOrSave_Action.UserDefaultLoad
                Dim Height_lv As Integer = CType(MyApplSoftwareRegKey.GetValue(CtrName_lv), Integer)
                ' A missing entry converts to 0. Zero or negative values keep the control's
                ' current height.
                If Height_lv > 0 Then
                    Control_p.Height = Height_lv
                End If
            Case LoadOrSave_Action.UserDefaultSave
                MyApplSoftwareRegKey.SetValue(CtrName_lv, Control_p.Height)
        End Select

    End Sub

    ''' <summary>
    ''' Gibt die Parameter "CtrOrg_Width" an die Regestry zurück oder lädt diese aus der Regestry - für das übergebene Control_p.
    ''' </summary>
    ''' <param name="LoadOrSave_Action_p">
    ''' LoadOrSave_Action.UserDefaultLoad - die Breite wird aus der Regestry geladen
    ''' LoadOrSave_Action.UserDefaultSave - die Breite wird in der Regestry gespeichert
    ''' </param>
    ''' <param name="Control_p">Beinhaltet die die Referenz auf das Control</param>
    Public Sub ControlOrg_Width(LoadOrSave_Action_p As LoadOrSave_Action, Control_p As Control,
                                Optional ByVal Control_NameExtend_p As String = "")

        ' The key is "[name]_[extension]_Control_Width", in the same order as the height key.
        Dim CtrName_lv As String = Control_p.Name

        If Control_NameExtend_p <> "" Then
            'Name des Controls mit zusätzlichen Namen erweitern um eindeutigen Control-Namen zu erhalten
            CtrName_lv = CtrName_lv & "_" & Control_NameExtend_p
        End If

        'Eindeutig machen, damit überhaupt und eindeutig gesetzt werden kann
        CtrName_lv = CtrName_lv & "_Control_Width"

        Select Case LoadOrSave_Action_p
            Case LoadOrSave_Action.UserDefaultLoad
                Dim Width_lv As Integer = CType(MyApplSoftwareRegKey.GetValue(CtrName_lv), Integer)
                ' A missing entry converts to 0. Zero or negative values keep the control's
                ' current width.
                If Width_lv > 0 Then
                    Control_p.Width = Width_lv
                End If
            Case LoadOrSave_Action.UserDefaultSave
                MyApplSoftwareRegKey.SetValue(CtrName_lv, Control_p.Width)
        End Select

    End Sub

#End Region

#Region "Unity"

    Private Function GetUnityContainer() As Microsoft.Practices.Unity.IUnityContainer
        Return JF_Unity.GetUnityContainer
    End Function
    <DebuggerStepThrough>
    Private Function GetFromUnity(Of t)() As t
        Return GetFromUnity(Of t)(Nothing, Nothing)
    End Function
    <DebuggerStepThrough>
    Private Function GetFromUnity(Of t)(DefaultValue As t) As t
        Return GetFromUnity(Of t)(Nothing, DefaultValue)
    End Function
    <DebuggerStepThrough>
    Private Function GetFromUnity(Of t)(EntryName As String) As t
        Return GetFromUnity(Of t)(EntryName, Nothing)
    End Function
    ''' <summary>
    ''' A Nothing EntryName resolves the unnamed registration. If resolving fails and DefaultValue
    ''' is Nothing, a wrapped exception is thrown; otherwise DefaultValue is returned.
    ''' </summary>
    <DebuggerStepThrough>
    Private Function GetFromUnity(Of t)(EntryName As String, DefaultValue As t) As t
        Try
            If EntryName IsNot Nothing Then
                Return JF_Unity.Resolve(Of t)(JF_Unity.GetUnityContainer, EntryName)
            Else
                Return JF_Unity.Resolve(Of t)(JF_Unity.GetUnityContainer)
            End If
        Catch ex As Exception
            ' For a value type t the default is never Nothing, so a failed lookup returns it (for
            ' example 0 for Integer) instead of throwing.
            If DefaultValue Is Nothing Then
                Throw New Exception("Der Unity-Eintrag [" & EntryName & "] des Typs [" & GetType(t).Name & "] konnte nicht gefunden werden, wird aber benötigt!!", ex)
            Else
                Return DefaultValue
            End If
        End Try
    End Function
    <DebuggerStepThrough>
    Private Sub RegisterInUnity(Of t)(Instance As t)
        Me.RegisterInUnity(Of t)(Nothing, Instance)
    End Sub
    <DebuggerStepThrough>
    Private Sub RegisterInUnity(Of t)(EntryName As String, Instance As t)
        Try
            ' A Nothing EntryName registers the instance as the unnamed default for t.
            If EntryName IsNot Nothing Then
                JF_Unity.RegisterInstance(Of t)(JF_Unity.GetUnityContainer, EntryName, Instance)
            Else
                JF_Unity.RegisterInstance(Of t)(JF_Unity.GetUnityContainer, Instance)
            End If
        Catch ex As Exception
            Throw New Exception("Eine Objektinstanz des Typs [" & GetType(t).Name & "] konnt nicht unter dem Namen [" & EntryName & "] in Unity registriert werden!", ex)
        End Try
    End Sub

#End Region

#Region "Child Controls"
    ''' <summary>
    ''' Liefert alle untergeordneten Controls (rekursiv), auf Wunsch inklusive des Start-Controls
    ''' </summary>
    Public Shared Iterator Function GetChildControls(rootControl As Control, Optional includeRootControl As Boolean = False) As IEnumerable(Of Control)
        ' Walks the tree depth-first with an explicit stack, so deep nesting cannot overflow the
        ' call stack. As an iterator it only runs while enumerated, and any exceptions appear
        ' then.
        Dim Stack_lv As New Stack(Of Control)
        Stack_lv.Push(rootControl)

        While Stack_lv.Count > 0
            Dim CurrentControl_lv As Control = Stack_lv.Pop()

            ' The root is recognised by reference. When it is included, it is yielded first.
            If includeRootControl OrElse CurrentControl_lv IsNot rootControl Then
                Yield CurrentControl_lv
            End If

            ' Children are pushed in collection order and popped in reverse, so siblings come out
            ' last-to-first.
            For Each Child_lv As Object In CurrentControl_lv.Controls
                Dim ChildControl_lv As Control = TryCast(Child_lv, Control)
                If ChildControl_lv IsNot Nothing Then
                    Stack_lv.Push(ChildControl_lv)
                End If
            Next
        End While
    End Function
#End Region

#Region "ControlOrg_Definition"
    Public Enum ButtonClickedEvent_enum
        No_Button_Clicked = 0
        Ok_Button_Clicked = 1
        Cancle_Clicked = -999
    End Enum
    Public Enum LoadOrSave_Action
        UserDefaultLoad
        UserDefaultSave
    End Enum
#End Region

#Region "Propertys"

    Private MyApplBase_PP_lp As String
    ''' <summary>
    ''' Pfad zum Anwendungs-Home (sollte mityHilfe von z.B. JF_Unity in der gesmaten Anwendung über CLI registriert sein!!)
    ''' </summary>
    ''' <value>Im Programm wird die
    ''' Prozedur JF_Unity.RegisterInstance() zum Registrieren der Variable MyApplBase_PP
    ''' mit dem Anwendungspfad verwendet</value>
    Public Property MyApplBase_PP As String
        Get
            ' VB string comparison treats Nothing as "", so an unset value also falls back to
            ' MySolutionBase_PP.
            If MyApplBase_PP_lp <> String.Empty Then
                Return MyApplBase_PP_lp
            End If
            Return MySolutionBase_PP
        End Get
        Set(value As String)
            Me.MyApplBase_PP_lp = value
            ' Registered under the name "MyApplBase_TP", not the property name. Resolvers must use
            ' that exact string, and each set replaces the earlier registration.
            JF_Unity.RegisterInstance(Of String)(JF_Unity.GetUnityContainer, "MyApplBase_TP", MyApplBase_PP_lp)
        End Set
    End Property

    Private MyAppl_ProcessID_lp As String
    ''' <summary>
    ''' ProcessID, falls nicht anders programmiert - Getmethode
    ''' </summary>
    Public Property MyAppl_ProcessID As String
        Get
            ' The default is built once, from the machine name and the time this instance was
            ' created.
            If MyAppl_ProcessID_lp <> String.Empty Then
                Return MyAppl_ProcessID_lp
            End If
            Return MyAppl_ProcessID_default
        End Get

        Set(value As String)
            MyAppl_ProcessID_lp = value
        End Set
    End Property

    ''' <summary>
    ''' Programmversion; z.B.: V 3.12 (Build:17.15)
    ''' </summary>
    Public ReadOnly Property MyAppl_Ver As String
        Get
            'Reread Major and Minor version
            Return "V" & My.Application.Info.Version.Major.ToString() & "." &
                         My.Application.Info.Version.Minor.ToString("00") & " " &
                         "(Build:" &
                         My.Application.Info.Version.Build.ToString.PadLeft(4, "0"c).Substring(0, 2) & "." &
                         My.Application.Info.Version.Build.ToString.PadLeft(4, "0"c).Substring(2, 2) & "." &
                         My.Application.Info.Version.Revision.ToString & ")"
        End Get
    End Property

    Private MyAppl_Title_lp As String
    ''' <summary>
    ''' Titel der Programmversion
    ''' </summary>
    Public Property MyAppl_Title As String
        Get
            If MyAppl_Title_lp <> "" Then
                Return MyAppl_Title_lp
            End If
            Return MyAppl_TitleLong
        End Get
        Set(value As String)
            MyAppl_Title_lp = value
        End Set
    End Property
    Private MyAppl_WorkInstanceNameFull_lp As String
    ''' <summary>
    ''' Arbeitsstation und Programminstanz draus erzeugt
    ''' </summary>
    Public Property MyAppl_WorkInstanceNameFull As String
        Get
            If MyAppl_WorkInstanceNameFull_lp <> "" Then
                Return MyAppl_WorkInstanceNameFull_lp
            End If
            Return "Development_WorkInst_DesignTime"
        End Get
        Set(value As String)
            MyAppl_WorkInstanceNameFull_lp = value
        End Set
    End Property
    ''' <summary>
    ''' Systemsoftwareregistry Softwarepfad allgemein: HKEY_CURRENT_USER\Software\[MyApplBase_PP]\[MyAppl_TitleLong]\[MyAppl_WorkInstanceNameFull]
    ''' </summary>
    Public Property MyApplSoftwareRegKey As Microsoft.Win32.RegistryKey
        Get
            ' Without an assigned key, every access calls CreateSubKey. This creates the path if
            ' it is missing and returns a new key that is not kept in MyApplSoftwareRegKey_lp.
            If MyApplSoftwareRegKey_lp IsNot Nothing Then
                Return MyApplSoftwareRegKey_lp
            End If
            Return My.Computer.Registry.CurrentUser.CreateSubKey("Software\" & MyApplBase_PP & "\" & MyAppl_TitleLong & "\" & MyAppl_WorkInstanceNameFull)
        End Get
        Set(value As Microsoft.Win32.RegistryKey)
            MyApplSoftwareRegKey_lp = value
        End Set
    End Property
    Private MyApplSoftwareRegKey_lp As Microsoft.Win32.RegistryKey

    Private MyAppl_MsgBox_lp As JF_Msgbox
    Public Property MyAppl_MsgBox As JF_Msgbox
        Get
            ' Without an assigned instance, every access creates a new JF_Msgbox.
            If MyAppl_MsgBox_lp IsNot Nothing Then
                Return MyAppl_MsgBox_lp
            End If
            Return New JF_Msgbox("DesignTime")
        End Get
        Set(value As JF_Msgbox)
            MyAppl_MsgBox_lp = value
        End Set
    End Property

    Private MyAppl_CommandLineArgs_lp As ObjectModel.ReadOnlyCollection(Of String)
    ''' <summary>
    ''' Property to set and get the command line arguments
    ''' </summary>
    ''' <remarks>Ein Beispiel, wie dieses Property z.B. richtig gefüllt wird, findet man in FormCollection_Load()</remarks>
    Public Property MyAppl_CommandLineArgs As ObjectModel.ReadOnlyCollection(Of String)
        Get
            ' Never returns Nothing. An unset value gives a new empty collection on each access.
            If MyAppl_CommandLineArgs_lp IsNot Nothing Then
                Return MyAppl_CommandLineArgs_lp
            End If

            Return New ObjectModel.ReadOnlyCollection(Of String)(New List(Of String))
        End Get

        Set(value As ObjectModel.ReadOnlyCollection(Of String))
            MyAppl_CommandLineArgs_lp = value
            ' Registered in the shared container under "MyAppl_CommandLineArgs". Setting Nothing
            ' registers Nothing.
            JF_Unity.RegisterInstance(Of ObjectModel.ReadOnlyCollection(Of String))(JF_Unity.GetUnityContainer, "MyAppl_CommandLineArgs", MyAppl_CommandLineArgs_lp)
        End Set
    End Property
#End Region

End Class
