' Converts source commands held in Cmd1 into new PC-DMIS commands appended to CMDs2.
' CasoMeasuredPlaneLineSet stores Cmd1 in CmdMemory and sets a flag by its type. It then adds a
' visible GROUP and ENDGROUP pair, keeping their handles in CMD_Start_GRP and CMD_End_GRP.
' CasoScanToGeneric writes a banner of standalone comments, then a POINT with Cmd1's ID built from
' the scan's center and base vector, and logs a warning. Both expect Cmd1 and CMDs2 to be set
' before the call and reuse the shared Cmd3 handle.
Partial Module Procedures
#Region "MEASURED PLANE LINE SET"

    Public Async Function CasoMeasuredPlaneLineSet() As Task

        CmdMemory(0) = Cmd1

        ' Only a matching flag is set to True; none is set to False here, so a flag set for an
        ' earlier command stays set.
        If Cmd1.Type = PCDLRN.OBTYPE.MeasurePlane Then NextFeatureIsMeasPlane = True
        If Cmd1.Type = PCDLRN.OBTYPE.MeasureLine Then NextFeatureIsMeasLine = True
        If Cmd1.Type = PCDLRN.OBTYPE.MeasureSet Then NextFeatureIsMeasSET = True

        CMDs2.Add(PCDLRN.OBTYPE.GROUP, True)
        Cmd3 = CMDs2.LastCommand

        Await Task.Yield()
        ' A converted scan names the group from ScanName, and otherwise the source ID is used, so
        ' PLN1 gives PLN1_GRP. If a basic scan is next and no conversion is running, the group
        ' keeps the ID it was created with.
        If NextFeatureIsBasicScan = False And ConvertingScan = False Then

            Cmd3.ID = Cmd1.ID & "_GRP"

        End If

        If ConvertingScan = True Then

            Cmd3.ID = ScanName & "_GRP"

        End If

        ' For Spanish the accented text is tried first, and the plain form only if PutText returns
        ' False. For any language other than ES or EN nothing is written and RetVal keeps its
        ' earlier value.
        If strPCDMISLanguage = "ES" Then RetVal = Cmd3.PutText("Sí", PCDLRN.ENUM_FIELD_TYPES.VIS_GROUP, 0)
        If Not RetVal And strPCDMISLanguage = "ES" Then RetVal = Cmd3.PutText("SI", PCDLRN.ENUM_FIELD_TYPES.VIS_GROUP, 0)
        If strPCDMISLanguage = "EN" Then RetVal = Cmd3.PutText("YES", PCDLRN.ENUM_FIELD_TYPES.VIS_GROUP, 0)

        Await Task.Yield()

        ' Clearing Cmd3 keeps the shared handle from pointing at the group start, which stays
        ' reachable through CMD_Start_GRP.
        CMD_Start_GRP = Cmd3
        Cmd3 = Nothing

        CMDs2.Add(PCDLRN.OBTYPE.ENDGROUP, True)
        CMD_End_GRP = CMDs2.LastCommand

    End Function

#End Region

#Region "SCAN TO GENERIC"

    Public Async Function CasoScanToGeneric() As Task

        Await Task.Yield()

        ' The banner is two "**" lines, a caption naming the source ID, and two more "**" lines.
        CMDs2.Add(PCDLRN.OBTYPE.PCDCOMMENT, True)
        Cmd3 = CMDs2.LastCommand
        Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCDCMT_STANDALONE
        Cmd3.CommentCommand.Comment = "**"
        Await Task.Yield()
        CMDs2.Add(PCDLRN.OBTYPE.PCDCOMMENT, True)
        Cmd3 = CMDs2.LastCommand
        Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCDCMT_STANDALONE
        Cmd3.CommentCommand.Comment = "**"
        CMDs2.Add(PCDLRN.OBTYPE.PCDCOMMENT, True)
        Cmd3 = CMDs2.LastCommand
        Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCDCMT_STANDALONE
        Cmd3.CommentCommand.Comment = " SCAN CONVERTED TO GENERIC FEATURE  - - - " & Cmd1.ID

        Await Task.Yield()

        CMDs2.Add(PCDLRN.OBTYPE.PCDCOMMENT, True)
        Cmd3 = CMDs2.LastCommand
        Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCDCMT_STANDALONE
        Cmd3.CommentCommand.Comment = "**"
        CMDs2.Add(PCDLRN.OBTYPE.PCDCOMMENT, True)
        Cmd3 = CMDs2.LastCommand
        Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCDCMT_STANDALONE
        Cmd3.CommentCommand.Comment = "**"

        Await Task.Yield()

        CMDs2.Add(PCDLRN.OBTYPE.POINT, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        ' The English type name is tried first, then the Spanish one if it is rejected.
        RetVal = Cmd2.PutText("POINT", PCDLRN.ENUM_FIELD_TYPES.VAL_OBTYPE, 0)
        If Not RetVal Then

            RetVal = Cmd2.PutText("PUNTO", PCDLRN.ENUM_FIELD_TYPES.VAL_OBTYPE, 0)

        End If
        ' Each center coordinate, read at index 1, goes into both the nominal and the global point
        ' fields, so the two agree.
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.VAL_COLLECT_CENTER_PT_X, 1)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_DIMENSION_X, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_GLOBAL_PT_X, 0)

        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.VAL_COLLECT_CENTER_PT_Y, 1)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_DIMENSION_Y, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_GLOBAL_PT_Y, 0)

        Await Task.Yield()

        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.VAL_COLLECT_CENTER_PT_Z, 1)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_DIMENSION_Z, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_GLOBAL_PT_Z, 0)

        ' The I, J and K vector comes from the scan's base QX, QY and QZ values, read at index 0.
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.VAL_SCAN_BASE_QX, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_I_VECTOR, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_GLOBAL_PT_i, 0)

        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.VAL_SCAN_BASE_QY, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_J_VECTOR, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_GLOBAL_PT_j, 0)

        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.VAL_SCAN_BASE_QZ, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_K_VECTOR, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.VAL_GLOBAL_PT_k, 0)

        Await Task.Yield()

        Services.ConversionContext.Diagnostics.RecordWarning("WARNING:  CMD ID =  " & Cmd1.ID & "    -  SCAN converted to GENERIC FEATURE ")

    End Function

#End Region

End Module
