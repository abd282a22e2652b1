''' <summary>
''' KSP's example: connects to the database named in the settings and runs one order form.
''' </summary>
Module Program

    Sub Main()
        Dim lcls_db As New z0database
        Dim lcls_disp As New z0dispMessage

        Application.EnableVisualStyles()
        If Not lcls_db.connect() Then
            lcls_disp.dispError(lcls_db.getLastError())
            Exit Sub
        End If
        Application.Run(New frmOrder(lcls_db))
        lcls_db.disconnect()
    End Sub

End Module
