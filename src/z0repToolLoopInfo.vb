Option Strict Off
Option Explicit On

''' <summary>
''' One running z0repTool loop: the result set key and its key breaks. clsBreaks holds the
''' z0repToolKeyInfo objects themselves, so the key strings they keep carry from row to row.
''' </summary>
Friend Class z0repToolLoopInfo

    Public Property strRskey As String
    Public Property lngBreakCount As Integer
    ''' <summary>
    ''' Typed as Object so it can take the array returned by VB6.CopyArray.
    ''' </summary>
    Public Property clsBreaks As Object

End Class
