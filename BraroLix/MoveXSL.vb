' Copies XSL stylesheets and their support files from the "xsl" subfolder of AppSettingsPath into
' the output folders for each form type. MakeDir builds a type folder under DOCSFolder, stores its
' path in Folder(Typ) and then calls that type's Move routine. Each Move routine passes stylesheet
' names to a few copy helpers. Every helper copies only when the source exists and deletes the
' destination first, so a missing source is skipped without error.
Imports VELROLIXDataClasses.GlobalProcs

Public Module MoveXSL


    Public Sub MakeDir(ByVal Typ As String)
        Dim FTyp As String = DOCSFolder
        ' Adds the separator so Typ becomes a subfolder, e.g. "C:\Docs" and "FPS" give
        ' "C:\Docs\FPS".
        If Not FTyp.EndsWith("\") Then FTyp += "\"
        FTyp += Typ
        ' The subfolder is created only when DOCSFolder exists, but Folder(Typ) is set and the
        ' dispatch below runs either way.
        If My.Computer.FileSystem.DirectoryExists(DOCSFolder) Then
            If Not My.Computer.FileSystem.DirectoryExists(FTyp) Then My.Computer.FileSystem.CreateDirectory(FTyp)
        End If
        Folder(Typ) = FTyp
        ' Types not listed here get a folder but no files. Most listed routines copy into their
        ' own folder variable, not Folder(Typ).
        Select Case Typ
            Case "FPS" : MoveFPS()
            Case "EAS" : MoveEAS()
            Case "EPS" : MoveEPS()
            Case "NVR" : MoveNVR()
            Case "RTINOT" : MoveRTI()
            Case "P9NOT" : MoveP9()
            Case "P6NOT" : MoveP6()
        End Select
    End Sub


    ''' <summary>
    ''' Source and destination share the name Typ.xsl, e.g. MoveFile("NVR", "C:\Out") copies
    ''' &lt;settings&gt;\xsl\NVR.xsl to C:\Out\NVR.xsl.
    ''' </summary>
    Public Sub MoveFile(ByVal Typ As String, ByVal DF As String)
        Dim S As String = AppSettingsPath
        S += IIf(S.EndsWith("\"), "", "\") + "xsl\" + Typ + ".xsl"
        Dim D As String = DF + IIf(Right(DF, 1) <> "\", "\", "") + Typ + ".xsl"
        With My.Computer.FileSystem
            If .FileExists(S) Then
                ' An existing destination is removed first, so the copy always replaces it.
                If .FileExists(D) Then .DeleteFile(D)
                .CopyFile(S, D)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The date is appended as yyyyMMdd, so "FPS" with 2013-04-05 copies "FPS 20130405.xsl".
    ''' </summary>
    Public Sub MoveFile(ByVal Typ As String, ByVal DF As String, ByVal DT As Date)
        Dim S As String = AppSettingsPath
        Dim Nme As String = Typ + " " + Format(DT, "yyyyMMdd")
        S += IIf(S.EndsWith("\"), "", "\") + "xsl\" + Nme + ".xsl"
        Dim D As String = DF + IIf(Right(DF, 1) <> "\", "\", "") + Nme + ".xsl"
        With My.Computer.FileSystem
            If .FileExists(S) Then
                If .FileExists(D) Then .DeleteFile(D)
                .CopyFile(S, D, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Name is used exactly as given, extension included, so non-XSL files such as table.css can be
    ''' copied.
    ''' </summary>
    Public Sub MoveFile2(ByVal DF As String, ByVal Name As String)
        Dim S As String = AppSettingsPath
        Dim Nme As String = Name
        S += IIf(S.EndsWith("\"), "", "\") + "xsl\" + Nme
        Dim D As String = DF + IIf(Right(DF, 1) <> "\", "\", "") + Nme
        With My.Computer.FileSystem
            If .FileExists(S) Then
                If .FileExists(D) Then .DeleteFile(D)
                .CopyFile(S, D, True)
            End If
        End With
    End Sub

    Public Sub MoveFileDPS(ByVal Name As String, ByVal DF As String)
        Dim S As String = AppSettingsPath
        S += IIf(S.EndsWith("\"), "", "\") + "xsl\" + Name + ".xsl"
        Dim D As String = DF + IIf(Right(DF, 1) <> "\", "\", "") + Name + ".xsl"
        With My.Computer.FileSystem
            If .FileExists(S) Then
                If .FileExists(D) Then .DeleteFile(D)
                .CopyFile(S, D, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' The whole destination directory is deleted before the copy, so files that exist only there
    ''' are lost.
    ''' </summary>
    Public Sub MoveDirDPS(ByVal Name As String, ByVal DF As String)
        Dim S As String = AppSettingsPath
        S += IIf(S.EndsWith("\"), "", "\") + "xsl\" + Name
        Dim D As String = DF + IIf(Right(DF, 1) <> "\", "\", "") + Name
        With My.Computer.FileSystem
            If .DirectoryExists(S) Then
                If .DirectoryExists(D) Then .DeleteDirectory(D, FileIO.DeleteDirectoryOption.DeleteAllContents)
                .CopyDirectory(S, D, True)
            End If
        End With
    End Sub

    Public Sub MoveDPSFiles(ByVal typ As String, ByVal Fldr As String)
        ' Every DPS type gets the help and images directories and dps_variables.xsl before its own
        ' stylesheet.
        MoveDirDPS("help", Fldr)
        MoveDirDPS("images", Fldr)
        MoveFileDPS("dps_variables", Fldr)
        ' The type is compared trimmed and upper-cased, then used lower-cased in the name: "SL1"
        ' gives sl1_dps.xsl, "P6" gives p6_dps_2007.xsl.
        If UCase(typ.Trim) = "SL1" Or UCase(typ.Trim) = "SL2" Then
            MoveFileDPS(LCase(typ).Trim + "_dps", Fldr)
        Else
            MoveFileDPS(LCase(typ).Trim + "_dps_2007", Fldr)
        End If
    End Sub

    Public Sub MoveReceipt(ByVal Typ As String)
        Dim F As String = Folder(Typ)
        MoveFile("HMRCReceipt", F)
    End Sub

    ''' <summary>
    ''' Copies the receipt plus a Multi and a Single stylesheet for each tax year from 13-14 to
    ''' 19-20.
    ''' </summary>
    Public Sub MoveEYU()
        Dim F As String = EYUFolder
        MoveFile("HMRCReceipt", F)
        MoveFile("EYU Multi 13-14", F)
        MoveFile("EYU Single 13-14", F)
        MoveFile("EYU Multi 14-15", F)
        MoveFile("EYU Single 14-15", F)
        MoveFile("EYU Multi 15-16", F)
        MoveFile("EYU Single 15-16", F)
        MoveFile("EYU Multi 16-17", F)
        MoveFile("EYU Single 16-17", F)
        MoveFile("EYU Multi 17-18", F)
        MoveFile("EYU Single 17-18", F)
        MoveFile("EYU Multi 18-19", F)
        MoveFile("EYU Single 18-19", F)
        MoveFile("EYU Multi 19-20", F)
        MoveFile("EYU Single 19-20", F)
    End Sub

    Public Sub MoveEAS()
        Dim F As String = EASFolder
        MoveFile("HMRCReceipt", F)
    End Sub

    Public Sub MoveFPS()
        Dim F As String = FPSFolder
        ' Copies the undated FPS stylesheet, then one dated copy for each 5 April from 2013 to
        ' 2020.
        MoveFile("FPS", F)
        MoveFile("FPS", F, #2013-04-05#)
        MoveFile("FPS", F, #2014-04-05#)
        MoveFile("FPS", F, #2015-04-05#)
        MoveFile("FPS", F, #2016-04-05#)
        MoveFile("FPS", F, #2017-04-05#)
        MoveFile("FPS", F, #2018-04-05#)
        MoveFile("FPS", F, #2019-04-05#)
        MoveFile("FPS", F, #2020-04-05#)

        MoveFile("HMRCReceipt", F)
        ' The page's stylesheet and sorting script keep their own names, so MoveFile2 is used.
        MoveFile2(F, "table.css")
        MoveFile2(F, "sorttable.js")
    End Sub

    Public Sub MoveEPS()
        Dim F As String = EPSFolder
        MoveFile("HMRCReceipt", F)
        MoveFile("EPS 13-14", F)
        MoveFile("EPS 14-15", F)
        MoveFile("EPS 15-16", F)
        MoveFile("EPS 16-17", F)
        MoveFile("EPS 17-18", F)
        MoveFile("EPS 18-19", F)
        MoveFile("EPS 19-20", F)
        MoveFile("EPS 20-21", F)
    End Sub

    Public Sub MoveEXB()
        Dim F As String = Folder("EXB")
        MoveFile("HMRCReceipt", F)
    End Sub

    ''' <summary>
    ''' The payroll edition's FPS and EPS folders take the same support files as the others.
    ''' </summary>
    Public Sub MoveDFPS()
        MoveFPS()
    End Sub

    Public Sub MoveDEPS()
        MoveEPS()
    End Sub

    Public Sub MoveNESTAE()
        Dim F As String = NESTAEFolder
    End Sub

    ''' <summary>
    ''' When File exists, the stylesheet goes into File's own directory; otherwise the parameterless
    ''' overload runs.
    ''' </summary>
    Public Sub MoveNESTAE(ByVal File As String)
        If My.Computer.FileSystem.FileExists(File) Then
            Dim F = My.Computer.FileSystem.GetFileInfo(File).Directory.FullName
            MoveFile("NEST UPDATECONT", F)
        Else
            MoveNESTAE()
        End If
    End Sub


    Public Sub MoveNVR()
        Dim F As String = NVRFolder
        MoveFile("HMRCReceipt", F)
        MoveFile("NVR", F)
    End Sub

    Public Sub MoveDPS(ByVal Typ As String)
        ' The destination defaults to NOTFolder(Typ).
        MoveDPS(Typ, NOTFolder(Typ))
    End Sub
    Public Sub MoveDPS(ByVal Typ As String, ByVal Fldr As String)
        Select Case UCase(Typ.Trim)
            ' RTI, AR and NOT each take a single stylesheet named after Typ; any other type gets
            ' the full DPS set from MoveDPSFiles.
            Case "RTI", "AR", "NOT" : MoveFile(Typ, Fldr)
            Case Else : MoveDPSFiles(Typ, Fldr)
        End Select
    End Sub


    Public Sub MoveRTI()
        Dim F As String = RTINOTFolder
        MoveFile("RTI", F)
    End Sub

    Public Sub MoveP6()
        Dim F As String = P6NOTFolder
        ' P6, P9, SL1 and SL2 all go through MoveDPSFiles, which picks the _dps or _dps_2007
        ' stylesheet by type.
        MoveDPSFiles("P6", F)
    End Sub

    Public Sub MoveP9()
        Dim F As String = P9NOTFolder
        MoveDPSFiles("P9", F)
    End Sub

    Public Sub MoveSL1()
        Dim F As String = SL1NOTFolder
        MoveDPSFiles("SL1", F)
    End Sub

    Public Sub MoveSL2()
        Dim F As String = SL2NOTFolder
        MoveDPSFiles("SL2", F)
    End Sub

    Public Sub MoveAR()
        Dim F As String = ARNOTFolder
        MoveFile("AR", F)
    End Sub
    Public Sub MoveNOT()
        Dim F As String = NOTNOTFolder
        MoveFile("NOT", F)
    End Sub



End Module
