' Base for forms driven by string commands. Each subclass implements dispatch for its modes, and
' callers go through doDispatch, which runs it and turns any exception into a False result. The
' exception message is logged and kept for getLastError.
Option Explicit On

Public MustInherit Class z0baseForm

    Private Const LC_CLASS_NAME As String = "z0baseForm"

    Private lvstr_errormessage As String

    ''' <summary>
    ''' Implementations read vpstr_mode and the params array and fill the two ByRef strings.
    ''' </summary>
    Public MustOverride Function dispatch( _
        ByVal vpstr_mode As String, _
        ByRef rpstr_retvalue As String, _
        ByRef rpstr_errormessage As String, _
        ByRef vpstr_params() As String _
        ) As Boolean

    Private Sub lsetError(ByVal vpstr_value As String)
        lvstr_errormessage = "(z0baseForm)->" & vpstr_value
        z0logger.debug("ERR," & lvstr_errormessage)
    End Sub

    Public Function getLastError() As String
        getLastError = lvstr_errormessage
    End Function

    Public Function doDispatch( _
                    ByVal str_mode As String, _
                    ByRef str_retvalue As String, _
                    ByRef str_errormessage As String, _
                    ByRef str_params() As String _
        ) As Boolean

        Try

            ' dispatch's own Boolean result is discarded, so doDispatch returns True whenever
            ' dispatch finishes without throwing.
            dispatch(str_mode, str_retvalue, str_errormessage, str_params)

        Catch ex As Exception
            Call lsetError("[Exception]" & ex.Message & vbCrLf & ex.StackTrace)
            Exit Function
        End Try

        doDispatch = True


    End Function


End Class
