''' <summary>
''' Extends the Windows Forms timer only with a Name string held in a private field. The container
''' constructor passes the container to the base Timer, which registers the timer there so the
''' container disposes it.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class z0baseTimer
   Inherits System.Windows.Forms.Timer

   Dim lvstr_name As String

   Public Sub New()

      MyBase.New()

   End Sub

   'UserControl はコンポーネント クラスのアンマネージ リストをオーバーライドして
   'コンポーネントをクリーンアップします。
   <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
         If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
         End If
      Finally
         MyBase.Dispose(disposing)
      End Try
   End Sub

   'Windows フォーム デザイナで必要です。
   Private components As System.ComponentModel.IContainer

   'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
   'Windows フォーム デザイナを使用して変更できます。  
   'コード エディタを使って変更しないでください。
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      components = New System.ComponentModel.Container()
   End Sub

   Sub New(ByVal c As System.ComponentModel.IContainer)
      MyBase.New(c)
   End Sub

   Public Property Name() As String
      Get
         Return lvstr_name
      End Get
      Set(ByVal vpstr_newValue As String)
         lvstr_name = vpstr_newValue
      End Set
   End Property

End Class
