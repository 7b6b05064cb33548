' Closes the feature that the recorded hits were building, using the PCDLRN command list.
' Depending on which pending flag is set, it appends a measured plane, line or set named after
' CmdMemory(0), fills its items with the IDs in CmdMemory(1..HitCounter), then clears that memory,
' the flag and the group references. The three flag checks are independent, and each loop step
' yields to the caller. A scan-driven measurement is closed with an end-invisible-mode command.
Imports PCDLRN

Partial Module Procedures

    Public Async Function CasoEndMeasure() As Task
        ' The insertion point is placed after the current last command, so each Add below lands at
        ' the end of the list.
        CMDs2.InsertionPointAfter(CMDs2.LastCommand)

        If NextFeatureIsMeasPlane Then
            CMDs2.Add(PCDLRN.OBTYPE.MeasurePlane, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.ID = CmdMemory(0).ID
            Await Task.Yield
            For ct1 = 1 To HitCounter
                ' Item ct1 gets the ID of the ct1-th remembered hit; with HitCounter 3, items 1, 2
                ' and 3 are filled, and with 0 no items are added.
                RetVal = Cmd2.PutText(CmdMemory(ct1).ID, PCDLRN.ENUM_FIELD_TYPES.FT_ITEM, ct1)
                CmdMemory(ct1) = Nothing
                Await Task.Yield
            Next
            CmdMemory(0) = Nothing
            HitCounter = 0
            NextFeatureIsMeasPlane = False
            CMD_End_GRP = Nothing
            ' The start group command's combo box is set to NO and redrawn before its reference is
            ' dropped.
            RetVal = CMD_Start_GRP.PutText("NO", PCDLRN.ENUM_FIELD_TYPES.FT_COMBOBOX, 0)
            CMD_Start_GRP.ReDraw()
            CMD_Start_GRP = Nothing
        End If

        Await Task.Yield
        If NextFeatureIsMeasLine Then
            CMDs2.Add(PCDLRN.OBTYPE.MeasureLine, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.ID = CmdMemory(0).ID
            RetVal = Cmd2.PutText("D3", PCDLRN.ENUM_FIELD_TYPES.FT_STRING, 0) 'to be select auto MD
            ' If the D3 text is rejected, 3D is tried instead.
            If Not RetVal Then
                RetVal = Cmd2.PutText("3D", PCDLRN.ENUM_FIELD_TYPES.FT_STRING, 0) 'to be select auto MD (Aggiunta 3D 17/01/2020)
            End If
            For ct1 = 1 To HitCounter
                RetVal = Cmd2.PutText(CmdMemory(ct1).ID, PCDLRN.ENUM_FIELD_TYPES.FT_ITEM, ct1)
                CmdMemory(ct1) = Nothing
                Await Task.Yield
            Next
            CmdMemory(0) = Nothing
            HitCounter = 0
            NextFeatureIsMeasLine = False
            CMD_End_GRP = Nothing
            RetVal = CMD_Start_GRP.PutText("NO", PCDLRN.ENUM_FIELD_TYPES.FT_COMBOBOX, 0)
            CMD_Start_GRP.ReDraw()
            CMD_Start_GRP = Nothing
        End If

        If NextFeatureIsMeasSET Then
            CMDs2.Add(PCDLRN.OBTYPE.MeasureSet, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.ID = CmdMemory(0).ID
            For ct1 = 1 To HitCounter
                RetVal = Cmd2.PutText(CmdMemory(ct1).ID, PCDLRN.ENUM_FIELD_TYPES.FT_ITEM, ct1)
                CmdMemory(ct1) = Nothing
                Await Task.Yield
            Next
            CmdMemory(0) = Nothing
            HitCounter = 0
            NextFeatureIsMeasSET = False
            CMD_End_GRP = Nothing
            RetVal = CMD_Start_GRP.PutText("NO", PCDLRN.ENUM_FIELD_TYPES.FT_COMBOBOX, 0)
            CMD_Start_GRP.ReDraw()
            CMD_Start_GRP = Nothing
        End If

        If EndMEASFromScan Then
            EndMEASFromScan = False
            ConvertingScan = False
            ' HitCounter is reset here, but CmdMemory is left unchanged.
            CMDs2.Add(PCDLRN.OBTYPE.MEndInvisibleMode, True)
            HitCounter = 0
        End If

    End Function

End Module
