''' <summary>
''' Carries an opened recordset between z0database calls as an untyped Object. openResultset stores
''' the wrapper recordset in objRs, the column, value, isEOF and moveNext calls cast it back to
''' z0oleDbRecordSet, and closeResultset closes it and resets objRs to Nothing.
''' </summary>
Public Class z0dbResultset
    Private MobjRs As Object


    '-------------------------------------------------------------------------------
    ' Function  : レコードオブジェクト
    Public Property objRs() As Object
        Get
            objRs = MobjRs
        End Get
        Set(ByVal value As Object)
            MobjRs = value
        End Set
    End Property


    '-------------------------------------------------------------------------------
    ' Function  : コンストラクタ
    Private Sub Class_Initialize_Renamed()
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    '-------------------------------------------------------------------------------
    ' Function  : デストラクタ
    Private Sub Class_Terminate_Renamed()
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
