' Copies a feature from the command in Cmd1 into a new command of type 276 that it appends to
' CMDs2. It copies text fields and point datasets from Cmd1 to Cmd2, puts fixed literals into some
' fields, and fills the clipping fields from defaults or from module settings. Cmd1 must be set
' before the call. Cmd2, RetVal, InVal and X1, Y1, Z1 are shared module fields that it overwrites.
Partial Module Procedures

#Region "Variables"


#End Region

#Region "Procedures"


    Public Async Function CasoEdgePoints() As Task

        'CREATE EDGE POINT vb cmd
        Await Task.Yield
        ' Cmd2 is read back through LastCommand, so it only refers to the new command if nothing
        ' else is added to CMDs2 between these two lines.
        CMDs2.Add(CType(276, PCDLRN.OBTYPE), True)
        Cmd2 = CMDs2.LastCommand

        ' The new command takes the source command's ID, so Cmd1 must not be Nothing here.
        Cmd2.ID = Cmd1.ID

        'vb cmd
        Cmd2.FeatureCommand.AutoPH9 = False

        'WITH EDGE POINT vb cmd
        Await Task.Yield

        ' If source field 77 reads "0", field 41 gets a literal picked by strPCDMISLanguage. For
        ' any language other than "ES" or "EN", neither branch runs and field 41 keeps its value.
        ' Otherwise fields 41 and 77 are copied as they are.
        If Cmd1.GetText(CType(77, PCDLRN.ENUM_FIELD_TYPES), 0) = "0" Then
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("ESPESOR_NING", CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("THICKNESS_NONE", CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            Cmd2.PutText("0", CType(77, PCDLRN.ENUM_FIELD_TYPES), 0)
        Else
            InVal = Cmd1.GetText(CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(41, PCDLRN.ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(77, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(77, PCDLRN.ENUM_FIELD_TYPES), 0)
        End If

        ' Fields 594 and 593 follow the same rule as fields 41 and 77 above.
        If Cmd1.GetText(CType(593, PCDLRN.ENUM_FIELD_TYPES), 0) = "0" Then
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("ESPESOR_NING", CType(594, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("THICKNESS_NONE", CType(594, PCDLRN.ENUM_FIELD_TYPES), 0)
            End If
            Cmd2.PutText("0", CType(593, PCDLRN.ENUM_FIELD_TYPES), 0)
        Else
            InVal = Cmd1.GetText(CType(594, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(594, PCDLRN.ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(593, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(593, PCDLRN.ENUM_FIELD_TYPES), 0)
        End If

        ' Each Await Task.Yield resumes later on the captured context. Cmd1, Cmd2 and the other
        ' module fields are read again afterwards, so code that runs during the pause must not
        ' reassign them.
        Await Task.Yield

        'Edge points
        Cmd1.FeatureCommand.GetPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        ' X1, Y1, Z1 are shared by every Get and Put. Each PutPoint therefore has to come straight
        ' after its matching GetPoint. Dataset 2 of the source is written to both dataset 2 and
        ' dataset 27 of the new command.
        Cmd2.FeatureCommand.PutPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(27, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)

        Await Task.Yield

        ' Point type 1 is copied the same way as point type 0.
        Cmd1.FeatureCommand.GetPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(27, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)

        ' Point type 19 is copied the same way as point types 0 and 1.
        Cmd1.FeatureCommand.GetPoint(CType(19, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(19, PCDLRN.FPOINT_TYPES), CType(2, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(19, PCDLRN.FPOINT_TYPES), CType(27, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(19, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(19, PCDLRN.FPOINT_TYPES), CType(3, PCDLRN.FDATA_DATASET), X1, Y1, Z1)

        ' Fields 524 to 526 are copied without change.
        InVal = Cmd1.GetText(CType(524, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(524, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(525, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(525, PCDLRN.ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(526, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(526, PCDLRN.ENUM_FIELD_TYPES), 0)

        Await Task.Yield

        ' Field 78 of the source goes into field 555, a different field. Fields 559, 855 and 865
        ' always get these fixed literals.
        InVal = Cmd1.GetText(CType(78, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(555, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("2", CType(559, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("3B", CType(855, PCDLRN.ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("NORMAL", CType(865, PCDLRN.ENUM_FIELD_TYPES), 0)

        Await Task.Yield

        ' When ClippingParametersAuto is True, fields 899, 900, 75 and 36 get the constants "1",
        ' "3", "2" and "3.5". Otherwise they take HCEdgePoints, VCEdgePoints, SpacerEdgePoints and
        ' IndentEdgePoints.
        If ClippingParametersAuto = True Then
            RetVal = Cmd2.PutText("1", CType(899, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText("3", CType(900, PCDLRN.ENUM_FIELD_TYPES), 0)

            Await Task.Yield

            RetVal = Cmd2.PutText("2", CType(75, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText("3.5", CType(36, PCDLRN.ENUM_FIELD_TYPES), 0)
        Else
            ' CStr formats with the current culture, whose decimal separator
            ' ChangeRegionalSettings makes a point, so 3.5 is written as "3.5".
            RetVal = Cmd2.PutText(CStr(HCEdgePoints), CType(899, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(CStr(VCEdgePoints), CType(900, PCDLRN.ENUM_FIELD_TYPES), 0)

            Await Task.Yield

            RetVal = Cmd2.PutText(CStr(SpacerEdgePoints), CType(75, PCDLRN.ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(CStr(IndentEdgePoints), CType(36, PCDLRN.ENUM_FIELD_TYPES), 0) 'indented
        End If

        'IF POINT CLOUD WAS CREATED
        If PointCloudCreated = True And GlobalConversionType = 1 Then '3D conversion
            ' And evaluates both operands. Field 3 only gets NewPointCloudName when
            ' PointCloudCreated is True and GlobalConversionType is 1.
            RetVal = Cmd2.PutText(NewPointCloudName, CType(3, PCDLRN.ENUM_FIELD_TYPES), 0)
        End If

    End Function

#End Region 'PROCEDURES

End Module
