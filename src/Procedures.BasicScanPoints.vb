' Converts a scan command read through Cmd1 into separate single-point commands in CMDs2, then
' adds one command of type 596 that lists those points by ID. Points are copied block by block:
' after each block Cmd1 moves forward, and every type-214 command starts another block whose
' points follow on with consecutive numbering. Move, rotary and tip commands met in between are
' handed to the Caso* helpers, and the next block is then inserted after TmpoCmd. The walk ends at
' a PCD_END_MEAS_STEP command, or after one block when ThisIsABasicScanAlone is set, and then
' clears the shared group and point references.
Imports LaserConverter.Models.Localization

Partial Module Procedures

#Region "Methods"

    ''' <summary>
    ''' Reads and writes module-level state: Cmd1 must sit on the source scan, and CMD_Start_GRP,
    ''' CMD_End_GRP, ScanName and CMDs2 must be set before the call; CmdMemory must hold every point
    ''' index reached.
    ''' </summary>
    Public Async Function CreateAllThePointsOfBasicScans() As Task
        Dim npoints As Long
        Dim xpoints As Long
        Dim firstPoint As Long
        Dim pointsInScan As Long
        Dim CasuisticaInsideAScanWasAToolord As Boolean
        Dim TmpoCmd As PCDLRN.Command
        ' npoints counts the points of all blocks together, so the final list can name each of
        ' them.
        npoints = 0
        TmpoCmd = Nothing
        CasuisticaInsideAScanWasAToolord = False
        InVal = Cmd1.GetText(CType(70, PCDLRN.ENUM_FIELD_TYPES), 0) ' Number of points
        firstPoint = 1
        ' The first block's points are placed right after the start group command.
        CMDs2.InsertionPointAfter(CMD_Start_GRP)
        Await Task.Yield()
' Each block re-enters here with Cmd1 on its own source command and firstPoint one past the last
' point already created.
Loopdemnuevo:
        InVal = Cmd1.GetText(CType(70, PCDLRN.ENUM_FIELD_TYPES), 0) ' Number of points
        ' The count text is parsed as a Double and rounded to Long, so "12" gives 12 points.
        pointsInScan = CLng(CDbl(InVal))
        xpoints = 1
        ' ct1 runs on across blocks: a first block of 3 fills 1 to 3, and a second block of 2 then
        ' fills 4 to 5, giving IDs PNT_4_ and PNT_5_ followed by ScanName.
        For ct1 = firstPoint To pointsInScan + firstPoint - 1
            CmdMemory(ct1) = CMDs2.Add(CType(271, PCDLRN.OBTYPE), False)
            CmdMemory(ct1).ID = "PNT_" & ct1 & "_" & ScanName
            ' When the thickness converts to zero, a "none" label and "0" are written; otherwise a
            ' theoretical label and the thickness text itself go to field 77 at index 1.
            If CShort(ScanThiknessValue) = 0 Then
                ' Only the "ES" and "EN" settings write a label; any other language leaves field
                ' 41 untouched.
                If strPCDMISLanguage = "ES" Then
                    RetVal = CmdMemory(ct1).PutText("ESPESOR_NING", CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
                End If
                If strPCDMISLanguage = "EN" Then
                    RetVal = CmdMemory(ct1).PutText("THIKNESS_NONE", CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
                End If
                RetVal = CmdMemory(ct1).PutText("0", CType(77, PCDLRN.ENUM_FIELD_TYPES), 1)
            Else
                If strPCDMISLanguage = "ES" Then
                    RetVal = CmdMemory(ct1).PutText("ESPESOR_TEÓRICO", CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
                End If
                If strPCDMISLanguage = "EN" Then
                    RetVal = CmdMemory(ct1).PutText("THIKNESS_THEO", CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
                End If
                RetVal = CmdMemory(ct1).PutText(ScanThiknessValue, CType(77, PCDLRN.ENUM_FIELD_TYPES), 1)
            End If
            If strPCDMISLanguage = "EN" Then
                RetVal = CmdMemory(ct1).PutText("YES", CType(43, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            If strPCDMISLanguage = "ES" Then
                RetVal = CmdMemory(ct1).PutText("SI", CType(43, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            Await Task.Yield()
            ' xpoints restarts at 1 for each block and indexes the point inside Cmd1, while the
            ' new command is always written at index 0; some source values go to two or three
            ' target fields.
            InVal = Cmd1.GetText(CType(7, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(7, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(19, PCDLRN.ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(22, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(22, PCDLRN.ENUM_FIELD_TYPES), 0)
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(8, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(8, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(20, PCDLRN.ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(23, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(23, PCDLRN.ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(9, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(9, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(21, PCDLRN.ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(24, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(24, PCDLRN.ENUM_FIELD_TYPES), 0)
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(16, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(16, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(25, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(31, PCDLRN.ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(17, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(17, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(26, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(32, PCDLRN.ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(18, PCDLRN.ENUM_FIELD_TYPES), xpoints)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(18, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(27, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = CmdMemory(ct1).PutText(InVal, CType(33, PCDLRN.ENUM_FIELD_TYPES), 0)
            Await Task.Yield()
            If strPCDMISLanguage = "EN" Then
                RetVal = CmdMemory(ct1).PutText("YES", CType(43, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            If strPCDMISLanguage = "ES" Then
                RetVal = CmdMemory(ct1).PutText("SI", CType(43, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            ' The values from here to the corrector fields are fixed and are the same for every
            ' point, whatever the source holds.
            RetVal = CmdMemory(ct1).PutText("0", CType(555, PCDLRN.ENUM_FIELD_TYPES), 0) ' Tool index
            RetVal = CmdMemory(ct1).PutText("2", CType(559, PCDLRN.ENUM_FIELD_TYPES), 0) ' Take off & clear by
            RetVal = CmdMemory(ct1).PutText("3B", CType(855, PCDLRN.ENUM_FIELD_TYPES), 0) ' Alignment du plan d accostage
            RetVal = CmdMemory(ct1).PutText("NORMAL", CType(865, PCDLRN.ENUM_FIELD_TYPES), 0) ' Alignment vector du plan d accostage
            RetVal = CmdMemory(ct1).PutText("2", CType(899, PCDLRN.ENUM_FIELD_TYPES), 0) ' Distance de sortie
            RetVal = CmdMemory(ct1).PutText("3", CType(900, PCDLRN.ENUM_FIELD_TYPES), 0) ' Distance de degagement
            Await Task.Yield()
            RetVal = CmdMemory(ct1).PutText("100", CType(603, PCDLRN.ENUM_FIELD_TYPES), 0) ' Vitesse
            RetVal = CmdMemory(ct1).PutText("0", CType(604, PCDLRN.ENUM_FIELD_TYPES), 0) ' Vitesse de palpage
            RetVal = CmdMemory(ct1).PutText("0", CType(614, PCDLRN.ENUM_FIELD_TYPES), 0) ' Vitesse de degagement
            RetVal = CmdMemory(ct1).PutText("100", CType(615, PCDLRN.ENUM_FIELD_TYPES), 0) ' Acceleration express
            RetVal = CmdMemory(ct1).PutText("2", CType(75, PCDLRN.ENUM_FIELD_TYPES), 0) ' Limit
            RetVal = CmdMemory(ct1).PutText("1.5", CType(80, PCDLRN.ENUM_FIELD_TYPES), 1) ' Hub distance : Translation avant dangle
            Await Task.Yield()
            RetVal = CmdMemory(ct1).PutText("", CType(524, PCDLRN.ENUM_FIELD_TYPES), 0) ' CORRECTOR X :
            RetVal = CmdMemory(ct1).PutText("", CType(525, PCDLRN.ENUM_FIELD_TYPES), 0) ' CORRECTOR Y :
            RetVal = CmdMemory(ct1).PutText("", CType(526, PCDLRN.ENUM_FIELD_TYPES), 0) ' CORRECTOR Z :
            Await Task.Yield()
            ' And binds tighter than Or, so the cloud name is set when a cloud exists and either
            ' ScanConversionType is 2 or GlobalConversionType is 1.
            If PointCloudCreated = True And ScanConversionType = 2 Or PointCloudCreated = True And GlobalConversionType = 1 Then
                RetVal = CmdMemory(ct1).PutText(NewPointCloudName, CType(3, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            npoints = npoints + 1
            xpoints = xpoints + 1
            ' Progress is reported only when both commands exist, using a localized format with an
            ' English fallback.
            If Not Cmd1 Is Nothing And Not CmdMemory(ct1) Is Nothing Then
                RunProgress?.Report(New Services.ConversionProgress() With {.StatusText = LocalizedResource.LookupFormat("Status_ConvertedCommand_Format", "Converted command    {0} Type: {1}  >>>>  {2} Type: {3}", Cmd1.ID, Cmd1.TypeDescription, CmdMemory(ct1).ID, CmdMemory(ct1).TypeDescription)})
            End If
            Await Task.Yield()
        Next
' Walks forward through the source program one command at a time; int1 follows Cmd1's position.
NextCommand:
        Cmd1.Next()
        int1 = int1 + 1
        If Cmd1.Type = 214 And ThisIsABasicScanAlone = False Then ' We have not found the next GOTO commando
            ' After the For loop ct1 is one past the last point created, so the next block carries
            ' on the numbering.
            firstPoint = ct1
            ' With no motion or tip command in between, the next points go after the last point
            ' created; otherwise they go after TmpoCmd, and the flag is reset for later blocks.
            If CasuisticaInsideAScanWasAToolord = False Then
                CMDs2.InsertionPointAfter(CmdMemory(ct1 - 1))  ' Situamos las operaciones de multipunto despues del ultimo punto INNER CIRCLE
            Else
                CMDs2.InsertionPointAfter(TmpoCmd)  ' Situamos las operaciones de multipunto despues del ultimo punto INNER CIRCLE
                CasuisticaInsideAScanWasAToolord = False
            End If
            Await Task.Yield()
            GoTo Loopdemnuevo
        End If
        ' A lone basic scan finishes after its first block, whatever command follows it.
        If Cmd1.Type = PCDLRN.PCDLRN_CMD_TYPES.PCD_END_MEAS_STEP Or ThisIsABasicScanAlone = True Then
            ' Steps back one so Cmd1 sits on the command before the end step, with int1 reduced to
            ' match.
            Cmd1.Prev()
            int1 = int1 - 1
            CMDs2.InsertionPointAfter(CMD_End_GRP)
            RetVal = CMD_Start_GRP.PutText("NO", CType(136, PCDLRN.ENUM_FIELD_TYPES), 0)
            ' The list command goes after the end group; its ID is ScanName, the same suffix used
            ' in every point ID.
            CMDs2.Add(CType(596, PCDLRN.OBTYPE), True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.ID = ScanName
            ' Entry ct1 gets PNT_ct1_ followed by ScanName, which matches the IDs built above only
            ' if ScanName has not changed during the call.
            For ct1 = 1 To npoints
                Await Task.Yield()
                RetVal = Cmd2.PutText("PNT_" & ct1 & "_" & ScanName, CType(3, PCDLRN.ENUM_FIELD_TYPES), ct1)
            Next
            ' Clearing the group references, the used CmdMemory slots and ConvertingScan leaves no
            ' state from this scan for the next conversion.
            CMD_Start_GRP = Nothing
            CMD_End_GRP = Nothing
            For ct1 = 1 To npoints
                CmdMemory(ct1) = Nothing
            Next
            ConvertingScan = False
            GoTo FinishThisConversion
        ElseIf Cmd1.Type = PCDLRN.DMIS_CMDS.CMD_MOVE Or Cmd1.Type = PCDLRN.DMIS_CMDS.CMD_CLEARPMOVEPOINT Or Cmd1.Type = PCDLRN.DMIS_CMDS.CMD_MOVEPOINT Or Cmd1.Type = PCDLRN.DMIS_CMDS.CMD_MOVEPOINTCPLATE Then
            If ConvertMachineMotion = True Then
                CasoMachineMovesInsideAScan(TmpoCmd)
                CasuisticaInsideAScanWasAToolord = True
            End If
        ElseIf Cmd1.Type = PCDLRN.DMIS_CMDS.CMD_MOVEROTAB Then
            If ConvertMachineMotion = True Then
                CasoRotABInsdideAScan(TmpoCmd)
                CasuisticaInsideAScanWasAToolord = True
            End If
        ElseIf Cmd1.Type = PCDLRN.OBTYPE.PCD_TIP_COMMAND Then
            If ConvertTools = True Then
                CasoTipAngleInsideAScan(TmpoCmd)
                CasuisticaInsideAScanWasAToolord = True
            End If
        End If
        ' Any other command type is passed over and the walk continues with the next one.
        GoTo NextCommand
FinishThisConversion:
    End Function

#End Region

End Module
