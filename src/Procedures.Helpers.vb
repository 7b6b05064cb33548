' Helpers that prepare the clipping, tip and point settings of a laser command (Cmd2) from a
' tactile command (Cmd1), detect the host's language and version, derive a cone angle, and index
' the scan commands of the part program. Most methods share module-level state instead of
' parameters: Cmd1, Cmd2, CMDs2, RetVal, the scratch coordinates X1/Y1/Z1, and the
' ScanCommand/EndMeasureCommand arrays. DeterminePCDMISVersion must run before
' DeterminePCDMISLanguage, because the language file is chosen from PcdmisVersion.
' SearchAllThePartprogramForScans fills the scan arrays and ScanCommandCounter that
' IdentifyScanToCreate later searches.
Option Strict Off
Option Explicit On

Imports System.IO
Imports LaserConverter.Services

Partial Module Procedures

    ''' <summary>
    ''' Cmd2 must already exist. For cone or circle scans with MeasCylAdapt set, it first recomputes
    ''' the cylinder nominal and copies Cmd1's length. It then always sets VC, HC and NP, plus the
    ''' fit and opposite-side fields chosen by StudsPP.
    ''' </summary>
    Public Sub ParametersClippingNotAutoCylCone()
        Dim XNew, YNew, ZNew As Double
        Dim intExternalFeature As Integer
        Dim dblHalfLength As Double
        'ESCENARIO #1 Cono --> Cilindro


        If (Cmd1.Type = PCDLRN.PCDLRN_CMD_TYPES.PCD_SCAN_CONE Or Cmd1.Type = PCDLRN.PCDLRN_CMD_TYPES.PCD_SCAN_CIRCLE) AndAlso MeasCylAdapt Then
            XNew = 0.0#
            YNew = 0.0#
            ZNew = 0.0#
            intExternalFeature = 0
            ' XNew/YNew/ZNew and intExternalFeature are zeroed as outputs of the call. A returned
            ' intExternalFeature of 1 makes the code below keep the original X1/Y1/Z1 instead of
            ' the new nominal.
            Call CalculateNewCylinderNominal(Cmd1, X1, Y1, Z1, XNew, YNew, ZNew, intExternalFeature)

            Cmd2.FeatureCommand.TheoLength = Cmd1.FeatureCommand.TheoLength
            Cmd2.FeatureCommand.MeasLength = Cmd1.FeatureCommand.TheoLength

            RetVal = Cmd2.PutText(VCCylinder, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_VC, 0)  'Lowest Point

            ' Writes the same VC field and index as the line above. For example, a TheoLength of
            ' 25 gives 20.0.
            RetVal = Cmd2.PutText(Math.Round(Cmd1.FeatureCommand.TheoLength * 0.8, 1), PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_VC, 0)    'Highest Point
            RetVal = Cmd2.PutText(HCCylinder, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_HC, 0)  'Highest Point
            ' The same coordinates are written to all three point slots, so they always agree.
            If intExternalFeature = 1 Then
                Cmd2.FeatureCommand.PutPoint(0, 2, X1, Y1, Z1)
                Cmd2.FeatureCommand.PutPoint(0, 3, X1, Y1, Z1)
                Cmd2.FeatureCommand.PutPoint(0, 27, X1, Y1, Z1)
            Else
                Cmd2.FeatureCommand.PutPoint(0, 2, XNew, YNew, ZNew)
                Cmd2.FeatureCommand.PutPoint(0, 3, XNew, YNew, ZNew)
                Cmd2.FeatureCommand.PutPoint(0, 27, XNew, YNew, ZNew)
            End If

        End If


        '<Asigna HC a medio alto, con esto se pretende que en la grafica siempre se vea el cilindro>
        dblHalfLength = Math.Round(Cmd1.FeatureCommand.TheoLength * 0.9 / 2, 1)
        ' VC is the larger of half of 90% of the length and VCCylinder. For example, a TheoLength
        ' of 20 gives 9.0; with a VCCylinder of 5, VC becomes 9.0, and with 12 it stays 12.
        If dblHalfLength > VCCylinder Then
            RetVal = Cmd2.PutText(dblHalfLength, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_VC, 0)   'VC lowest Point
        Else
            RetVal = Cmd2.PutText(VCCylinder, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_VC, 0)   'VC lowest Point
        End If
        RetVal = Cmd2.PutText(HCCylinder, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_HC, 0)  'HC Highest Point

        ' NP is set to 6 whatever StudsPP is.
        RetVal = Cmd2.PutText("6", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_NP, 0)
        If StudsPP = True Then
            ' For studs, this replaces the HC value written just above with 10.
            RetVal = Cmd2.PutText("10", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_HC, 0)  'HC Highest Point
            ' The enumeration text must match the host's language, so each value is sent in
            ' English or Spanish. With any other language code, these fields are left as they
            ' were.
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("STUD", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_SET_FIT, 0)
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("RESALTE", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_SET_FIT, 0)
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("ON", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_OPP_SIDE, 0)
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("ACT", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_OPP_SIDE, 0)
            RetVal = Cmd2.PutText(CPExternalCylinder, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_CPEXT, 0)
            RetVal = Cmd2.PutText(CPInternalCylinder, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_CPINT, 0)
            ' The clipping distances scale from VCCylinder. For example, a VCCylinder of 4 gives
            ' APD 4.0, sample distance 4.0, cloud buffer 2.0 and APD index 2 of 2.2.
            RetVal = Cmd2.PutText(Math.Round(VCCylinder, 1), PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_APD, 0)
            RetVal = Cmd2.PutText(Math.Round(VCCylinder, 1), PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_SAMPLE_DIST, 0)
            RetVal = Cmd2.PutText(Math.Round(VCCylinder / 2, 1), PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_ADD_CLOUD_BUFFER, 0)
            RetVal = Cmd2.PutText(Math.Round(VCCylinder * 0.55, 1), PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_APD, 2)

        Else
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("OFF", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_OPP_SIDE, 0)
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("DES", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_OPP_SIDE, 0)
        End If

    End Sub

    ''' <summary>
    ''' The 2D-feature counterpart of the cylinder routine: it sets fixed HC/VC values, and sets the
    ''' opposite side and the clipping planes only when CP2DFeatures is True.
    ''' </summary>
    Public Sub ClippingParametersNotAuto2DFeatures()
        RetVal = Cmd2.PutText(HC2DFeatures, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_HC, 0)  'Highest Point
        RetVal = Cmd2.PutText(VC2DFeatures, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_VC, 0)  'Lowest Point

        If CP2DFeatures = True Then
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("ON", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_OPP_SIDE, 0)
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("ACT", PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_OPP_SIDE, 0)
            RetVal = Cmd2.PutText(CPExternal2DFeatures, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_CPEXT, 0)
            RetVal = Cmd2.PutText(CPInternal2DFeatures, PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_CPINT, 0)
        End If
    End Sub


    ''' <summary>
    ''' Returns the command after which later commands should be inserted. When Cmd1 has no active
    ''' tip ID, nothing is added and the current command of CMDs2 is returned.
    ''' </summary>
    Public Sub CasoTipAngleInsideAScan(ByRef InsertionPointAfterMove As PCDLRN.Command)
        Dim Cmd3 As PCDLRN.Command
        Dim CadenaTip1 As String


        '<Caso tipangle insdie a Scan October 8 ,2019>    

        If Cmd1.ActiveTipCommand.TipID = "" Then
            InsertionPointAfterMove = CMDs2.CurrentCommand
            Exit Sub
        End If

        ' Adds a new command of Cmd1's type and takes it as CMDs2's current command. DoEvents lets
        ' pending UI messages run before it is edited.
        CMDs2.Add(Cmd1.Type, True)
        Cmd3 = CMDs2.CurrentCommand
        System.Windows.Forms.Application.DoEvents()

        CadenaTip1 = Cmd1.ActiveTipCommand.TipID
        ' Replace with no count removes every occurrence of each prefix. For example, "T2A90B0"
        ' becomes "A90B0" and then "T1A90B0", or "T1A90B0C0" when a C axis is present.
        CadenaTip1 = Replace(CadenaTip1, "T1", "", 1)
        CadenaTip1 = Replace(CadenaTip1, "T2", "", 1)
        CadenaTip1 = Replace(CadenaTip1, "T3", "", 1)
        CadenaTip1 = Replace(CadenaTip1, "T4", "", 1)
        CadenaTip1 = Replace(CadenaTip1, "T5", "", 1)

        If CAxisPresent = True Then
            Cmd3.ActiveTipCommand.TipID = "T1" & CadenaTip1 & "C0"
        Else
            Cmd3.ActiveTipCommand.TipID = "T1" & CadenaTip1
        End If


        '<\Caso tipangle insdie a Scan October 8 ,2019>     
        InsertionPointAfterMove = Cmd3

    End Sub


    ''' <summary>
    ''' Copies the FROMTARGET 3D point of the tactile feature onto the laser feature. It uses the
    ''' module-level X1/Y1/Z1 as scratch, so their previous values are overwritten. It returns False
    ''' when CmdLaser is Nothing or an exception is raised (after showing its message). Otherwise it
    ''' returns True, including when either FeatureCommand is Nothing and nothing is copied.
    ''' </summary>
    Public Function UpdateReportVector(ByVal CmdTactile As PCDLRN.Command, ByVal CmdLaser As PCDLRN.Command) As Boolean
        Dim FeatPCDTactile As PCDLRN.FeatCmd
        Dim FeatPCDLaser As PCDLRN.FeatCmd
        UpdateReportVector = False
        Try
            If CmdLaser Is Nothing Then
                UpdateReportVector = False
                Exit Function
            End If

            FeatPCDTactile = CmdTactile.FeatureCommand
            FeatPCDLaser = CmdLaser.FeatureCommand

            If Not FeatPCDTactile Is Nothing And Not FeatPCDLaser Is Nothing Then
                FeatPCDTactile.GetPoint(PCDLRN.FPOINT_TYPES.PCDLRN_FPTFROMTARGET, PCDLRN.FDATA_DATASET.PCDLRN_DS_3D, X1, Y1, Z1)
                FeatPCDLaser.PutPoint(PCDLRN.FPOINT_TYPES.PCDLRN_FPTFROMTARGET, PCDLRN.FDATA_DATASET.PCDLRN_DS_3D, X1, Y1, Z1)
            End If

            UpdateReportVector = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Procedures - UpdateReportVector() ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function
    ''' <summary>
    ''' Reads the first line of a language file picked by substrings of PcdmisVersion. Because of On
    ''' Error Resume Next, a missing or unreadable file leaves LanguageName as initialised instead
    ''' of raising an error.
    ''' </summary>
    Sub DeterminePCDMISLanguage()
        Dim LanguageName As String
        LanguageName = ""
        On Error Resume Next
        '2013 MR1 language file 
        If InStr(1, PcdmisVersion, "2013 MR1") <> 0 Then
            ' File number 1 is fixed, so it must not be open elsewhere when this runs.
            FileOpen(1, "C:\ProgramData\WAI\PC-DMIS\2013 MR1\language.dat", OpenMode.Input)
            LanguageName = LineInput(1)
            FileClose(1)
            '2014 - 2015 language file
        ElseIf InStr(1, PcdmisVersion, "2014") <> 0 Or InStr(1, PcdmisVersion, "2015") <> 0 Then
            FileOpen(1, "C:\ProgramData\WAI\language.dat", OpenMode.Input)
            LanguageName = LineInput(1)
            FileClose(1)
        Else
            '2016 -2017 - 2018 language file
            FileOpen(1, "C:\ProgramData\Hexagon\language.dat", OpenMode.Input)
            LanguageName = LineInput(1)
            FileClose(1)

        End If

        ' Upper-cased and trimmed, so it can be compared directly with "EN" and "ES" elsewhere.
        strPCDMISLanguage = UCase(Trim(LanguageName))

    End Sub
    ''' <summary>
    ''' Maps the host's version string to a number in PCDMIS_Version(0). The branches are tested in
    ''' order, which is why the first year test explicitly excludes its ".1" form, which would
    ''' otherwise match it. Unrecognised strings fall back to "Major.Minor"; for example, 14 and 2
    ''' give 14.2.
    ''' </summary>
    Sub DeterminePCDMISVersion()

        PcdmisVersion = PCDApp.VersionString


        If InStr(1, PcdmisVersion, "2013") <> 0 And InStr(1, PcdmisVersion, "MR1") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 8.1
        ElseIf InStr(1, PcdmisVersion, "2014") <> 0 And InStr(1, PcdmisVersion, "2014.1") = 0 Then
            PCDMIS_Version(0).dblVersionNumber = 9.0
        ElseIf InStr(1, PcdmisVersion, "2014.1") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 9.1
        ElseIf InStr(1, PcdmisVersion, "2015.0") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 10.0
        ElseIf InStr(1, PcdmisVersion, "2015.1") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 10.1
        ElseIf InStr(1, PcdmisVersion, "2016.0") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 11.0
        ElseIf InStr(1, PcdmisVersion, "2016.1") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 11.1
        ElseIf InStr(1, PcdmisVersion, "2017 R1") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 12.1
        ElseIf InStr(1, PcdmisVersion, "2017 R2") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 12.2
        ElseIf InStr(1, PcdmisVersion, "2018 R1") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 13.1
        ElseIf InStr(1, PcdmisVersion, "2018 R2") <> 0 Then
            PCDMIS_Version(0).dblVersionNumber = 13.2
        Else
            PCDMIS_Version(0).dblVersionNumber = CDbl(CStr(PCDApp.MajorVersion) & "." & CStr(PCDApp.MinorVersion))
        End If
    End Sub
    ''' <summary>
    ''' Returns through dblAngle the reciprocal of the tangent of APD divided by the difference of
    ''' the two MD values, taken as degrees. For example, MD values of 10 and 8 and an APD of 90
    ''' give 45 degrees, a tangent of 1 and an angle of 1. CDbl raises an error if a field's text is
    ''' not numeric.
    ''' </summary>
    Sub CalculoAnguloCono(ByRef PCDCmd As PCDLRN.Command, ByRef dblAngle As Double)

        Dim Dbl1 As Double
        Dim Dbl2 As Double
        Dim dblRes As Double
        Dim dblTangent As Double

        Dim stg1 As String
        Dim stg2 As String
        Dim stg3 As String

        stg1 = PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_MD, 1)

        stg2 = PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_MD, 2)
        stg3 = PCDCmd.GetText(PCDLRN.ENUM_FIELD_TYPES.PCDLRN_FIELD_APD, 0)

        Dbl1 = CDbl(stg1)
        Dbl2 = CDbl(stg2)
        Dim dbl3 = CDbl(stg3)
        'Projected height 
        dblRes = Dbl1 - Dbl2
        'Inverse tangent
        dblTangent = Math.Tan(dbl3 / dblRes * Math.PI / 180)
        dblAngle = 1 / dblTangent

    End Sub
    ''' <summary>
    ''' Finds Cmd1 in ScanCommand by comparing the two-number unique ID from GetUniqueID.
    ''' StartingPoint is set to the match index plus one. intNumberOfCommands is taken from the
    ''' first EndMeasureCommand flag at or after the match: with a match at 3 and a flag at 6, it is
    ''' 2. If there is no match, ScanComandToCreate is untouched and i ends one past
    ''' ScanCommandCounter.
    ''' </summary>
    Sub IdentifyScanToCreate(ByRef ScanComandToCreate As PCDLRN.Command, ByRef intNumberOfCommands As Integer, ByRef StartingPoint As Integer)

        Dim X1 As Double
        Dim Y1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim cmdCompare As PCDLRN.Command
        Dim i As Integer
        Dim j As Integer

        X1 = 0.0#
        Y1 = 0.0#
        X2 = 0.0#
        Y2 = 0.0#

        cmdCompare = Cmd1
        cmdCompare.GetUniqueID(X1, Y1)

        'Encontrar 1 scan, desde 1 hasta ScanCommandCounter

        For i = 1 To ScanCommandCounter

            If Not ScanCommand(i) Is Nothing Then

                cmdCompare = ScanCommand(i)
                cmdCompare.GetUniqueID(X2, Y2)

            End If

            If X1 = X2 And Y1 = Y2 Then
                ScanComandToCreate = ScanCommand(i)
                System.Windows.Forms.Application.DoEvents()
                Exit For
            End If
        Next

        StartingPoint = i + 1

        For j = i To ScanCommandCounter

            If EndMeasureCommand(j) = True Then

                intNumberOfCommands = j - i - 1
                System.Windows.Forms.Application.DoEvents()
                Exit For
            End If

        Next

    End Sub


    ''' <summary>
    ''' Walks every command of PCDPP1, yielding on each pass so the UI stays responsive and progress
    ''' can be reported. Each scan takes the next ScanCommand slot. A directly following
    ''' END_MEAS_STEP takes the slot after it, flagged True in EndMeasureCommand, so both arrays
    ''' share one index sequence.
    ''' </summary>
    Public Async Function SearchAllThePartprogramForScans() As Task

        CMDs1 = PCDPP1.Commands
        ScanCommandCounter = 0

        For i As Integer = 1 To CMDs1.Count

            ' From index 9998, the array grows so the counter stays within bounds; Preserve keeps
            ' the stored commands.
            If i >= 9998 Then
                ReDim Preserve ScanCommand(i + 1)
            End If

            Await Task.Yield()

            If CMDs1.Item(i).IsScan = True Or CMDs1.Item(i).IsBasicScan = True Then ' ALERTA 5 PM 27 DICIEMBRE 2021 

                ThereAreScanCommands = True
                ScanCommandCounter = ScanCommandCounter + 1
                ScanCommand(ScanCommandCounter) = CMDs1.Item(i)
                ConversionContext.Diagnostics.RecordInfo("Found SCAN: " & ScanCommand(ScanCommandCounter).ID & " - " & ScanCommand(ScanCommandCounter).TypeDescription)
                'SEARCHING FOR THE END OF THE SCAN TO CREATE LATER CLOUD POINTS ON CLIPPING>

                If CMDs1.Item(i + 1) Is Nothing Then
                    ' Returning here also skips the final diagnostic entry and the progress reset
                    ' at the end.
                    Exit Function
                End If

                If CMDs1.Item(i + 1).Type = PCDLRN.PCDLRN_CMD_TYPES.PCD_END_MEAS_STEP Then
                    ScanCommandCounter = ScanCommandCounter + 1
                    EndMeasureCommand(ScanCommandCounter) = True

                    Await Task.Yield()

                Else
                    ' Marks the next slot as not an end marker; a later scan will take that slot.
                    EndMeasureCommand(ScanCommandCounter + 1) = False
                End If

            End If

            ' Rounding the ratio to two decimals gives whole-percent steps. For example, command
            ' 50 of 200 reports 25.
            Dim intProgressPercent As Integer = Math.Round(i / TotalCommands, 2) * 100
            RunProgress?.Report(New ConversionProgress() With {.Percent = intProgressPercent})

        Next
        ConversionContext.Diagnostics.RecordInfo("#")
        ' Progress returns to 0 once the scan search is finished.
        RunProgress?.Report(New ConversionProgress() With {.Percent = 0})
    End Function

End Module
