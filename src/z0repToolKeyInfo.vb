Option Strict Off
Option Explicit On

''' <summary>
''' One key break of a z0repTool loop: its KeyInfo_ section id, the key expressions (keyvalue), the
''' sections run when a group begins and ends (keybreakproc), and the current and new key strings.
''' </summary>
Friend Class z0repToolKeyInfo

    Public Property strId As String
    Public Property lngKeyCount As Integer
    ''' <summary>
    ''' Typed as Object so it can take the array returned by VB6.CopyArray.
    ''' </summary>
    Public Property strKeys As Object
    Public Property strSecbegin As String
    Public Property strSecend As String
    Public Property strNowKey As String
    Public Property strNewKey As String

End Class
