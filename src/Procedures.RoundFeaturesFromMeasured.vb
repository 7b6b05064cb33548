' Converts the laser feature in Cmd1 into a new feature command appended to CMDs2, which then
' becomes Cmd2. Data flows one way: Cmd1's type picks the new object type, then its centers,
' vectors, diameter, length, text fields and angles are copied into Cmd2, and fixed laser
' clipping, scan and feature-type settings are applied. Cmd1, Cmd2, Cmd3, CMDs2, InVal, RetVal, X1
' to Z1 and dblValue are shared module state, so Cmd1 must be set before the call. Cones on
' versions below 10 also get trailing comment commands and set WarningsFound.
Imports System.ComponentModel.Design
Imports System.Runtime.ConstrainedExecution
Imports [Class]
Imports LaserConverter.Services

Imports PCDLRN

Partial Module Procedures

    '-----------------------------------------------------------------------------------------------------------------------------
    Public Async Function CasoRoundFeaturesFromMeasured() As Task
        '-----------------------------------------------------------------------------------------------------------------------------

        If Cmd1.Type = PCDLRN.ICommandType.ctLaserCircle Then
            ' Each check compares the same Cmd1.Type against a different value, so at most one of
            ' these six blocks adds a command, and that command is read back as LastCommand below.
            CMDs2.Add(PCDLRN.OBTYPE.otCircle, 1)
        End If

        If Cmd1.Type = PCDLRN.ICommandType.ctLaserCylinder Then
            CMDs2.Add(PCDLRN.OBTYPE.otCyl, 1)
        End If

        If Cmd1.Type = PCDLRN.ICommandType.ctLaserCornerRadius Then
            CMDs2.Add(PCDLRN.OBTYPE.otBallDiam, 1)
        End If

        If Cmd1.Type = PCDLRN.ICommandType.ctLaserCone Then
            CMDs2.Add(PCDLRN.OBTYPE.otCone, 1)
        End If

        If Cmd1.Type = PCDLRN.ICommandType.ctLaserSlot Then
            CMDs2.Add(PCDLRN.OBTYPE.otSlot, 1)
        End If

        If Cmd1.Type = PCDLRN.ICommandType.ctLaserPoint Then
            CMDs2.Add(PCDLRN.OBTYPE.otPoint, 1)
        End If


        Cmd2 = CMDs2.LastCommand
        ' Copying the ID gives the new feature the same label as the source feature.
        Cmd2.ID = Cmd1.ID

        ' The field text depends on the configured language; for any value other than "ES" or
        ' "EN", the thickness field is left as the command created it.
        If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("ESPESOR_NING", ENUM_FIELD_TYPES.ftTHICKNESS_TEXT)
        If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("THICKNESS_NONE", ENUM_FIELD_TYPES.ftTHICKNESS_TEXT)
        RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.ftSURFACE_VECTOR_COMP_NORMAL_J)

        ' Task.Yield returns control to the caller and resumes later, so the long run of COM calls
        ' is split into batches.
        Await Task.Yield()

        ' GetPoint fills X1, Y1 and Z1 by reference. The nominal center is written to Cmd2's
        ' nominal and target sets before the measured read overwrites the same variables, so these
        ' calls must stay in this order.
        Cmd1.FeatureCommand.GetPoint(PCDLRN.FPOINT_TYPES.ptCenter, PCDLRN.FDATA_DATASET.pdNominal, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.ptCenter, PCDLRN.FDATA_DATASET.pdNominal, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.ptCenter, PCDLRN.FDATA_DATASET.pdTarget, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(PCDLRN.FPOINT_TYPES.ptCenter, PCDLRN.FDATA_DATASET.pdMeasured, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.ptCenter, PCDLRN.FDATA_DATASET.pdMeasured, X1, Y1, Z1)


        Await Task.Yield()

        ' The direction vector follows the same read-then-write order as the center.
        Cmd1.FeatureCommand.GetPoint(PCDLRN.FPOINT_TYPES.ptVector, PCDLRN.FDATA_DATASET.pdNominal, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.ptVector, PCDLRN.FDATA_DATASET.pdNominal, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.ptVector, PCDLRN.FDATA_DATASET.pdTarget, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(PCDLRN.FPOINT_TYPES.ptVector, PCDLRN.FDATA_DATASET.pdMeasured, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.ptVector, PCDLRN.FDATA_DATASET.pdMeasured, X1, Y1, Z1)

        Cmd2.FeatureCommand.TheoDiam = Cmd1.FeatureCommand.TheoDiam
        Cmd2.FeatureCommand.MeasDiam = Cmd1.FeatureCommand.TheoDiam


        ' In VB, And binds tighter than Or, so this branch is taken for every corner radius, and
        ' for a cone only when StudsPP is False. Those cases get a zero length; all others copy
        ' Cmd1's theoretical length.
        If (Cmd1.Type = PCDLRN.ICommandType.ctLaserCornerRadius) Or (Cmd1.Type = PCDLRN.ICommandType.ctLaserCone) And StudsPP = False Then
            Cmd2.FeatureCommand.TheoLength = 0
            Cmd2.FeatureCommand.MeasLength = 0
        Else
            Cmd2.FeatureCommand.TheoLength = Cmd1.FeatureCommand.TheoLength
            Cmd2.FeatureCommand.MeasLength = Cmd1.FeatureCommand.TheoLength
        End If

        ' The nominal text is written to both the nominal and the measured field of Cmd2.
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftFEAT_NOMINAL)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftFEAT_NOMINAL)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftFEAT_MEAS)

        Await Task.Yield()

        ' Each surface vector component is copied into three fields: nominal, measured and the IJK
        ' calculation option.
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftSURFACE_VECTOR_NOM_I)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftSURFACE_VECTOR_NOM_I)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftSURFACE_VECTOR_MEASURED_I)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftVECTOR_CALC_OPT_IJK_SRF_I)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftSURFACE_VECTOR_NOM_J)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftSURFACE_VECTOR_NOM_J)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftSURFACE_VECTOR_MEASURED_J)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftVECTOR_CALC_OPT_IJK_SRF_J)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftSURFACE_VECTOR_NOM_K)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftSURFACE_VECTOR_NOM_K)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftSURFACE_VECTOR_MEASURED_K)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftVECTOR_CALC_OPT_IJK_SRF_K)

        Await Task.Yield()

        ' The trailing argument selects the found-item entry; entries 1 and 2 are copied, each
        ' with its theoretical surface point and scan point.
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftFOUND_ITEM_THEO_SURF_POINT_I, 1)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftFOUND_ITEM_THEO_SURF_POINT_I, 1)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftFOUND_ITEM_SCANPOINTI, 1)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftFOUND_ITEM_SCANPOINTI, 1)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftFOUND_ITEM_THEO_SURF_POINT_I, 2)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftFOUND_ITEM_THEO_SURF_POINT_I, 2)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftFOUND_ITEM_SCANPOINTI, 2)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftFOUND_ITEM_SCANPOINTI, 2)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftRND_ANGLE1)
        ' When the source has no first angle and is a corner radius or stud, CalculoAnguloCono is
        ' called with Cmd1 and dblValue, and dblValue is then converted to text as the angle.
        If InVal = "" And (Cmd1.Type = PCDLRN.ICommandType.ctLaserCornerRadius Or Cmd1.Type = PCDLRN.ICommandType.ctLaserStud) Then
            CalculoAnguloCono(Cmd1, dblValue)
            InVal = dblValue
        End If

        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftRND_ANGLE1)

        Await Task.Yield()

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftRND_ANGLE2)
        ' The second angle uses the same fallback, which repeats the same calculation on Cmd1.
        If InVal = "" And (Cmd1.Type = PCDLRN.ICommandType.ctLaserCornerRadius Or Cmd1.Type = PCDLRN.ICommandType.ctLaserStud) Then
            CalculoAnguloCono(Cmd1, dblValue)
            InVal = dblValue
        End If

        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftRND_ANGLE2)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftPLANE_STATE)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftPLANE_STATE)

        Await Task.Yield()

        ' A laser cone is answered as a cylinder in the chosen language. Versions below 10 also
        ' get a diagnostic warning to check the in/out and measurement type.
        If Cmd1.Type = PCDLRN.ICommandType.ctLaserCone Then
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("CILINDRO", ENUM_FIELD_TYPES.ftCYLINDER_CONE_QUESTION)
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("CYLINDER", ENUM_FIELD_TYPES.ftCYLINDER_CONE_QUESTION)
            If PCDMIS_Version(0).dblVersionNumber < 10 Then ConversionContext.Diagnostics.RecordWarning("WARNING:  CMD ID =  " & Cmd2.ID & "   " & Cmd2.TypeDescription & "-  Check IN/OUT AND MEASUREMENT TYPE.")
        End If


        ' This runs after the cone block, so with StudsPP set, a cone's answer of CYLINDER is
        ' overwritten with STUD.
        If StudsPP And (Cmd2.Type = PCDLRN.OBTYPE.otCone) Then
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("RESALTE", ENUM_FIELD_TYPES.ftCYLINDER_CONE_QUESTION)
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("STUD", ENUM_FIELD_TYPES.ftCYLINDER_CONE_QUESTION)
        End If


        ' Three is the default probe count; in auto mode it is raised to 4 for cylinders and 6 for
        ' ball and cone features.
        RetVal = Cmd2.PutText("3", ENUM_FIELD_TYPES.ftNUM_PROBES_CIRCLE)

        ' In auto mode the automatic option is switched off and fixed clipping values are written
        ' by type. Otherwise the values come from helper routines or from HCCylinder.
        If ClippingParametersAuto = True Then
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("OFF", ENUM_FIELD_TYPES.ftCIRCLE_CYL_AUTO)
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("DES", ENUM_FIELD_TYPES.ftCIRCLE_CYL_AUTO)

            If Cmd2.Type = PCDLRN.OBTYPE.otCircle Or Cmd2.Type = PCDLRN.OBTYPE.otSlot Or Cmd2.Type = PCDLRN.OBTYPE.otPoint Then
                RetVal = Cmd2.PutText("2.5", ENUM_FIELD_TYPES.ftLASER_CLIPPING_SIZE)
                RetVal = Cmd2.PutText("3", ENUM_FIELD_TYPES.ftLASER_SCAN_INTERVAL)

            ElseIf Cmd2.Type = PCDLRN.OBTYPE.otCyl Then
                RetVal = Cmd2.PutText("3", ENUM_FIELD_TYPES.ftLASER_CLIPPING_SIZE)
                RetVal = Cmd2.PutText("4", ENUM_FIELD_TYPES.ftNUM_PROBES_CIRCLE)

            ElseIf Cmd2.Type = PCDLRN.OBTYPE.otBallDiam Or Cmd2.Type = PCDLRN.OBTYPE.otCone Then
                ' The scan interval is three eighths of the length, rounded to one decimal: a
                ' TheoLength of 20 gives 20 * 0.75 / 2 = 7.5, and 13 gives 4.875, which rounds to
                ' 4.9.
                RetVal = Cmd2.PutText(Math.Round(Cmd1.FeatureCommand.TheoLength * 0.75 / 2, 1), ENUM_FIELD_TYPES.ftLASER_SCAN_INTERVAL)
                RetVal = Cmd2.PutText("8", ENUM_FIELD_TYPES.ftLASER_CLIPPING_SIZE)
                RetVal = Cmd2.PutText("6", ENUM_FIELD_TYPES.ftNUM_PROBES_CIRCLE)
            End If
        Else
            ' Ball and cone features share one helper; circle, slot and point share another.
            If Cmd2.Type = PCDLRN.OBTYPE.otCone Or Cmd2.Type = PCDLRN.OBTYPE.otBallDiam Then ParametersClippingNotAutoCylCone()
            If Cmd2.Type = PCDLRN.OBTYPE.otCircle Or Cmd2.Type = PCDLRN.OBTYPE.otSlot Or Cmd2.Type = PCDLRN.OBTYPE.otPoint Then ClippingParametersNotAuto2DFeatures()
            If Cmd2.Type = PCDLRN.OBTYPE.otCyl Then
                RetVal = Cmd2.PutText(HCCylinder, ENUM_FIELD_TYPES.ftLASER_CLIPPING_SIZE)
            End If
        End If

        ' These scan defaults apply to every type: zero offsets and a 100 percent measured span
        ' for circle, cylinder and cone.
        RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.ftLASER_SETT_SCAN_ROW_OFFSET)
        RetVal = Cmd2.PutText("100", ENUM_FIELD_TYPES.ftPERCENTAGE_MEAS_CIRCLE_CYL)
        RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.ftOFFSET_START_OF_MEAS)
        RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.ftPERCENTAGE_MEAS_CONE_START_OFFSET)
        RetVal = Cmd2.PutText("100", ENUM_FIELD_TYPES.ftPERCENTAGE_MEAS_CONE_END_OFFSET)
        RetVal = Cmd2.PutText("NORMAL", ENUM_FIELD_TYPES.ftLASER_CLIP_SPEED)


        'Calculo FeatureType:
        If Cmd2.FeatureCommand.TheoDiam >= Cmd2.FeatureCommand.TheoLength Then
            ' The larger of diameter and length picks the class: at most 15 gives 3A, above 15 up
            ' to 45 gives 2A, and above 45 gives 1A. For example, diameter 10 with length 30 uses
            ' 30, giving 2A; diameter 50 with length 5 uses 50, giving 1A.
            If Cmd2.FeatureCommand.TheoDiam <= 15 Then
                RetVal = Cmd2.PutText("3A", ENUM_FIELD_TYPES.ftFEATURE_TYPE)
            ElseIf Cmd2.FeatureCommand.TheoDiam > 15 And Cmd2.FeatureCommand.TheoDiam <= 45 Then
                RetVal = Cmd2.PutText("2A", ENUM_FIELD_TYPES.ftFEATURE_TYPE)
            Else
                RetVal = Cmd2.PutText("1A", ENUM_FIELD_TYPES.ftFEATURE_TYPE)
            End If
        Else
            If Cmd2.FeatureCommand.TheoLength <= 15 Then
                RetVal = Cmd2.PutText("3A", ENUM_FIELD_TYPES.ftFEATURE_TYPE)
            ElseIf Cmd2.FeatureCommand.TheoLength > 15 And Cmd2.FeatureCommand.TheoLength <= 45 Then
                RetVal = Cmd2.PutText("2A", ENUM_FIELD_TYPES.ftFEATURE_TYPE)
            Else
                RetVal = Cmd2.PutText("1A", ENUM_FIELD_TYPES.ftFEATURE_TYPE)
            End If
        End If


        RetVal = Cmd2.PutText("NORMAL", ENUM_FIELD_TYPES.ftLASER_CLIP_SPEED)

        Await Task.Yield()

        ' The new point cloud name is only assigned when a cloud was created and
        ' GlobalConversionType is 1.
        If PointCloudCreated And GlobalConversionType = 1 Then RetVal = Cmd2.PutText(NewPointCloudName, ENUM_FIELD_TYPES.ftLASER_POINTCLOUD_NAME)

        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.ftPLANE_STATE)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.ftPLANE_STATE)

        ' For cones below version 10, three trailing comments are appended after Cmd2: "**" lines
        ' around a note that carries Cmd2's ID. The note is appended at the end of CMDs2, after
        ' the converted feature.
        If Cmd1.Type = PCDLRN.ICommandType.ctLaserCone And PCDMIS_Version(0).dblVersionNumber < 10 Then
            Await Task.Yield()

            CMDs2.Add(PCDLRN.OBTYPE.otComment, 1)
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.otTrailingPartProgramComment
            Cmd3.CommentCommand.Comment = "**"

            CMDs2.Add(PCDLRN.OBTYPE.otComment, 1)
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.otTrailingPartProgramComment
            Cmd3.CommentCommand.Comment = "CHECK IN/OUT TYPE and MEASUREMENT TYPE - " & Cmd2.ID


            CMDs2.Add(PCDLRN.OBTYPE.otComment, 1)
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.otTrailingPartProgramComment
            Cmd3.CommentCommand.Comment = "**"

            ' Clearing Cmd3 drops the shared reference to the last comment command.
            Cmd3 = Nothing

            Await Task.Yield()

            ' WarningsFound records that at least one feature needs a manual check.
            WarningsFound = True
        End If



    End Function


End Module
