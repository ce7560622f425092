''' <summary>
''' Holds job run settings, which the constructor resets to one execution, no reboot, zero redo
''' interval and test mode off; RedoIntervallActiv gives -1 when RedoIntervall is above zero, else
''' 0, because CInt(True) is -1.
''' </summary>
Public Class JobClientControl_cls

    Public Sub New()
        ResetToDefaultValue()
    End Sub

    Sub ResetToDefaultValue()
        JobExecuteMax = 1
        RebootDo = False
        RedoIntervall = 0
        TestModeAktive = False
    End Sub

    Public Property JobExecuteMax As Integer


    Public Property RedoIntervall As Integer
    Public ReadOnly Property RedoIntervallActiv As Integer
        Get
            Return CInt(RedoIntervall > 0)
        End Get
    End Property

    Public Property RebootDo As Boolean

    Public Property TestModeAktive As Boolean

End Class
