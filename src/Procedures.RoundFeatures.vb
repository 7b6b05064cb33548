' Builds one laser feature command from a tactile round feature: the source command Cmd1 is read,
' a laser command of a matching type is appended to CMDs2, and that command is filled through
' Cmd2. Text fields and point datasets are copied from Cmd1 to Cmd2. Fixed laser defaults follow,
' then clipping sizes chosen by Cmd2.Type and ClippingParametersAuto, then a normal chosen from
' the theoretical diameter. The working state (Cmd1, Cmd2, Cmd3, CMDs2, InVal, RetVal, X1, Y1, Z1)
' is module-level, so the caller must set Cmd1 and CMDs2 before awaiting CasoRoundFeatures and
' must not run two conversions at the same time.
Option Explicit On
Option Strict Off

Imports ElbowType = LaserConverter.Services.Recognition.ElbowType
Imports ExternalInternalType = LaserConverter.Services.Recognition.ExternalInternalType
Imports FeatureRecognitionService = LaserConverter.Services.Recognition.FeatureRecognitionService
Imports Services = LaserConverter.Services
Imports LaserConverter.Services.Helpers
Imports Services.Configuration
Imports Services.Conversion
Imports Services.Recognition
Imports Services.Geometry
Imports Services.Execution
Imports Services.Session
Imports Services.Safety
Imports Services.FileManagement
Imports Services.LaserPath
Imports Services.ClippingParams
Imports Services.Knowledge
Imports Services.Io
Imports Services.UI


Partial Module Procedures


#Region "CONVERTER FEATURES"

    '************************************************************************************************************************************************
    Public Async Function CasoRoundFeatures() As Task
        '************************************************************************************************************************************************
        '                                         OUT/IN
        '************************************************************************************************************************************************
        If Cmd1.Type = 621 Then
            ' The first yield returns control to the caller; where a synchronization context
            ' exists, such as a UI thread, the rest of the method resumes on it, so the automation
            ' objects keep being used from the same thread.
            Await Task.Yield()
            '************************************************************************************************************************************************
            ''********* CONVERSION TEXT LINES FOR TACTILE ELLIPSE TO LASER CIRCLE  ***************************************
            '************************************************************************************************************************************************
            CMDs2.Add(PCDLRN.OBTYPE.PCD_TEXTCONTROL, True)
            ' The comment lines are added before the feature command, so in the target list they
            ' appear just above the converted ellipse.
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_ALL
            Cmd3.CommentCommand.Comment = "**"
            Await Task.Yield()
            '*********************************
            CMDs2.Add(PCDLRN.OBTYPE.PCD_TEXTCONTROL, True)
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_ALL
            Cmd3.CommentCommand.Comment = "Ellipse converted to LASER CIRCLE"
            Await Task.Yield()
            '*********************************
            CMDs2.Add(PCDLRN.OBTYPE.PCD_TEXTCONTROL, True)
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_ALL
            Cmd3.CommentCommand.Comment = "**"
            ' Releasing Cmd3 here keeps the shared variable from holding the last comment command.
            Cmd3 = Nothing
            Await Task.Yield()
        End If
        '************************************************************************************************************************************************

        If Cmd1.Type = 612 Or Cmd1.Type = 621 Then
            ' Source types map to laser types as 612 or 621 to 270, 613 to 275, 615 to 281 and 616
            ' to 279; Cmd1.Type must be one of these, because LastCommand is read next whether or
            ' not a command was added.
            CMDs2.Add(270, True)
        End If
        If Cmd1.Type = 613 Then
            CMDs2.Add(275, True)
        End If
        If Cmd1.Type = 615 Then
            CMDs2.Add(281, True)
        End If
        If Cmd1.Type = 616 Then
            CMDs2.Add(279, True)
        End If
        ' Cmd2 keeps pointing at the new feature even after later comment commands become
        ' LastCommand, so every write below still reaches the feature.
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        ' AutoPH9 is switched off on the new laser feature before any of its fields are written.
        Cmd2.FeatureCommand.AutoPH9 = False
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_NAME_DMIS_STRINGS, 0)
        '************************************************************************************************************************************************
        ''** FEATURE THICKNESS
        '************************************************************************************************************************************************

        If Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_COORD_THICKNESS_DELTA, 0) = "0" Then
            ' A zero thickness gives a language-specific "none" keyword; if strPCDMISLanguage is
            ' neither "ES" nor "EN", the name field is not written in this branch.
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("ESPESOR_NING", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_NAME_DMIS_STRINGS, 0)
            End If
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("THICKNESS_NONE", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_NAME_DMIS_STRINGS, 0)
            End If
            RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCD_COORD_THICKNESS_DELTA, 0)
        Else
            ' A nonzero thickness is copied as text, together with Cmd1's own name-field text.
            InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_COORD_THICKNESS_DELTA, 0)
            RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.PCD_COORD_THICKNESS_DELTA, 0)
            InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_NAME_DMIS_STRINGS, 0)
            RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_NAME_DMIS_STRINGS, 0)
        End If

        Await Task.Yield()
        '************************************************************************************************************************************************
        ''** LASER FEATURE COORDINATES  CENTER POINT 
        '************************************************************************************************************************************************
        Cmd1.FeatureCommand.GetPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_BASE, PCDLRN.FDATA_DATASET.PCD_DATASET_FEAT_NOM, X1, Y1, Z1)
        ' The centre point's nominal values seed both the nominal and the measured datasets of
        ' Cmd2; X1, Y1 and Z1 are shared and are overwritten by each GetPoint.
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_BASE, PCDLRN.FDATA_DATASET.PCD_DATASET_FEAT_NOM, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_BASE, PCDLRN.FDATA_DATASET.PCD_DATASET_FEAT_MEAS, X1, Y1, Z1)
        ' The vector dataset is read into the same X1, Y1 and Z1, so it has to be put before the
        ' next GetPoint overwrites them.
        Cmd1.FeatureCommand.GetPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_BASE, PCDLRN.FDATA_DATASET.PCD_DATASET_CALC_VECT, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_BASE, PCDLRN.FDATA_DATASET.PCD_DATASET_CALC_VECT, X1, Y1, Z1)
        Await Task.Yield()
        '************************************************************************************************************************************************
        ''** LASER FEATURE COORDINATES  TOP POINT 
        '************************************************************************************************************************************************


        Cmd1.FeatureCommand.GetPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_POINT1, PCDLRN.FDATA_DATASET.PCD_DATASET_FEAT_NOM, X1, Y1, Z1)
        ' The top point (POINT1) is copied in the same nominal, measured and vector order as the
        ' centre point.
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_POINT1, PCDLRN.FDATA_DATASET.PCD_DATASET_FEAT_NOM, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_POINT1, PCDLRN.FDATA_DATASET.PCD_DATASET_FEAT_MEAS, X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_POINT1, PCDLRN.FDATA_DATASET.PCD_DATASET_CALC_VECT, X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(PCDLRN.FPOINT_TYPES.PCD_COORD_POINT1, PCDLRN.FDATA_DATASET.PCD_DATASET_CALC_VECT, X1, Y1, Z1)
        Await Task.Yield()
        '************************************************************************************************************************************************
        ''** LASER FEATURE TOLERANCES
        '************************************************************************************************************************************************
        Cmd2.FeatureCommand.TheoDiam = Cmd1.FeatureCommand.TheoDiam
        ' Measured diameter and length are seeded from the theoretical values rather than from any
        ' measured value of Cmd1.
        Cmd2.FeatureCommand.MeasDiam = Cmd1.FeatureCommand.TheoDiam
        Cmd2.FeatureCommand.TheoLength = Cmd1.FeatureCommand.TheoLength
        Cmd2.FeatureCommand.MeasLength = Cmd1.FeatureCommand.TheoLength
        Await Task.Yield()
        '************************************************************************************************************************************************
        'THEORETICAL VECTOR
        '************************************************************************************************************************************************


        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_II, 0)
        ' The theoretical vector is copied component by component as text, so Cmd1's formatting is
        ' kept.
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_II, 0)
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_JJ, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_JJ, 0)
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_KK, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_KK, 0)
        '*****************************************************************************
        Await Task.Yield()
        '************************************************************************************************************************************************
        ' Minord cmds
        '************************************************************************************************************************************************
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCD_KBIF_FEAT_OPSTR, 0)
        '************************************************************************************************************************************************
        '************************************************************************************************************************************************
        ' BATCH NUMBER
        '************************************************************************************************************************************************

        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_EMIT_BATCH_NUMBER, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_EMIT_BATCH_NUMBER, 0)
        Await Task.Yield()
        '************************************************************************************************************************************************
        ' VISIBLE laser Pararameters
        '************************************************************************************************************************************************
        RetVal = Cmd2.PutText("3", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_POWR, 0)
        RetVal = Cmd2.PutText("2.5", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MAJOR_AXIS, 0)
        RetVal = Cmd2.PutText("3", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MINOR_AXIS, 0)
        RetVal = Cmd2.PutText("100", PCDLRN.ENUM_FIELD_TYPES.PCD_LTHOLE_SPDVALUE, 0)
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCD_PLNTHICK, 0)
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PCD_DIST_PART_SENSOR, 0)
        RetVal = Cmd2.PutText("100", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_TVALUE, 0)
        Await Task.Yield()
        RetVal = Cmd2.PutText("NORMAL", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_PROFILE_TYPE, 0)
        ' In auto clipping the axis sizes come from the feature type: 270 gives 2.5 by 3, and 275
        ' gives 3 by 4.
        If ClippingParametersAuto = True Then 'CLIPPING AUTO
            ' The optimize switch is written as a language-specific "off" keyword; any other
            ' language leaves the field unchanged.
            If strPCDMISLanguage = "EN" Then 'ENGLISH VERSION
                RetVal = Cmd2.PutText("OFF", PCDLRN.ENUM_FIELD_TYPES.PCD_LMEAS_OPTIMIZE_STR, 0)
            End If
            If strPCDMISLanguage = "ES" Then 'SPANISH VERSION
                RetVal = Cmd2.PutText("DES", PCDLRN.ENUM_FIELD_TYPES.PCD_LMEAS_OPTIMIZE_STR, 0)
            End If
            If Cmd2.Type = 270 Or Cmd2.Type = 273 Or Cmd2.Type = 278 Then
                RetVal = Cmd2.PutText("2.5", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MAJOR_AXIS, 0)
                RetVal = Cmd2.PutText("3", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MINOR_AXIS, 0)
            ElseIf Cmd2.Type = 275 Then
                RetVal = Cmd2.PutText("3", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MAJOR_AXIS, 0)
                RetVal = Cmd2.PutText("4", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MINOR_AXIS, 0)
            ElseIf Cmd2.Type = 281 Or Cmd2.Type = 279 Then
                ' For types 281 and 279 the minor axis and the PCD_LOLM_DIST field are three
                ' quarters of the theoretical length, halved and rounded to one decimal; for
                ' example, a length of 20 gives 20 * 0.75 / 2 = 7.5, and 13 gives 4.875, which
                ' rounds to 4.9.
                If Cmd1.FeatureCommand.TheoLength <> 0 Then 'THEORETICAL HEIGHT<>0
                    ' PutText receives a Double here; Option Strict Off lets it be converted to
                    ' text implicitly.
                    RetVal = Cmd2.PutText(Math.Round(((Cmd1.FeatureCommand.TheoLength * 0.75) / 2), 1), PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MINOR_AXIS, 0)
                    RetVal = Cmd2.PutText(Math.Round(((Cmd1.FeatureCommand.TheoLength * 0.75) / 2), 1), PCDLRN.ENUM_FIELD_TYPES.PCD_LOLM_DIST, 0)

                    'THEORETICAL HEIGHT=0
                Else
                    'MINOR AXIS IMPLIES THE THEORETICAL HEIGHT OF THE CONE
                    InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FUDGE_FACTOR, 0)
                    ' When the length is 0, the fudge-factor text is used instead; CDbl throws if
                    ' that text is not numeric, and PCD_LOLM_DIST is not written in this case.
                    RetVal = Cmd2.PutText(Math.Round(((CDbl(InVal) * 0.75) / 2), 1), PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MINOR_AXIS, 0)
                End If
                ' Types 281 and 279 always get a major axis of 8 under auto clipping, whichever
                ' branch set the minor axis.
                RetVal = Cmd2.PutText("8", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MAJOR_AXIS, 0)
            End If
        Else
            ' With auto clipping off, the axis sizes come from the clipping helper procedures, or
            ' for 275 from HCCylinder.
            If Cmd2.Type = 279 Or Cmd2.Type = 281 Then
                Call ParametersClippingNotAutoCylCone()
            End If
            If Cmd2.Type = 270 Or Cmd2.Type = 273 Or Cmd2.Type = 278 Then
                Call ClippingParametersNotAuto2DFeatures()
            End If
            If Cmd2.Type = 275 Then
                RetVal = Cmd2.PutText(HCCylinder, PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_MAJOR_AXIS, 0)
            End If
        End If
        Await Task.Yield()
        '************************************************************************************************************************************************
        'TACTILE NORMAL
        '************************************************************************************************************************************************
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FUDGE_FACTOR, 0)
        ' The normal code steps down as the diameter grows: 15 or less gives "3A", above 15 up to
        ' 45 gives "2A", and above 45 gives "1A"; for example, a diameter of 30 gives "2A".
        If Cmd2.FeatureCommand.TheoDiam <= 15 Then
            RetVal = Cmd2.PutText("3A", PCDLRN.ENUM_FIELD_TYPES.PCD_NORMAL_VECT, 0)
        Else
            If Cmd2.FeatureCommand.TheoDiam > 15 And Cmd2.FeatureCommand.TheoDiam <= 45 Then
                RetVal = Cmd2.PutText("2A", PCDLRN.ENUM_FIELD_TYPES.PCD_NORMAL_VECT, 0)
            Else
                RetVal = Cmd2.PutText("1A", PCDLRN.ENUM_FIELD_TYPES.PCD_NORMAL_VECT, 0)
            End If
        End If

        ' The profile type is written again after the clipping helpers have run, so it ends as
        ' "NORMAL" whatever they set.
        RetVal = Cmd2.PutText("NORMAL", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_PROFILE_TYPE, 0)

        Await Task.Yield()

        '*******************************************************************


        'REESCRIBE EL NOMBRE DEL POINT CLOUD PARA CARACTERISTICAS ENFRENTE
        If PointCloudCreated = True And GlobalConversionType = 1 Then
            ' The object name is replaced only when a point cloud was created and
            ' GlobalConversionType is 1; otherwise Cmd2 keeps its default name.
            RetVal = Cmd2.PutText(NewPointCloudName, PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_NAME, 0)
        End If

        ' The batch number is written again after the possible rename, so it is the last field set
        ' from Cmd1.
        InVal = Cmd1.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_EMIT_BATCH_NUMBER, 0)
        RetVal = Cmd2.PutText(InVal, PCDLRN.ENUM_FIELD_TYPES.PCD_OBJ_EMIT_BATCH_NUMBER, 0)

        Await Task.Yield()
        'VERSIONES PARA LASER CONE - LASER CILINDER
        If Cmd1.Type = 616 And PCDMIS_Version(0).dblVersionNumber < 10 Then
            '*********************************
            CMDs2.Add(PCDLRN.OBTYPE.PCD_TEXTCONTROL, True)
            ' On versions below 10 a type 616 source gets three comment commands after the
            ' feature, and the middle one carries Cmd2.ID so the feature can be found.
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_ALL
            Cmd3.CommentCommand.Comment = "**"
            Await Task.Yield()
            '*********************************
            CMDs2.Add(PCDLRN.OBTYPE.PCD_TEXTCONTROL, True)
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_ALL
            Cmd3.CommentCommand.Comment = "CHECK IN/OUT TYPE and MEASUREMENT TYPE - " & Cmd2.ID
            '*********************************
            CMDs2.Add(PCDLRN.OBTYPE.PCD_TEXTCONTROL, True)
            Cmd3 = CMDs2.LastCommand
            Cmd3.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_ALL
            Cmd3.CommentCommand.Comment = "**"
            Cmd3 = Nothing
            ' WarningsFound is shared state, set here so the rest of the program can see that this
            ' conversion raised a warning.
            WarningsFound = True
        End If


        Await Task.Yield()

        If Cmd1.Type = 621 Then
            ' Type 621 conversions are also recorded in the diagnostics, using the source
            ' command's ID.
            Services.ConversionContext.Diagnostics.RecordWarning("WARNING: CMD ID = " & Cmd1.ID & "   TACTILE ELLIPSE CONVERTED TO LASER CIRCLE.")
        End If
        ' For type 616 on versions below 10, the converted-feature field is set to a
        ' language-specific cylinder keyword and a diagnostic warning is recorded with Cmd2's ID
        ' and type description.
        If PCDMIS_Version(0).dblVersionNumber < 10 And Cmd1.Type = 616 Then
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("CILINDRO", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_CONVERTED_FEAT, 0)
            End If
            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("CYLINDER", PCDLRN.ENUM_FIELD_TYPES.PCD_LSR_CONVERTED_FEAT, 0)
            End If
            Services.ConversionContext.Diagnostics.RecordWarning("WARNING:  CMD ID =  " & Cmd2.ID & "   " & Cmd2.TypeDescription & "-  Check IN/OUT AND MEASUREMENT TYPE.")
        End If

    End Function


#End Region 'END DEFINITION FOR CASES "Round Features" )
End Module
