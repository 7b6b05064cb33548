' Copies a source command (Cmd1) into a newly added command in CMDs2, which becomes Cmd2.
' CasoPolygon adds a command of a fixed type. It then carries over selected text fields, point
' coordinates and the theoretical diameter, and writes fixed values plus a diameter-dependent
' class. CasoDisplayMetafile adds a command of Cmd1's own type and copies three text fields. Both
' rely on module-level state. Cmd1 must be set before either call, Cmd2 is replaced, and InVal,
' RetVal and X1, Y1, Z1 are overwritten as scratch values.
Imports System.Windows
Imports PCDLRN
Imports Serilog

Partial Module Procedures

    ''' <summary>
    ''' Reads only from Cmd1 and writes only to Cmd2. Each PutText result in RetVal is overwritten
    ''' by the next call and is not inspected here.
    ''' </summary>
    Public Async Function CasoPolygon() As Task
        CMDs2.Add(CType(280, OBTYPE), True)
        ' LastCommand is taken as the command just added, so every later write lands on the new
        ' command.
        Cmd2 = CMDs2.LastCommand

        Cmd2.ID = Cmd1.ID
        Cmd2.FeatureCommand.AutoPH9 = False
        InVal = Cmd1.GetText(CType(41, ENUM_FIELD_TYPES), 0)
        ' When the source's field 77 reads "0", field 41 gets a fixed name chosen by
        ' strPCDMISLanguage. For any language other than ES or EN, only field 77 is written in
        ' this branch.
        If Cmd1.GetText(CType(77, ENUM_FIELD_TYPES), 0) = "0" Then
            If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("ESPESOR_NING", CType(41, ENUM_FIELD_TYPES), 0)
            If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("THICKNESS_NONE", CType(41, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText("0", CType(77, ENUM_FIELD_TYPES), 0)
        Else
            InVal = Cmd1.GetText(CType(77, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(77, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(41, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(41, ENUM_FIELD_TYPES), 0)
        End If

        ' Each Yield hands control back to the caller before the remaining steps run, so the copy
        ' proceeds in several chunks rather than in one uninterrupted pass.
        Await Task.Yield()
        ' X1, Y1 and Z1 are shared scratch, so every PutPoint must follow the GetPoint it is meant
        ' to copy. For point types 0 and 2002, the dataset-2 values are also written to dataset
        ' 27.
        Cmd1.FeatureCommand.GetPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(27, FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)

        Await Task.Yield()
        Cmd1.FeatureCommand.GetPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)

        Cmd1.FeatureCommand.GetPoint(CType(2002, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(2002, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(2002, FPOINT_TYPES), CType(27, FDATA_DATASET), X1, Y1, Z1)
        Cmd1.FeatureCommand.GetPoint(CType(2002, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
        Cmd2.FeatureCommand.PutPoint(CType(2002, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)

        Await Task.Yield()
        Cmd2.FeatureCommand.TheoDiam = Cmd1.FeatureCommand.TheoDiam
        Cmd2.FeatureCommand.MeasDiam = Cmd1.FeatureCommand.TheoDiam

        InVal = Cmd1.GetText(CType(489, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(489, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()
        InVal = Cmd1.GetText(CType(524, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(524, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(525, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(525, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(526, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(526, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()
        RetVal = Cmd2.PutText("0", CType(555, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()
        InVal = Cmd1.GetText(CType(40, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(40, ENUM_FIELD_TYPES), 0)

        RetVal = Cmd2.PutText("3", CType(559, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("3", CType(899, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("3", CType(900, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()
        RetVal = Cmd2.PutText("100", CType(603, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("0", CType(604, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("0", CType(614, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText("100", CType(615, ENUM_FIELD_TYPES), 0)
        ' The class in field 855 is picked from the diameter just copied into Cmd2. For example,
        ' 10 gives "3A", 20 gives "2A", and 45 or more gives "1A".
        If Cmd2.FeatureCommand.TheoDiam < 15 Then
            RetVal = Cmd2.PutText("3A", CType(855, ENUM_FIELD_TYPES), 0)
        ElseIf Cmd2.FeatureCommand.TheoDiam >= 15 And Cmd2.FeatureCommand.TheoDiam < 45 Then
            RetVal = Cmd2.PutText("2A", CType(855, ENUM_FIELD_TYPES), 0)
        Else
            RetVal = Cmd2.PutText("1A", CType(855, ENUM_FIELD_TYPES), 0)
        End If

        RetVal = Cmd2.PutText("NORMAL", CType(865, ENUM_FIELD_TYPES), 0)

        Await Task.Yield()
        ' Field 3 is set to NewPointCloudName only when both conditions hold; otherwise it is left
        ' as the new command had it.
        If PointCloudCreated And GlobalConversionType = 1 Then
            RetVal = Cmd2.PutText(NewPointCloudName, CType(3, ENUM_FIELD_TYPES), 0)
        End If
    End Function

    Public Async Function CasoDisplayMetafile() As Task
        ' Unlike CasoPolygon, the new command takes Cmd1's own type, and only fields 189, 502 and
        ' 503 are carried over.
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        InVal = Cmd1.GetText(CType(189, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(189, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(502, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(502, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(503, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(503, ENUM_FIELD_TYPES), 0)
    End Function

End Module
