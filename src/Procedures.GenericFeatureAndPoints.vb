' Copies a feature from Cmd1 into a new command added to CMDs2, which becomes Cmd2, transferring
' text fields and points. CasoGenericFeature keeps the source type and copies a fixed field list.
' CasoPoints picks one of two fixed types and fills many fields with copied, language-dependent or
' constant values. Both work through shared variables: Cmd1 must be set before the call, and InVal
' and X1, Y1, Z1 are scratch values overwritten at each step. Each Await Task.Yield hands control
' back, so a caller that does not await may see Cmd2 only partly filled.
Imports PCDLRN

Partial Module Procedures


    ''' <summary>
    ''' Creates a command of Cmd1's own type and copies only field types 63, 64, 40, 34 and 29 and
    ''' the points of FPOINT_TYPES 0 and 1 in datasets 2 and 3.
    ''' </summary>
    Public Async Function CasoGenericFeature() As Task
        CMDs2.Add(Cmd1.Type, True)
        ' Cmd2 is read as LastCommand right after Add, so it relies on the new command being
        ' placed last; the ID copy then gives it the source's ID.
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(63, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(63, ENUM_FIELD_TYPES), 0)
        ' X1, Y1 and Z1 carry each point from GetPoint to the PutPoint after it, so each pair must
        ' stay in this order or the previous point would be written.
        Cmd1.FeatureCommand.GetPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Await Task.Yield()
        Cmd1.FeatureCommand.GetPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(64, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(64, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(40, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(40, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(34, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(34, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(29, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(29, ENUM_FIELD_TYPES), 0)
    End Function
    ''' <summary>
    ''' Example: with ConvertFeaturesToEdgePoints True but ShowIDOnCad False, the type is 271 and
    ''' ConvertedFeature is False, the same result as with conversion off. ConvertedFeature later
    ''' decides the clipping values and the warning.
    ''' </summary>
    Public Async Function CasoPoints() As Task
        Await Task.Yield()

        If ConvertFeaturesToEdgePoints Then
            If Cmd1.ShowIDOnCad Then
                CMDs2.Add(CType(276, OBTYPE), True)
                ConvertedFeature = True
            Else
                CMDs2.Add(CType(271, OBTYPE), True)
                ConvertedFeature = False
            End If
        Else
            CMDs2.Add(CType(271, OBTYPE), True)
            ConvertedFeature = False
        End If

        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        Cmd2.FeatureCommand.AutoPH9 = False
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(41, ENUM_FIELD_TYPES), 0)
        ' When source field 77 reads "0", field 41 gets fixed text for "ES" or "EN" and 77 gets
        ' "0". For any other language, 41 is not written. Otherwise both fields are copied.
        If Cmd1.GetText(CType(77, ENUM_FIELD_TYPES), 0) = "0" Then
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("ESPESOR_NING", CType(41, ENUM_FIELD_TYPES), 0)
            End If
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("THICKNESS_NONE", CType(41, ENUM_FIELD_TYPES), 0)
            End If
            RetVal = Cmd2.PutText("0", CType(77, ENUM_FIELD_TYPES), 0)
        Else
            InVal = Cmd1.GetText(CType(77, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(77, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(41, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(41, ENUM_FIELD_TYPES), 0)
        End If

        ' This tests ConvertFeaturesToEdgePoints, not ConvertedFeature, so fields 594 and 593 are
        ' also written when type 271 was chosen.
        If ConvertFeaturesToEdgePoints Then
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("ESPESOR_NING", CType(594, ENUM_FIELD_TYPES), 0)
            End If
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("THICKNESS_NONE", CType(594, ENUM_FIELD_TYPES), 0)
            End If
            Cmd2.PutText("0", CType(593, ENUM_FIELD_TYPES), 0)
        End If
        Await Task.Yield()

        Cmd1.FeatureCommand.GetPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        ' The same point goes to dataset 27 as well, so datasets 2 and 27 of Cmd2 hold identical
        ' coordinates.
        Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(27, FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)



        Await Task.Yield()
        Cmd1.FeatureCommand.GetPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(27, FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)

        Await Task.Yield()
        InVal = Cmd1.GetText(CType(43, ENUM_FIELD_TYPES), 0)

        ' An empty field 43 gets the yes word of the current language; any other value is copied
        ' unchanged.
        If InVal = "" Then
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("YES", CType(43, ENUM_FIELD_TYPES), 0)
            End If
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("SI", CType(43, ENUM_FIELD_TYPES), 0)
            End If
        Else
            RetVal = Cmd2.PutText(InVal, CType(43, ENUM_FIELD_TYPES), 0)
        End If

        InVal = Cmd1.GetText(CType(524, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(524, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(525, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(525, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(526, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(526, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()
        ' These fields get fixed values whatever the source command holds.
        RetVal = Cmd2.PutText("0", CType(555, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("2", CType(559, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("3B", CType(855, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("NORMAL", CType(865, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("100", CType(603, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("0", CType(604, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("0", CType(614, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("100", CType(615, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()

        ' Field 3 gets NewPointCloudName only when a point cloud was created and
        ' GlobalConversionType is 1.
        If PointCloudCreated And GlobalConversionType = 1 Then
            RetVal = Cmd2.PutText(NewPointCloudName, CType(3, ENUM_FIELD_TYPES), 0)
        End If
        ' With automatic clipping, a converted feature ends with 899 = "1", 900 = "3", 75 = "2"
        ' and 36 = "3.5", since the later write replaces the "2" in 899; other features keep 899 =
        ' "2" and 900 = "3".
        If ClippingParametersAuto Then
            RetVal = Cmd2.PutText("2", CType(899, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText("3", CType(900, ENUM_FIELD_TYPES), 0)
            If ConvertedFeature Then
                RetVal = Cmd2.PutText("2", CType(75, ENUM_FIELD_TYPES), 0)
                RetVal = Cmd2.PutText("3.5", CType(36, ENUM_FIELD_TYPES), 0)
                RetVal = Cmd2.PutText("1", CType(899, ENUM_FIELD_TYPES), 0)
            End If
        Else
            ' Manual clipping copies the shared surface point settings into fields 899 and 900.
            RetVal = Cmd2.PutText(HCSurfacePoints, CType(899, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(VCSurfacePoints, CType(900, ENUM_FIELD_TYPES), 0)
            If ConvertedFeature Then
                RetVal = Cmd2.PutText(SpacerEdgePoints, CType(75, ENUM_FIELD_TYPES), 0)
                RetVal = Cmd2.PutText(IndentEdgePoints, CType(36, ENUM_FIELD_TYPES), 0)
                ' Replaces the surface values just written to fields 899 and 900, so converted
                ' features keep the edge point values there, as CasoEdgePoints writes them.
                RetVal = Cmd2.PutText(HCEdgePoints, CType(899, ENUM_FIELD_TYPES), 0)
                RetVal = Cmd2.PutText(VCEdgePoints, CType(900, ENUM_FIELD_TYPES), 0)
            End If
        End If
        If ConvertedFeature Then
            ' Recorded only for converted features, after all fields are written, naming the
            ' source ID.
            Services.ConversionContext.Diagnostics.RecordWarning("WARNING: Feature " & Cmd1.ID & " converted to EDGE POINT. Please edit with F9 and set vectors correctly. ")
        End If
    End Function

End Module
