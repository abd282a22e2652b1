' Looks up a code-list definition by key. getInfo reads the definitions file name from the
' "codelist.file" entry of the "config" section through z0property. lgetDefine then reads the key
' from that file's "defines" section, and lsetInfo splits the value into table name, condition and
' sort parts of a z0codelistInfo. Each step returns False on failure and stores a message for
' getLastError.
Option Strict Off
Option Explicit On

Friend Class z0codelist

   Const LC_CLASS_NAME As String = "z0codelist"

   ''' <summary>
   ''' Overwritten on each failure and never cleared on success, so it describes only the most
   ''' recent failure.
   ''' </summary>
   Private lvstr_errormessage As String
   Private lvcls_str As New z0string
   Private lvcls_prop As New z0property
   Private lvcls_fld As New z0fieldUtils

   Private Sub lsetError(ByVal vpstr_value As String)

      lvstr_errormessage = "(z0codelist)->" & vpstr_value

   End Sub

   Private Sub lsetErrorException()

      lsetError("[Exception]" & Err.Description & vbCrLf & Err.GetException.StackTrace)

   End Sub

   ''' <summary>
   ''' Expects the value in the order table:condition:sorts, separated by colons.
   ''' </summary>
   Private Sub lsetInfo(ByRef rpcls_info As z0codelistInfo, ByVal vpstr_key As String, ByVal vpstr_value As String)

      Dim lstr_values() As String

      rpcls_info.strKey = vpstr_key
      lvcls_str.split_Renamed(vpstr_value, ":", lstr_values)
      rpcls_info.strTablename = lstr_values(0)
      rpcls_info.strCond = lstr_values(1)
      rpcls_info.strSorts = lstr_values(2)

   End Sub

   Private Function lgetDefine(ByVal vpstr_filename As String, ByVal vpstr_key As String, ByRef rpcls_info As z0codelistInfo) As Boolean

      Dim lstr_value As String = Nothing

      If lvcls_prop.getString("defines", vpstr_key, lstr_value, vpstr_filename, True) = False Then
         Call lsetError(lvcls_prop.getLastError)
         Exit Function
      End If
      '成功
      Call lsetInfo(rpcls_info, vpstr_key, lstr_value)
      lgetDefine = True

   End Function

   Public Function getLastError() As String

      getLastError = lvstr_errormessage

   End Function

   ''' <summary>
   ''' Returns False without touching rpcls_info when either lookup fails; only the full path
   ''' through lgetDefine fills it and returns True.
   ''' </summary>
   Public Function getInfo(ByVal vpstr_key As String, ByRef rpcls_info As z0codelistInfo) As Boolean

      Dim lstr_filename As String = Nothing

      If lvcls_prop.getString("config", "codelist.file", lstr_filename, "", True) = False Then
         Call lsetError(lvcls_prop.getLastError)
         Exit Function
      End If
      If lgetDefine(lstr_filename, vpstr_key, rpcls_info) = False Then
         Exit Function
      End If
      '成功
      getInfo = True

   End Function

End Class
