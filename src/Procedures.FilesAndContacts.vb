' Copies commands from a source command (Cmd1) into the command collection CMDs2, one field at a
' time, using state shared across the module. CasoFileManagement and CasoDMISFile add a command of
' Cmd1's own type, point Cmd2 at it and copy a fixed set of text fields into it. CasoContacts runs
' only when one of three next-feature flags is set. It inserts a command of a fixed type, fills
' its points and settings, and stores it in CmdMemory so that the next call chains after it.
' Callers must set Cmd1 first, and also CmdMemory(0) and CMD_Start_GRP for contacts.
Imports System.ComponentModel.DataAnnotations
Imports System.Diagnostics.CodeAnalysis
Imports System.Reflection.Metadata.Ecma335
Imports System.Runtime.CompilerServices
Imports PCDLRN
Imports PcdmisSettings
Imports PcdmisSettings.PC_DMIS_InstalledVersions
Imports RH              'ONLY REQUIRED TO BE ADDED IN INITIAL FILES USING REFERENCE POINT MATRIX ROUTINES

Partial Module Procedures
    ''' <summary>
    ''' Each field is read from Cmd1 as text and written to Cmd2 under the same field type and
    ''' index, in the order shown. Copying the ID keeps the new command's identifier equal to the
    ''' source's.
    ''' </summary>
    Public Async Function CasoFileManagement() As Task
        CMDs2.Add(Cmd1.Type, True)                                                            ' Añade nuevo comando
        Cmd2 = CMDs2.LastCommand                                                           ' guardamos en cmd2 el apuntador al ultimo comando insertado en CMDs2
        Cmd2.ID = Cmd1.ID                                             ' establecemos el ID

        ' Task.Yield lets other queued work run between batches of field copies before the method
        ' resumes.
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(206, ENUM_FIELD_TYPES), 0)                                                                   'Name File
        RetVal = Cmd2.PutText(InVal, CType(206, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(152, ENUM_FIELD_TYPES), 1)                                                                   'Overwrite
        RetVal = Cmd2.PutText(InVal, CType(152, ENUM_FIELD_TYPES), 1)                                                                  'Overwrite
        InVal = Cmd1.GetText(CType(152, ENUM_FIELD_TYPES), 2)                                                                   'Append
        RetVal = Cmd2.PutText(InVal, CType(152, ENUM_FIELD_TYPES), 2) 'Append

        InVal = Cmd1.GetText(CType(197, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(197, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(196, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(196, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()
        InVal = Cmd1.GetText(CType(133, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(133, ENUM_FIELD_TYPES), 0)
        ' The expression is tried first. If Cmd1 holds an expression for this field, SetExpression
        ' keeps it as an expression in Cmd2 rather than as its current text. An empty result falls
        ' back to a plain text copy.
        InVal = Cmd1.GetExpression(CType(134, ENUM_FIELD_TYPES), 0)
        If InVal = "" Then
            InVal = Cmd1.GetText(CType(134, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(134, ENUM_FIELD_TYPES), 0)
        Else
            RetVal = Cmd2.SetExpression(InVal, CType(134, ENUM_FIELD_TYPES), 0)
        End If
        InVal = Cmd1.GetText(CType(539, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(539, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(207, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(207, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(208, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(208, ENUM_FIELD_TYPES), 0)


    End Function
    ''' <summary>
    ''' Unlike CasoFileManagement, this leaves Cmd2's ID as the collection assigned it.
    ''' </summary>
    Public Async Function CasoDMISFile() As Task

        CMDs2.Add(Cmd1.Type, True)                                                            ' Añade nuevo comando
        Cmd2 = CMDs2.LastCommand                                                           ' guardamos en cmd2 el apuntador al ultimo comando insertado en CMDs2


        Await Task.Yield()
        InVal = Cmd1.GetText(CType(197, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(197, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(196, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(196, ENUM_FIELD_TYPES), 0)

        ' Indexes 0 and 1 of this field are copied as plain text, with no expression check.
        InVal = Cmd1.GetText(CType(134, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(134, ENUM_FIELD_TYPES), 0)

        InVal = Cmd1.GetText(CType(134, ENUM_FIELD_TYPES), 1)
        RetVal = Cmd2.PutText(InVal, CType(134, ENUM_FIELD_TYPES), 1)

        InVal = Cmd1.GetText(CType(133, ENUM_FIELD_TYPES), 0)
        RetVal = Cmd2.PutText(InVal, CType(133, ENUM_FIELD_TYPES), 0)

        ' Copies pairs of fields 198 and 199 index by index until field 198 comes back empty, to
        ' at most 1001 entries. The empty 198 value is still written to Cmd2 before exiting, but
        ' its 199 partner is not copied.
        For ct1 = 0 To 1000
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(198, ENUM_FIELD_TYPES), CInt(ct1))
            RetVal = Cmd2.PutText(InVal, CType(198, ENUM_FIELD_TYPES), CInt(ct1))
            If InVal = "" Then Exit For
            InVal = Cmd1.GetText(CType(199, ENUM_FIELD_TYPES), CInt(ct1))
            RetVal = Cmd2.PutText(InVal, CType(199, ENUM_FIELD_TYPES), CInt(ct1))
        Next



    End Function

    Public Async Function CasoContacts() As Task
        ' Or evaluates all three flags. When none is True the method does nothing and HitCounter
        ' stays unchanged.
        If NextFeatureIsMeasPlane = True Or NextFeatureIsMeasLine = True Or NextFeatureIsMeasSET = True Then


            Await Task.Yield()
            ' The first call inserts right after the start group. Each later call moves the
            ' insertion point after the command made by the previous call, so the new commands
            ' keep their creation order. Example: HitCounter goes 0→1 and inserts after
            ' CMD_Start_GRP; the next call makes it 2 and inserts after CmdMemory(1).
            CMDs2.InsertionPointAfter(CMD_Start_GRP)
            HitCounter += 1
            If HitCounter > 1 Then CMDs2.InsertionPointAfter(CmdMemory(HitCounter - 1))
            CMDs2.Add(CType(271, OBTYPE), True)
            ' The new command is taken from CurrentCommand, not LastCommand as in the other two
            ' routines, because it is inserted at the chosen point.
            Cmd2 = CMDs2.CurrentCommand
            ' Example: a CmdMemory(0).ID of "PLN1" with HitCounter 3 gives "PLN1_PT_3".
            Cmd2.ID = "" & CmdMemory(0).ID & "_PT_" & HitCounter                                                                  ' establecemos el ID
            Cmd2.FeatureCommand.AutoPH9 = False


            Await Task.Yield()
            ' The text value depends on strPCDMISLanguage. Only "ES" and "EN" are handled, so any
            ' other value leaves this field, and field 43 below, untouched.
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("ESPESOR_NING", CType(41, ENUM_FIELD_TYPES), 0)
            End If

            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("THICKNESS_NONE", CType(41, ENUM_FIELD_TYPES), 0)
            End If

            RetVal = Cmd2.PutText("0", CType(77, ENUM_FIELD_TYPES), 0)
            Await Task.Yield()
            ' GetPoint fills X1, Y1 and Z1. For point types 0 and 1, dataset 2 of Cmd1 is written
            ' to both datasets 2 and 27 of Cmd2. Dataset 3 is then read and copied separately,
            ' overwriting the same variables.
            Cmd1.FeatureCommand.GetPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
            Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
            Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(27, FDATA_DATASET), X1, Y1, Z1)
            Cmd1.FeatureCommand.GetPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
            Cmd2.FeatureCommand.PutPoint(CType(0, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
            Await Task.Yield()
            Cmd1.FeatureCommand.GetPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
            Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(2, FDATA_DATASET), X1, Y1, Z1)
            Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(27, FDATA_DATASET), X1, Y1, Z1)
            Cmd1.FeatureCommand.GetPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)
            Cmd2.FeatureCommand.PutPoint(CType(1, FPOINT_TYPES), CType(3, FDATA_DATASET), X1, Y1, Z1)

            ' These three fields are copied from the source unchanged. The settings that follow
            ' are fixed literals.
            InVal = Cmd1.GetText(CType(524, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(524, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(525, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(525, ENUM_FIELD_TYPES), 0)
            InVal = Cmd1.GetText(CType(526, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText(InVal, CType(526, ENUM_FIELD_TYPES), 0)
            Await Task.Yield()


            If strPCDMISLanguage = "EN" Then
                RetVal = Cmd2.PutText("YES", CType(43, ENUM_FIELD_TYPES), 0)                                                                  'AUTO INCREMENT

            End If
            If strPCDMISLanguage = "ES" Then
                RetVal = Cmd2.PutText("SI", CType(43, ENUM_FIELD_TYPES), 0)                                                                  'AUTO INCREMENT

            End If

            RetVal = Cmd2.PutText("0", CType(555, ENUM_FIELD_TYPES), 0)                                                                 'CONTACT OUTPUT
            RetVal = Cmd2.PutText("2", CType(559, ENUM_FIELD_TYPES), 0)                                                                 'ECHO POINTS
            Await Task.Yield()

            RetVal = Cmd2.PutText("3B", CType(855, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText("NORMAL", CType(865, ENUM_FIELD_TYPES), 0)

            RetVal = Cmd2.PutText("100", CType(603, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText("0", CType(604, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText("0", CType(614, ENUM_FIELD_TYPES), 0)
            RetVal = Cmd2.PutText("100", CType(615, ENUM_FIELD_TYPES), 0)

            ' When automatic clipping is on, the fixed values 2 and 3 are used. Otherwise the
            ' module's HCSurfacePoints and VCSurfacePoints counts are written as text.
            If ClippingParametersAuto Then
                RetVal = Cmd2.PutText("2", CType(899, ENUM_FIELD_TYPES), 0)
                RetVal = Cmd2.PutText("3", CType(900, ENUM_FIELD_TYPES), 0)
            Else
                RetVal = Cmd2.PutText(CStr(HCSurfacePoints), CType(899, ENUM_FIELD_TYPES), 0)
                RetVal = Cmd2.PutText(CStr(VCSurfacePoints), CType(900, ENUM_FIELD_TYPES), 0)
            End If

            ' The point cloud name is set only when a cloud was created and the conversion type is
            ' 1. And evaluates both sides.
            If (PointCloudCreated And GlobalConversionType = 1) Then
                RetVal = Cmd2.PutText(NewPointCloudName, CType(3, ENUM_FIELD_TYPES), 0)
            End If
            ' Storing the command at HitCounter is what the next call uses as its insertion
            ' anchor. CmdMemory must have a slot at that index.
            CmdMemory(HitCounter) = Cmd2
        End If

    End Function


End Module
