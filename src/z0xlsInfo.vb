''' <summary>
''' Stores one untyped object reference that callers read and replace through objApp, and clears it
''' when the instance is finalized.
''' </summary>
Public Class z0xlsInfo

    Private MobjApp
    Private Sub Class_Initialize_Renamed()
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        ' Called only from Finalize, so the reference is released whenever the garbage collector
        ' finalizes this instance.
        MobjApp = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub


    Public Property objApp() As Object
        Get
            objApp = MobjApp
        End Get
        Set(ByVal Value As Object)
            MobjApp = Value
        End Set

    End Property

End Class
