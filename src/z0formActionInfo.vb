' Holds one parsed entry of an action section: its key, the command name, and the parameters found
' between its parentheses, with their count.
Option Strict Off
Option Explicit On

Friend Class z0formActionInfo
	
	'****************************************************************************************************************************************************
	'* モジュール変数定義部
	'****************************************************************************************************************************************************
	
	Private lvstr_key As String
	Private lvstr_command As String
	''' <summary>
	''' Zero when the entry had no parentheses; otherwise one more than the upper bound of the split
	''' parameters.
	''' </summary>
	Private lvlng_paramcount As Integer
	''' <summary>
	''' Set to a copied string array when the entry has parentheses, otherwise left Nothing; because
	''' it is declared as Object, readers index it late-bound.
	''' </summary>
	Private lvstr_params As Object
	
	'**************************************************************
	'* インスタンス・イベント
	'**************************************************************
	
	Private Sub Class_Initialize_Renamed()
		
		
	End Sub 'Initialize
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub 'New
	
	Private Sub Class_Terminate_Renamed()
		
		'-終了処理
		
	End Sub 'Terminate
	
	''' <summary>
	''' The runtime calls this during garbage collection; it runs the empty terminate hook before
	''' the base finalizer.
	''' </summary>
	Protected Overrides Sub Finalize()
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub 'Finalize
	
	Public Property strKey() As String
		Get
			strKey = lvstr_key
		End Get
		Set(ByVal Value As String)
			lvstr_key = Value
		End Set
	End Property
	
	Public Property strCommand() As String
		Get
			strCommand = lvstr_command
		End Get
		Set(ByVal Value As String)
			lvstr_command = Value
		End Set
	End Property
	
	Public Property lngParamCount() As Integer
		Get
			lngParamCount = lvlng_paramcount
		End Get
		Set(ByVal Value As Integer)
			lvlng_paramcount = Value
		End Set
	End Property
	
	Public Property strParams() As Object
		Get
			strParams = lvstr_params
		End Get
		Set(ByVal Value As Object)
			lvstr_params = Value
		End Set
	End Property
End Class 'z0formActionInfo
