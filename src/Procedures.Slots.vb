' Turns a curve or slot command held in Cmd1 into a new point-cloud dataset command, then fills
' that command field by field from Cmd1 and from fixed settings. State is shared through
' module-level variables: Cmd1 must already be set, Cmd2 is taken as the command just added, and
' InVal, RetVal and X1, Y1, Z1 are reused as scratch for every copy. The work runs in batches
' separated by Task.Yield, and it ends by choosing an extraction element from the feature's size
' and, when conditions hold, naming the new point cloud.
Imports PCDLRN
Imports Polylines2Pointcloud

Imports System.Windows.Forms

Partial Module Procedures
    ''' <summary>The source curve and slot types that ConversionService hands to CasoSlots.</summary>
    Public Const PC_CURVE As Integer = 618
    Public Const PC_SLOT As Integer = 619

    Public Async Function CasoSlots() As Task
        ' The two checks are independent, so the dataset kind follows Cmd1.Type; because a type
        ' holds one value, at most one Add runs.
        If Cmd1.Type = PC_CURVE Then
            CMDs2.Add(PCDLRN.OBTYPE.PC_CURVE_DATASET, True)
        End If
        If Cmd1.Type = PC_SLOT Then
            CMDs2.Add(PCDLRN.OBTYPE.PC_SLOT_DATASET, True)
        End If

        ' LastCommand is read straight after Add so that Cmd2 refers to the dataset just created,
        ' and it takes Cmd1's ID.
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        Cmd2.FeatureCommand.AutoPH9 = 0

        ' Each Yield lets other pending work run between batches of writes; the method then
        ' resumes at the next statement.
        Await Task.Yield()

        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_ASSOCIATED_SURFACE)
        ' A guide vector of "0" gets a language-specific no-thickness keyword for the surface; for
        ' a language other than ES or EN the surface field is not written here.
        If Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_GUIDE_VECTOR) = "0" Then

            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("ESPESOR_NING", ENUM_FIELD_TYPES.FIELD_ASSOCIATED_SURFACE)
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("THICKNESS_NONE", ENUM_FIELD_TYPES.FIELD_ASSOCIATED_SURFACE)

            RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.FIELD_GUIDE_VECTOR)

        Else
            InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_GUIDE_VECTOR)
            RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.FIELD_GUIDE_VECTOR)
            InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_ASSOCIATED_SURFACE)
            RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.FIELD_ASSOCIATED_SURFACE)
        End If
        ' X1, Y1, Z1 are overwritten by every GetPoint, so each PutPoint must follow its own read;
        ' the start value is also stored as the original geometry.
        Cmd1.FeatureCommand.GetPoint(0, FPOINT_TYPES.FDATA_START, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(0, FPOINT_TYPES.FDATA_START, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(0, FPOINT_TYPES.FDATA_ORIGINALGEO, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(0, FPOINT_TYPES.FDATA_END, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(0, FPOINT_TYPES.FDATA_END, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(1, FPOINT_TYPES.FDATA_START, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(1, FPOINT_TYPES.FDATA_START, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(1, FPOINT_TYPES.FDATA_ORIGINALGEO, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(1, FPOINT_TYPES.FDATA_END, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(1, FPOINT_TYPES.FDATA_END, X1, Y1, Z1)

        Await Task.Yield()

        ' Index 2002 is copied the same way as indices 0 and 1.
        Cmd1.FeatureCommand.GetPoint(2002, FPOINT_TYPES.FDATA_START, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(2002, FPOINT_TYPES.FDATA_START, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(2002, FPOINT_TYPES.FDATA_ORIGINALGEO, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(2002, FPOINT_TYPES.FDATA_END, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(2002, FPOINT_TYPES.FDATA_END, X1, Y1, Z1)
        Cmd2.FeatureCommand.TheoDiam = Cmd1.FeatureCommand.TheoDiam
        ' The measured diameter and length are set to Cmd1's theoretical values, so measured
        ' equals nominal on the new command.
        Cmd2.FeatureCommand.MeasDiam = Cmd1.FeatureCommand.TheoDiam
        Cmd2.FeatureCommand.TheoLength = Cmd1.FeatureCommand.TheoLength
        Cmd2.FeatureCommand.MeasLength = Cmd1.FeatureCommand.TheoLength

        Await Task.Yield()

        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_ALT_REF_VECTOR)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.FIELD_ALT_REF_VECTOR)
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_PRIMARY_REF_VECTOR)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.FIELD_PRIMARY_REF_VECTOR)
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_ASSOC_SURF_MODIFIERS)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.FIELD_ASSOC_SURF_MODIFIERS)

        Await Task.Yield()

        RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.FIELD_HITS_PER_INCH)
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.FIELD_DEFINED_BY)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.FIELD_DEFINED_BY)
        RetVal = Cmd2.PutText("3", ENUM_FIELD_TYPES.FIELD_SCAN_DIRECTION)
        ' In auto mode the step interval and clipping tolerance are fixed at 2.5 and 3; otherwise
        ' ClippingParametersNotAuto2DFeatures is called instead.
        If ClippingParametersAuto Then
            RetVal = Cmd2.PutText("2.5", ENUM_FIELD_TYPES.FIELD_SCAN_STEP_INTERVAL)
            RetVal = Cmd2.PutText("3", ENUM_FIELD_TYPES.FIELD_CLIPPING_TOLERANCE)
        Else
            ClippingParametersNotAuto2DFeatures()
        End If
        Await Task.Yield()

        RetVal = Cmd2.PutText("100", ENUM_FIELD_TYPES.FIELD_TEMPERATURE_COMP_COEFF)
        RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.FIELD_TEMPERATURE_COMP_BASE)
        RetVal = Cmd2.PutText("0", ENUM_FIELD_TYPES.FIELD_USER_DEFINED_COLOR)
        RetVal = Cmd2.PutText("100", ENUM_FIELD_TYPES.FIELD_HIGHEST_THRESHOLD)

        Await Task.Yield()

        ' The larger of diameter and length picks the element, with diameter used on a tie: below
        ' 15 gives "3A", 15 to 45 inclusive gives "2A", above 45 gives "1A". For example, diameter
        ' 10 and length 30 selects length, and 30 gives "2A"; diameter 50 and length 20 gives
        ' "1A".
        If Cmd2.FeatureCommand.TheoDiam >= Cmd2.FeatureCommand.TheoLength Then
            If Cmd2.FeatureCommand.TheoDiam < 15 Then
                RetVal = Cmd2.PutText("3A", ENUM_FIELD_TYPES.FIELD_SINGLE_EXT_ELEM)
            ElseIf Cmd2.FeatureCommand.TheoDiam >= 15 And Cmd2.FeatureCommand.TheoDiam <= 45 Then
                RetVal = Cmd2.PutText("2A", ENUM_FIELD_TYPES.FIELD_SINGLE_EXT_ELEM)
            Else
                RetVal = Cmd2.PutText("1A", ENUM_FIELD_TYPES.FIELD_SINGLE_EXT_ELEM)
            End If
        Else
            If Cmd2.FeatureCommand.TheoLength < 15 Then
                RetVal = Cmd2.PutText("3A", ENUM_FIELD_TYPES.FIELD_SINGLE_EXT_ELEM)
            ElseIf Cmd2.FeatureCommand.TheoLength >= 15 And Cmd2.FeatureCommand.TheoLength <= 45 Then
                RetVal = Cmd2.PutText("2A", ENUM_FIELD_TYPES.FIELD_SINGLE_EXT_ELEM)
            Else
                RetVal = Cmd2.PutText("1A", ENUM_FIELD_TYPES.FIELD_SINGLE_EXT_ELEM)
            End If
        End If
        RetVal = Cmd2.PutText("NORMAL", ENUM_FIELD_TYPES.FIELD_REFERENCE)
        ' The new point cloud's name is written only when a cloud was created and the conversion
        ' type is 1.
        If PointCloudCreated And GlobalConversionType = 1 Then
            RetVal = Cmd2.PutText(NewPointCloudName, ENUM_FIELD_TYPES.FIELD_INNER_TEXT)
        End If

    End Function

End Module
