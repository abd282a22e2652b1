''' <summary>
''' Holds the settings and working state of one job as plain properties: two ids, a file name, four
''' directory paths, two Short values for the data and command files, a data count, a z0xlsInfo
''' object, untyped destination and source objects with their page names, and a flag for the
''' destination. Three indexed properties keep growable lists of destination, data and command file
''' names, each grown on write and paired with its own count. strFilenameDst is the default
''' property, so info(0) reads the first destination name. getFileId gives the file name, or the PID
''' when none is set.
''' </summary>
Public Class z0repInfo

    Private MstrPID As String
    Private MstrSID As String
    Private MstrFilename As String
    Private MstrPathDst As String
    Private MstrPathSrc As String
    Private MstrPathDat As String
    Private MstrPathCmd As String
    Private MintFileDat As Short
    Private MintFileCmd As Short
    Private MlngDatCount As Integer
    Private MintFilenameDstCnt As Short
    Private MstrFilenameDst() As String
    Private MstrFilenameSrc As String
    Private MintFilenameDatCnt As Short
    Private MstrFilenameDat() As String
    Private MintFilenameCmdCnt As Short
    Private MstrFilenameCmd() As String
    ''' <summary>
    ''' Starts as a new z0xlsInfo rather than Nothing, so udtApp can be used before anything is
    ''' assigned.
    ''' </summary>
    Private MudtApp As New z0xlsInfo
    ''' <summary>
    ''' Typed Object, so members are resolved at run time on whatever the caller stores; MobjSrc
    ''' works the same way.
    ''' </summary>
    Private MobjDst As Object
    Private MstrPageDst As String
    Private MobjSrc As Object
    Private MstrPageSrc As String
    Private MblnOpenDst As Boolean


    Private Sub Class_Initialize_Renamed()
    End Sub
    Public Sub New()
        Call Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Releases the three name arrays and the application and object references.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        MstrFilenameDst = Nothing
        MstrFilenameDat = Nothing
        MstrFilenameCmd = Nothing
        MudtApp = Nothing
        MobjDst = Nothing
        MobjSrc = Nothing
    End Sub

    Public Property strPID() As String
        Get
            strPID = MstrPID
        End Get
        Set(value As String)
            MstrPID = value
        End Set
    End Property

    Public Property strSID() As String
        Get
            strSID = MstrSID
        End Get
        Set(value As String)
            MstrSID = value
        End Set
    End Property

    Public Property strFilename() As String
        Get
            strFilename = MstrFilename
        End Get
        Set(value As String)
            MstrFilename = value
        End Set
    End Property

    Public Property strPathDst() As String
        Get
            strPathDst = MstrPathDst
        End Get
        Set(value As String)
            MstrPathDst = value
        End Set
    End Property

    Public Property strPathSrc() As String
        Get
            strPathSrc = MstrPathSrc
        End Get
        Set(value As String)
            MstrPathSrc = value
        End Set
    End Property

    Public Property strPathDat() As String
        Get
            strPathDat = MstrPathDat
        End Get
        Set(value As String)
            MstrPathDat = value
        End Set
    End Property

    Public Property strPathCmd() As String
        Get
            strPathCmd = MstrPathCmd
        End Get
        Set(value As String)
            MstrPathCmd = value
        End Set
    End Property

    Public Property intFileDat() As Short
        Get
            intFileDat = MintFileDat
        End Get
        Set(value As Short)
            MintFileDat = value
        End Set
    End Property

    Public Property intFileCmd() As Short
        Get
            intFileCmd = MintFileCmd
        End Get
        Set(value As Short)
            MintFileCmd = value
        End Set
    End Property

    Public Property lngDatCount() As Integer
        Get
            lngDatCount = MlngDatCount
        End Get
        Set(value As Integer)
            MlngDatCount = value
        End Set
    End Property

    Default Public Property strFilenameDst(vpint_no As Short) As String
        Get
            ' Reading at or beyond the count returns Nothing instead of raising an error.
            If vpint_no < MintFilenameDstCnt Then
                strFilenameDst = MstrFilenameDst(vpint_no)
            End If
        End Get
        Set(value As String)
            ' Writing at the count or beyond grows the array to index + 1 elements and adds one to
            ' the count: from count 0, writing 0 then 1 gives count 2. Indexes should be written
            ' in order from 0, since the count rises by one per growth whatever the index; writing
            ' 3 at count 1 makes the array four long but the count 2.
            If vpint_no >= MintFilenameDstCnt Then
                ReDim Preserve MstrFilenameDst(vpint_no)
                MintFilenameDstCnt = MintFilenameDstCnt + 1
            End If
            MstrFilenameDst(vpint_no) = value
        End Set
    End Property

    Public Property strFilenameSrc() As String
        Get
            strFilenameSrc = MstrFilenameSrc
        End Get
        Set(value As String)
            MstrFilenameSrc = value
        End Set
    End Property

    Public Property strFilenameDat(ByVal vpint_no As Short) As String
        Get
            If vpint_no < MintFilenameDatCnt Then
                strFilenameDat = MstrFilenameDat(vpint_no)
            End If
        End Get
        Set(ByVal Value As String)
            ' Same grow-on-write rule as strFilenameDst, counted by MintFilenameDatCnt.
            If vpint_no >= MintFilenameDatCnt Then
                ReDim Preserve MstrFilenameDat(vpint_no)
                MintFilenameDatCnt = MintFilenameDatCnt + 1
            End If
            MstrFilenameDat(vpint_no) = Value
        End Set
    End Property

    Public Property strFilenameCmd(vpint_no As Short) As String
        Get
            If vpint_no < MintFilenameCmdCnt Then
                strFilenameCmd = MstrFilenameCmd(vpint_no)
            End If
        End Get
        Set(value As String)
            ' Same grow-on-write rule, counted by MintFilenameCmdCnt.
            If vpint_no >= MintFilenameCmdCnt Then
                ReDim Preserve MstrFilenameCmd(vpint_no)
                MintFilenameCmdCnt = MintFilenameCmdCnt + 1
            End If
            MstrFilenameCmd(vpint_no) = value
        End Set
    End Property

    Public Property udtApp() As z0xlsInfo
        Get
            udtApp = MudtApp
        End Get
        Set(value As z0xlsInfo)
            MudtApp = value
        End Set
    End Property

    Public Property objDst() As Object
        Get
            objDst = MobjDst
        End Get
        Set(value As Object)
            MobjDst = value
        End Set
    End Property

    Public Property strPageDst() As String
        Get
            strPageDst = MstrPageDst
        End Get
        Set(value As String)
            MstrPageDst = value
        End Set
    End Property

    Public Property objSrc() As Object
        Get
            objSrc = MobjSrc
        End Get
        Set(value As Object)
            MobjSrc = value
        End Set
    End Property

    Public Property strPageSrc() As String
        Get
            strPageSrc = MstrPageSrc
        End Get
        Set(value As String)
            MstrPageSrc = value
        End Set
    End Property

    Public Property blnOpenDst() As Boolean
        Get
            blnOpenDst = MblnOpenDst
        End Get
        Set(value As Boolean)
            MblnOpenDst = value
        End Set
    End Property

    Public Function getFileId() As String

        ' An unset filename is Nothing, which VB compares equal to "", so it falls back too: an
        ' empty filename with PID "P1" gives "P1".
        If MstrFilename <> "" Then
            getFileId = MstrFilename
        Else
            getFileId = MstrPID
        End If

    End Function

End Class
