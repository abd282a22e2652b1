''' <summary>
''' Carries the file number that z0file.openFile assigns and that z0file's read, write, EOF and
''' close methods use. The number stays zero until openFile sets it.
''' </summary>
Public Class z0fileInfo
    Private MintFileNo As Short

    Private Sub Class_Initialize_Renamed()

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

    Public Property intFileNo() As Short
        Get
            intFileNo = MintFileNo
        End Get
        Set(ByVal Value As Short)
            MintFileNo = Value
        End Set
    End Property
End Class
