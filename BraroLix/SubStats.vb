' Sends submission statistics through JalriLix.SubmitStats. Each routine builds an XML payload
' from the product and licence values in PropertyFunctions plus its own figures. It then posts the
' payload with SubmitXML, using XMLPath and the user settings file. The first SubmitStatistics
' marks the correlation ID as sent in DataAcc only when posting succeeds. UpdateStatus posts a
' status update, flagged with True, and reports whether it got through. The Sub overload posts and
' ignores the outcome.
Imports VELROLIXDataClasses

Module SubStats
    Private Use_Old_PRocedure As Boolean = False

    Public Function SubmitStatistics(DataAcc As VELROLIXSubmissions.cDataAccess, ByRef Typ As String, ByRef Success As Boolean, SurFix As String, CorrID As String, Status As String, Stats As VELROLIXSubmitter.SubmitterStats) As Boolean
        Dim res = False
        ' The type gets the suffix after a dash when one is given, for example "FPS" with "TEST"
        ' becomes "FPS-TEST".
        Dim subStats_h = JalriLix.SubmitStats.BuildXML(PropertyFunctions.PRODNM, PropertyFunctions.PRODVER, Typ & GlobalProcs.IIf(SurFix <> "", "-" & SurFix, ""), PropertyFunctions.AppRef, PropertyFunctions.LicNo, PropertyFunctions.SerNo, Stats.TON, Stats.TOR, Stats.RC, Stats.W1C, Stats.W2C, Stats.W4C, Stats.M1C, Stats.M6C, Stats.M3C, Stats.MAC, Stats.IOC, Stats.IRC, GlobalProcs.SToB(TESTINLIVE), SERVSTAT, Success, Status, CorrID, PinNo, Stats.ErrMsg)
        ' The record is marked with SetSubToServer only after a successful post, so a failed post
        ' leaves it unmarked and returns False.
        If JalriLix.SubmitStats.SubmitXML(XMLPath, subStats_h, Use_Old_PRocedure, False, PropertyFunctions.UserSettingsFile) Then DataAcc.SetSubToServer(CorrID) : res = True
        Return res
    End Function

    Public Function UpdateStatus(CorrID As String, Status As String, ErrMsg As String) As Boolean
        Dim res = False
        Dim subStats_u = JalriLix.SubmitStats.BuildUpdXML(PropertyFunctions.AppRef, PropertyFunctions.LicNo, PropertyFunctions.SerNo, Status, CorrID, PinNo, ErrMsg)
        If JalriLix.SubmitStats.SubmitXML(XMLPath, subStats_u, Use_Old_PRocedure, True, PropertyFunctions.UserSettingsFile) Then res = True
        Return res
    End Function


    Public Sub SubmitStatistics(ByRef Typ As String, Count As Long, TOR As String, TON As String, ErrMsg As String)
        ' The count takes the place of Stats.RC in the other overload. The per-category counts,
        ' status and correlation ID are empty, and success is always passed as True.
        Dim subStats_h = JalriLix.SubmitStats.BuildXML(PropertyFunctions.PRODNM, PropertyFunctions.PRODVER, Typ, AppRef, LicNo, SerNo, TON,
                                                     TOR, CStr(Count), "", "", "", "", "", "", "", "", "", GlobalProcs.SToB(TESTINLIVE), SERVSTAT, True, "", "", PinNo, ErrMsg)
        JalriLix.SubmitStats.SubmitXML(XMLPath, subStats_h, Use_Old_PRocedure, False, PropertyFunctions.UserSettingsFile)
    End Sub
End Module
