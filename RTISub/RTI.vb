''' <summary>
''' Program-wide state and the checks the forms are handed: test mode, the current tax year, and
''' the checks made before a document is written or sent. One copy, shared by RTISub and ElreVex.
''' </summary>
Module RTI

    Public CurrentTaxYearStartDate As Date

    ''' <summary>
    ''' A test licence: the PIN part of the licence number (from its 11th character, dashes
    ''' removed) starts with "9".
    ''' </summary>
    Public ReadOnly Property TestMode As Boolean
        Get
            Return Mid(Licensing.LicNo.Replace("-", ""), 11, 5).StartsWith("9")
        End Get
    End Property

    Public Function GetCurrentTaxYearStartDate() As Date
        Return BraroLix.PropertyFunctions.GetCurrentTaxYearStartDate()
    End Function

    Public Function SToB(ByRef S As String) As Boolean
        Return ElriLor.Converters.SToB(S)
    End Function

    Public Function PadString(ByRef S As String, ByRef L As Integer, Optional ByRef C As String = " ") As String
        Return ElriLor.Misc.PadString(S, L, C)
    End Function

    Public Function IsFileToLarge(ByVal Path As String, ByVal F() As String) As Boolean
        Return ElriLor.Misc.IsFileToLarge(Path, F)
    End Function

    ''' <summary>
    ''' The output folder of Typ must be set; it is created when it does not exist yet. Says why
    ''' and returns False when it can't be used.
    ''' </summary>
    Public Function ValidateFolder(ByVal Typ As String, ByVal Caption As String) As Boolean
        Dim Fldr As String = Properties.Folder(Typ)
        If Fldr = "" Then
            MsgBox("The " & Typ & " folder has not been set. Set it in Settings.", MsgBoxStyle.Exclamation, Caption)
            Return False
        End If
        Try
            If Not IO.Directory.Exists(Fldr) Then IO.Directory.CreateDirectory(Fldr)
        Catch ex As Exception
            MsgBox("The " & Typ & " folder " & Fldr & " can't be used: " & ex.Message, MsgBoxStyle.Exclamation, Caption)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' A submission needs the payroll's sender ID and password (or the ones in the advanced
    ''' settings). Says which is missing and returns False.
    ''' </summary>
    Public Function ValidSenderDetails(ByVal PRID As Integer) As Boolean
        Dim SN As String = "", SP As String = "", E As String = ""
        PayrollsData.LoadPRData(PRID, SN, SP, E, E, E, E, E, E, E, E, E, E, E, E, E, E, E, E, E, E)
        If SN = "" OrElse SP = "" Then
            MsgBox("The payroll has no " & If(SN = "", "sender ID", "sender password") & ". Enter it in Payroll Details.", MsgBoxStyle.Exclamation, "Sender Details")
            Return False
        End If
        Return True
    End Function

End Module
