' Expands a plane-line drawing-view command (Cmd1) into one PL3D point command per point, then
' adds a closing view command that lists them all. The point count comes from Cmd1, and for PL2L
' it is multiplied by a second count. Each point copies Cmd1's per-point values at its own index
' and its shared values at index 0. New points are held in CmdMemory(1..n), and CmdMemory(0) must
' already hold the command whose ID serves as the base name. CMD_Start_GRP must be set before the
' call; it and the CmdMemory slots are released at the end.
Imports System.Drawing.Design
Imports System.Windows.Threading
Imports Common.Debugging
Imports Common.Logging
Imports Common.UI
Imports PCDLRN
Imports Microsoft.VisualBasic.FileIO
Imports Serilog
Imports Serilog.Core

Partial Module Procedures

    Public Async Function CasoPlaneLine() As Task

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_70_COL, 0)
        ' CShort limits the count to the Short range, so non-numeric or out-of-range text throws
        ' before any command is added.
        Dim MaxValInt As Long = CShort(InVal)
        ' For PL2L the total is the product of both counts, e.g. INP_70 "4" and INP_71 "3" give 12
        ' points; every other type uses the first count alone.
        If Cmd1.Type = OBTYPE.CMD_DWGVIEW_PL2L Then
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_71_COL, 0)
            Dim VecMaxValInt As Long = CShort(InVal)

            MaxValInt *= VecMaxValInt
        End If

        ' New point commands go directly after the start group command.
        CMDs2.InsertionPointAfter(CMD_Start_GRP)

        ' Task.Yield lets other queued work on the current context run before the method resumes;
        ' the later yields break the edits into batches the same way.
        Await Task.Yield()

        ct1 = 1
        While ct1 <= MaxValInt
            CMDs2.Add(OBTYPE.CMD_DWGVIEW_PL3D, True)
            Cmd2 = CMDs2.CurrentCommand
            ' A base ID "PL1" gives point IDs "PL1_PT_1", "PL1_PT_2" and so on.
            Cmd2.ID = (CmdMemory(0).ID & "_PT_" & ct1)
            Cmd2.FeatureCommand.AutoPH9 = False

            Await Task.Yield()

            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_41_COL, 0) '  okey
            ' A thickness of "0" gets a language-specific "none" label in INP_41; if the language
            ' is neither ES nor EN, INP_41 is left unwritten in that branch.
            If Cmd1.GetText(ENUM_FIELD_TYPES.INP_77_COL, 0) = "0" Then
                If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("ESPESOR_NING", ENUM_FIELD_TYPES.INP_41_COL, 0)
                If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("THICKNESS_NONE", ENUM_FIELD_TYPES.INP_41_COL, 0)
                RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.INP_77_COL, 0) ' okey
            Else
                InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_77_COL, 0) ' okey
                RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_77_COL, 0) ' okey
                InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_41_COL, 0) '  okey
                RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_41_COL, 0) ' okey
            End If
            ' Per-point values are read at index ct1 of Cmd1 and written at index 0 of the point,
            ' some into two fields.
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_7_COL, ct1) ' delta I
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_7_COL, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_19_COL, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_22_COL, ct1) '  okey
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_22_COL, 0)

            Await Task.Yield()

            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_8_COL, ct1)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_8_COL, 0) ' delta I okey
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_20_COL, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_23_COL, ct1)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_23_COL, 0) ' delta K, 

            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_9_COL, ct1)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_9_COL, 0) ' Delta J
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_21_COL, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_24_COL, ct1) ' Delta K
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_24_COL, 0) ' Delta K

            Await Task.Yield()

            ' Each angle value is written into three fields of the point.
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_16_COL, ct1)   ' Delta IA
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_16_COL, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_25_COL, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_31_COL, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_17_COL, ct1) ' Delta JA
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_17_COL, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_26_COL, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_32_COL, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_18_COL, ct1) ' Delta KA
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_18_COL, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_27_COL, 0)
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_33_COL, 0)

            Await Task.Yield()

            ' These values come from index 0 of Cmd1, so every point gets the same ones.
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_524_COL, 0) ' okey
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_524_COL, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_525_COL, 0) ' okey
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_525_COL, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.INP_526_COL, 0) ' okey
            RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.INP_526_COL, 0)

            Await Task.Yield()

            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("YES", ENUM_FIELD_TYPES.INP_43_COL, 0)
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("SI", ENUM_FIELD_TYPES.INP_43_COL, 0)

            RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.INP_555_COL, 0) ' Visual Help
            RetVal = Cmd2.PutText("2", ENUM_FIELD_TYPES.INP_559_COL, 0) 'AutoDraw Vectores

            Await Task.Yield()

            RetVal = Cmd2.PutText("3B", ENUM_FIELD_TYPES.INP_855_COL, 0)
            RetVal = Cmd2.PutText("NORMAL", ENUM_FIELD_TYPES.INP_865_COL, 0)
            RetVal = Cmd2.PutText("100", ENUM_FIELD_TYPES.INP_603_COL, 0)
            RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.INP_604_COL, 0)

            RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.INP_614_COL, 0)
            RetVal = Cmd2.PutText("100", ENUM_FIELD_TYPES.INP_615_COL, 0)

            Await Task.Yield()

            ' In auto mode the two clipping fields get fixed values "2" and "3"; otherwise they
            ' get the global point counts.
            If ClippingParametersAuto = True Then
                RetVal = Cmd2.PutText("2", ENUM_FIELD_TYPES.INP_899_COL, 0)
                RetVal = Cmd2.PutText("3", ENUM_FIELD_TYPES.INP_900_COL, 0)
            Else
                RetVal = Cmd2.PutText(HCSurfacePoints, ENUM_FIELD_TYPES.INP_899_COL, 0)
                RetVal = Cmd2.PutText(VCSurfacePoints, ENUM_FIELD_TYPES.INP_900_COL, 0)
            End If

            ' A point cloud name is written only when a cloud exists and the conversion type is 1.
            If PointCloudCreated And GlobalConversionType = 1 Then
                RetVal = Cmd2.PutText(NewPointCloudName, ENUM_FIELD_TYPES.INP_3_COL, 0)
            End If
            ' Kept so the closing loop can read each point's ID by its number.
            CmdMemory(ct1) = Cmd2

            ct1 += 1
        End While

        ' Only PL2L and PL2C add a closing command here; for any other type nothing is added.
        CMDs2.InsertionPointAfter(CMDs2.LastCommand) '   End of Point Cloud VOR
        If Cmd1.Type = OBTYPE.CMD_DWGVIEW_PL2L Then
            CMDs2.Add(OBTYPE.CMD_DWGVIEW_VWS, True)
        End If
        If Cmd1.Type = OBTYPE.CMD_DWGVIEW_PL2C Then
            CMDs2.Add(OBTYPE.CMD_DWGVIEW_VWC, True)
        End If

        Await Task.Yield()

        ' The closing command takes the base ID, so it is named "PL1" while its points are
        ' "PL1_PT_n".
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = CmdMemory(0).ID
        RetVal = Cmd2.PutText("3D", ENUM_FIELD_TYPES.INP_131_COL, 0)
        ' PutText returns False when "3D" is not accepted, and then "D3" is tried.
        If RetVal = False Then RetVal = Cmd2.PutText("D3", ENUM_FIELD_TYPES.INP_131_COL, 0)

        Await Task.Yield()

        ct1 = 1
        While ct1 <= MaxValInt
            ' Point n's ID goes into slot n of the closing command, so the list order follows the
            ' point numbering.
            RetVal = Cmd2.PutText(CmdMemory(ct1).ID, ENUM_FIELD_TYPES.INP_3_COL, ct1)
            CmdMemory(ct1) = Nothing

            Await Task.Yield()

            ct1 += 1
        End While
        CMD_End_GRP = Nothing

        ' The start group gets "NO" in INP_136 and is redrawn so the change shows before the
        ' reference is dropped.
        RetVal = CMD_Start_GRP.PutText("NO", ENUM_FIELD_TYPES.INP_136_COL, 0)
        CMD_Start_GRP.ReDraw()
        CMD_Start_GRP = Nothing

        ' This pass also clears slot 0, which the earlier loop did not touch.
        ct1 = 0
        While ct1 <= MaxValInt
            CmdMemory(ct1) = Nothing
            ct1 += 1
        End While

    End Function
End Module
