' Appends converted copies of the stored scan commands to the end of the program in CMDs2, taking
' slots 1 to ScanCommandCounter in order so the new commands keep their sources' order. Source
' commands of type OBTYPE.SCAN become a freeform motion scan whose settings are fixed values tied
' to NewPointCloudName. Type 214 commands are re-created with their settings and per-point values
' copied field by field from the source; a standalone one also gets a motion scan before it and a
' type 213 command after it. Recall alignments are inserted ahead of the generated scans through
' AddRecallAlignmentCommandBeforeScanOnTheTop. The loop works only through shared module state:
' Cmd1, Cmd2, CMDs2, InVal, RetVal, strPCDMISLanguage and the conversion settings.
Imports System.Text.Json
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Common.WpfCustomControlLib.Controls
Imports LaserConverter.BulletSearchInBulletPoint
Imports LaserConverter.Models
Imports LaserConverter.Models.Localization
Imports PCDLRN
Imports PcdmisSettings
Imports System.Resources.ResourceManager

Partial Module Procedures
    ''' <summary>ScanConversionType 2: the scans are kept and surface points come from a new point cloud.</summary>
    Public Enum SCANCONVERSION
        ''' <summary>
        ''' This is the only member defined, so the checks further down match ScanConversionType
        ''' only when it holds 2.
        ''' </summary>
        CREATE_POINT_CLOUD = 2
    End Enum

    ''' <summary>GlobalConversionType 1: all the scans are placed on the top of the program.</summary>
    Public Enum SCANNINGCONVERSION
        ''' <summary>
        ''' Compared with GlobalConversionType; when it holds 1 and a point cloud exists, the cloud
        ''' name is written again into new motion scans.
        ''' </summary>
        KEEP_THE_SCANS_ON_TOP = 1
    End Enum


#Region "DEFAULT COMMANDS"
    ''' <summary>
    ''' Creates all the scans as scans on the top
    ''' </summary>
    Async Function CreateAllTheScansAsScansOnTheTop() As Task


        ' ScanCommand and EndMeasureCommand are indexed in parallel by the same slot number; a
        ' counter of 0 or less adds nothing to the program.
        For ct1 = 1 To ScanCommandCounter

            ' Reset for each slot, so a flag left over from an earlier source command cannot
            ' trigger the extra motion scan or the closing type 213 command here.
            ThisIsABasicScanAlone = False

            ' Cmd1 is shared module state, so an empty slot must set it to Nothing explicitly;
            ' otherwise the previous slot's command would be converted a second time.
            If Not ScanCommand(ct1) Is Nothing Then
                Cmd1 = ScanCommand(ct1)
            Else
                Cmd1 = Nothing
            End If

            If Not Cmd1 Is Nothing Then

                ' Only a basic scan with a non-empty ID counts as standalone; an empty ID leaves
                ' the flag False, which skips both the separate motion scan and the closing type
                ' 213 command.
                If (Cmd1.ID <> "") And Cmd1.IsBasicScan Then
                    ThisIsABasicScanAlone = True
                End If


                ' The insertion point is moved to the end on every slot because adding an
                ' alignment moves the cursor; without this, later commands would not be appended
                ' after the earlier output.
                CMDs2.InsertionPointAfter(CMDs2.LastCommand)

                ' Plain scans are replaced by a motion scan whose fields get fixed values rather
                ' than copies from the source; only the ID is derived from Cmd1.
                If Cmd1.Type = OBTYPE.SCAN Then
                    '*************
                    'ADDED THIRD STEP: VECTOR ALIGNMENT
                    '*************

                    Await AddRecallAlignmentCommandBeforeScanOnTheTop(Cmd1)

                    ' Cmd2 is read as the program's last command right after Add, which relies on
                    ' Add placing the new command at the end set above. SetMasterOrSlave runs only
                    ' once Cmd2 refers to that command.
                    CMDs2.Add(Cmd1.Type, True)
                    Cmd2 = CMDs2.LastCommand
                    Await SetMasterOrSlave()

                    ' The suffix depends on strPCDMISLanguage; for example ID SCN1 becomes
                    ' SCN1_MOTION for EN and SCN1_MOVIMIENTO for ES. Any other language code
                    ' leaves the default ID on the new command.
                    If strPCDMISLanguage = "EN" Then
                        Cmd2.ID = Cmd1.ID & "_MOTION"
                    End If

                    If strPCDMISLanguage = "ES" Then
                        Cmd2.ID = Cmd1.ID & "_MOVIMIENTO"
                    End If


                    ' The same nominal and operation mode values are applied to every motion scan
                    ' and, at the end of their branch, to the re-created type 214 commands.
                    Cmd2.ScanCommand.NominalMode = CType(400002, BSCANNMODE_ENUM)
                    Cmd2.ScanCommand.OperationMode = CType(500021, BSCANOPMODE_ENUM)

                    InVal = Cmd1.GetText(CType(357, ENUM_FIELD_TYPES), 0)

                    If strPCDMISLanguage = "EN" Then
                        ' The freeform keyword has to be written in the language that
                        ' strPCDMISLanguage names. EN writes FREEFORM and ES writes FORMALIBRE.
                        ' Any other value leaves field 357 as it was created.
                        RetVal = Cmd2.PutText("FREEFORM", CType(357, ENUM_FIELD_TYPES), 0)
                    End If

                    If strPCDMISLanguage = "ES" Then
                        RetVal = Cmd2.PutText("FORMALIBRE", CType(357, ENUM_FIELD_TYPES), 0)
                    End If

                    ' Awaiting Task.Yield hands control back to the caller between batches of
                    ' field writes. When the caller runs on the WPF dispatcher, queued UI work
                    ' such as progress updates can run before the conversion continues.
                    Await Task.Yield()

                    ' Every motion scan is tied to NewPointCloudName through field 3, whatever the
                    ' conversion settings.
                    RetVal = Cmd2.PutText(NewPointCloudName, CType(3, ENUM_FIELD_TYPES), 0)

                    ' The same NO values for fields 236 and 136 are written on the re-created type
                    ' 214 commands as well.
                    RetVal = Cmd2.PutText("NO", CType(236, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("NO", CType(136, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("0", CType(262, ENUM_FIELD_TYPES), 0) 'FROM SELECTED OR BEST FIT ALIGNMENT?
                    RetVal = Cmd2.PutText("0", CType(263, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("1", CType(264, ENUM_FIELD_TYPES), 0)

                    RetVal = Cmd2.PutText("0", CType(271, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("0", CType(272, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("1", CType(273, ENUM_FIELD_TYPES), 0)

                    Await Task.Yield()


                    ' These three writes use type index 1, unlike the writes around them, which
                    ' use index 0.
                    RetVal = Cmd2.PutText("0", CType(360, ENUM_FIELD_TYPES), 1)
                    RetVal = Cmd2.PutText("0", CType(361, ENUM_FIELD_TYPES), 1)
                    RetVal = Cmd2.PutText("0", CType(362, ENUM_FIELD_TYPES), 1)
                    RetVal = Cmd2.PutText("3B", CType(855, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("NORMAL", CType(865, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("10", CType(559, ENUM_FIELD_TYPES), 0)
                    ' Fields 864 and then 857 receive language-specific words in the same EN/ES
                    ' pattern as the freeform keyword; other languages leave both unchanged.
                    If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("DES", CType(864, ENUM_FIELD_TYPES), 0)
                    If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("OFF", CType(864, ENUM_FIELD_TYPES), 0)

                    Await Task.Yield()

                    If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("Desactivado", CType(857, ENUM_FIELD_TYPES), 0)
                    If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("Disabled", CType(857, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("100", CType(603, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("0", CType(604, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("0", CType(614, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("100", CType(615, ENUM_FIELD_TYPES), 0)

                    ' When a point cloud has been created and either setting selects it
                    ' (ScanConversionType 2 or GlobalConversionType 1), NewPointCloudName is
                    ' written into field 3 a second time, after all the other fields.
                    If (PointCloudCreated And ScanConversionType = SCANCONVERSION.CREATE_POINT_CLOUD) Or _
                        (PointCloudCreated And GlobalConversionType = SCANNINGCONVERSION.KEEP_THE_SCANS_ON_TOP) Then
                        RetVal = Cmd2.PutText(NewPointCloudName, CType(3, ENUM_FIELD_TYPES), 0)
                    End If

                    If (Cmd1 IsNot Nothing) And (Cmd2 IsNot Nothing) Then

                        ' The format is looked up in the localized resources, with the English
                        ' text as fallback. For example, converting SCN1 in EN reports the source
                        ' ID and type followed by SCN1_MOTION and its type.
                        RunProgress?.Report(New Services.ConversionProgress() With {.StatusText = LocalizedResource.LookupFormat("Status_ConvertedCommand_Format", "Converted command    {0} Type: {1}  >>>>  {2} Type: {3}",
                                                                Cmd1.ID, Cmd1.TypeDescription, Cmd2.ID, Cmd2.TypeDescription)})

                    End If

                End If

                'EXECUTE COMMANDS
                If Cmd1.Type = CType(214, OBTYPE) Then

                    'ADD ALIGNMENT MOVES THE CURSOR, WE HAVE TO CREATE THE POINT CLOUD OF ALIGNMENT LINE BEFORE
                    If ThisIsABasicScanAlone Then

                        'ADD ALIGNMENT MOVES THE CURSOR, WE HAVE TO CREATE THE POINT CLOUD
                        'OF ALIGNMENT LINE BEFORE OF CONVERTING ORIGINAL COMMANDS
                        'CREATE POINT CLOUDS ONE BY ONE
                        Await AddRecallAlignmentCommandBeforeScanOnTheTop(Cmd1)

                        ' A standalone basic scan first gets its own motion scan, built with the
                        ' same fixed settings as the plain-scan branch above. Any change to those
                        ' settings has to be repeated here to keep the two kinds of motion scan
                        ' alike.
                        CMDs2.Add(OBTYPE.SCAN, True)
                        Cmd2 = CMDs2.LastCommand
                        Await SetMasterOrSlave()

                        If strPCDMISLanguage = "EN" Then
                            Cmd2.ID = Cmd1.ID & "_MOTION"
                        End If
                        If strPCDMISLanguage = "ES" Then
                            Cmd2.ID = Cmd1.ID & "_MOVIMIENTO"
                        End If

                        Cmd2.ScanCommand.NominalMode = CType(400002, BSCANNMODE_ENUM)
                        Cmd2.ScanCommand.OperationMode = CType(500021, BSCANOPMODE_ENUM)

                        InVal = Cmd1.GetText(CType(357, ENUM_FIELD_TYPES), 0)
                        If strPCDMISLanguage = "EN" Then
                            RetVal = Cmd2.PutText("FREEFORM", CType(357, ENUM_FIELD_TYPES), 0)
                        End If

                        If strPCDMISLanguage = "ES" Then
                            RetVal = Cmd2.PutText("FORMALIBRE", CType(357, ENUM_FIELD_TYPES), 0)
                        End If

                        Await Task.Yield()


                        RetVal = Cmd2.PutText(NewPointCloudName, CType(3, ENUM_FIELD_TYPES), 0)

                        RetVal = Cmd2.PutText("NO", CType(236, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("NO", CType(136, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("0", CType(262, ENUM_FIELD_TYPES), 0) 'FROM SELECTED OR BEST FIT ALIGNMENT?
                        RetVal = Cmd2.PutText("0", CType(263, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("1", CType(264, ENUM_FIELD_TYPES), 0)

                        RetVal = Cmd2.PutText("0", CType(271, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("0", CType(272, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("1", CType(273, ENUM_FIELD_TYPES), 0)

                        Await Task.Yield()


                        '********
                        RetVal = Cmd2.PutText("0", CType(360, ENUM_FIELD_TYPES), 1)
                        RetVal = Cmd2.PutText("0", CType(361, ENUM_FIELD_TYPES), 1)
                        RetVal = Cmd2.PutText("0", CType(362, ENUM_FIELD_TYPES), 1)
                        RetVal = Cmd2.PutText("3B", CType(855, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("NORMAL", CType(865, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("10", CType(559, ENUM_FIELD_TYPES), 0)
                        If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("DES", CType(864, ENUM_FIELD_TYPES), 0)
                        If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("OFF", CType(864, ENUM_FIELD_TYPES), 0)

                        Await Task.Yield()

                        If strPCDMISLanguage = "ES" Then RetVal = Cmd2.PutText("Desactivado", CType(857, ENUM_FIELD_TYPES), 0)
                        If strPCDMISLanguage = "EN" Then RetVal = Cmd2.PutText("Disabled", CType(857, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("100", CType(603, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("0", CType(604, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("0", CType(614, ENUM_FIELD_TYPES), 0)
                        RetVal = Cmd2.PutText("100", CType(615, ENUM_FIELD_TYPES), 0)

                        If (PointCloudCreated And ScanConversionType = SCANCONVERSION.CREATE_POINT_CLOUD) Or
                            (PointCloudCreated And GlobalConversionType = SCANNINGCONVERSION.KEEP_THE_SCANS_ON_TOP) Then
                            RetVal = Cmd2.PutText(NewPointCloudName, CType(3, ENUM_FIELD_TYPES), 0)
                        End If

                    End If

                    ' The recall alignment is added here only for basic scans that have an ID and
                    ' did not already get one before a separate motion scan. With an empty ID, no
                    ' alignment precedes the command.
                    If (Cmd1.ID <> "") And Not ThisIsABasicScanAlone Then
                        Await AddRecallAlignmentCommandBeforeScanOnTheTop(Cmd1)
                    End If

                    ' The re-created type 214 command follows the alignment or the standalone
                    ' motion scan directly. Cmd2 is reassigned here, so the motion scan built
                    ' above is no longer referenced.
                    CMDs2.Add(CType(214, OBTYPE), True)
                    Cmd2 = CMDs2.LastCommand

                    ' A standalone basic scan keeps its default ID, because the _MOTION or
                    ' _MOVIMIENTO suffix already went to its separate motion scan.
                    If (Cmd1.ID <> "") And Not ThisIsABasicScanAlone Then
                        If strPCDMISLanguage = "EN" Then
                            Cmd2.ID = Cmd1.ID & "_MOTION"
                        End If
                        If strPCDMISLanguage = "ES" Then
                            Cmd2.ID = Cmd1.ID & "_MOVIMIENTO"
                        End If
                    End If
                    Await SetMasterOrSlave()


                    'ADDED OPTION TO MOVE THE MACHINE WITHOUT RECORDING A SCAN
                    '"RECORD PROFILE" OPTION
                    If strPCDMISLanguage = "EN" Then
                        ' Written with type index 1000001 rather than 0, in the same EN/ES pattern
                        ' as field 357 on motion scans; other languages leave this field
                        ' unchanged.
                        RetVal = Cmd2.PutText("FREEFORM", CType(476, ENUM_FIELD_TYPES), 1000001)
                    End If
                    If strPCDMISLanguage = "ES" Then
                        RetVal = Cmd2.PutText("FORMALIBRE", CType(476, ENUM_FIELD_TYPES), 1000001)
                    End If


                    'NO MOVE TO START POINT AND NO MOVE TO SAFETY PLANE OPTIONS
                    RetVal = Cmd2.PutText("NO", CType(236, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText("NO", CType(136, ENUM_FIELD_TYPES), 0)

                    'PROBING OPTIONS 1st SET
                    InVal = Cmd1.GetText(CType(233, ENUM_FIELD_TYPES), 1000006)
                    ' From here on, each value is read from Cmd1 and written to the same field and
                    ' type index on Cmd2, so the source settings carry over. Changing the index in
                    ' only one half of a pair would move a value into another slot.
                    RetVal = Cmd2.PutText(InVal, CType(233, ENUM_FIELD_TYPES), 1000006)
                    'PROBING OPTIONS 2nd SET
                    InVal = Cmd1.GetText(CType(10, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(10, ENUM_FIELD_TYPES), 1000001)
                    InVal = Cmd1.GetText(CType(11, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(11, ENUM_FIELD_TYPES), 1000001)

                    Await Task.Yield()


                    InVal = Cmd1.GetText(CType(12, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(12, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(13, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(13, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(14, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(14, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(15, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(15, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(77, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(77, ENUM_FIELD_TYPES), 1000001)

                    Await Task.Yield()

                    ' Field 429 is copied with index 0, while its neighbours use 1000001.
                    InVal = Cmd1.GetText(CType(429, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText(InVal, CType(429, ENUM_FIELD_TYPES), 0)

                    InVal = Cmd1.GetText(CType(265, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(265, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(266, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(266, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(267, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(267, ENUM_FIELD_TYPES), 1000001)

                    ' Fields 271 to 273 and 262 to 264 are copied from the source here. Motion
                    ' scans instead get the fixed values 0, 0 and 1 in the same fields at index 0.
                    InVal = Cmd1.GetText(CType(271, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(271, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(272, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(272, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(273, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(273, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(262, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(262, ENUM_FIELD_TYPES), 1000001)

                    Await Task.Yield()

                    InVal = Cmd1.GetText(CType(263, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(263, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(264, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(264, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(268, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(268, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(269, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(269, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(270, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(270, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(259, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(259, ENUM_FIELD_TYPES), 1000001)

                    Await Task.Yield()

                    InVal = Cmd1.GetText(CType(260, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(260, ENUM_FIELD_TYPES), 1000001)

                    InVal = Cmd1.GetText(CType(261, ENUM_FIELD_TYPES), 1000001)
                    RetVal = Cmd2.PutText(InVal, CType(261, ENUM_FIELD_TYPES), 1000001)

                    'TOLERANCE
                    RetVal = Cmd2.PutText("VECTOR", CType(359, ENUM_FIELD_TYPES), 1000005)
                    ' The tolerance group is set to VECTOR first; the values at indexes 1000002
                    ' and 1000004 are then copied.
                    InVal = Cmd1.GetText(CType(472, ENUM_FIELD_TYPES), 1000002)
                    RetVal = Cmd2.PutText(InVal, CType(472, ENUM_FIELD_TYPES), 1000002)

                    InVal = Cmd1.GetText(CType(82, ENUM_FIELD_TYPES), 1000002)
                    RetVal = Cmd2.PutText(InVal, CType(82, ENUM_FIELD_TYPES), 1000002)

                    InVal = Cmd1.GetText(CType(7, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(7, ENUM_FIELD_TYPES), 1000004)

                    InVal = Cmd1.GetText(CType(8, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(8, ENUM_FIELD_TYPES), 1000004)

                    InVal = Cmd1.GetText(CType(9, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(9, ENUM_FIELD_TYPES), 1000004)

                    Await Task.Yield()

                    ' Fields 265 to 270 are copied a second time at index 1000004, after their
                    ' copy at index 1000001 above.
                    InVal = Cmd1.GetText(CType(265, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(265, ENUM_FIELD_TYPES), 1000004)

                    InVal = Cmd1.GetText(CType(266, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(266, ENUM_FIELD_TYPES), 1000004)

                    InVal = Cmd1.GetText(CType(267, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(267, ENUM_FIELD_TYPES), 1000004)

                    InVal = Cmd1.GetText(CType(268, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(268, ENUM_FIELD_TYPES), 1000004)

                    InVal = Cmd1.GetText(CType(269, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(269, ENUM_FIELD_TYPES), 1000004)

                    InVal = Cmd1.GetText(CType(270, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(270, ENUM_FIELD_TYPES), 1000004)

                    InVal = Cmd1.GetText(CType(274, ENUM_FIELD_TYPES), 1000004)
                    RetVal = Cmd2.PutText(InVal, CType(274, ENUM_FIELD_TYPES), 1000004)

                    ' Field 70 is copied as text and then parsed as the number of per-point
                    ' entries, so this copy has to come before the loop.
                    InVal = Cmd1.GetText(CType(70, ENUM_FIELD_TYPES), 0)
                    RetVal = Cmd2.PutText(InVal, CType(70, ENUM_FIELD_TYPES), 0)


                    ' CLng throws if the text is not numeric, which ends the whole conversion at
                    ' this slot; a value of 0 skips the point loop entirely.
                    Dim PointCounter As Long = CLng(InVal)


                    ' For each point index, six values are read and each is written twice: fields
                    ' 7 to 9 also go to 22 to 24, and fields 16 to 18 also go to 25 to 27. With a
                    ' count of 3, points 1 to 3 each get twelve writes, 36 in all. The index is
                    ' passed through CInt, so counts above Integer.MaxValue would overflow.
                    For ct2 As Long = 1 To PointCounter

                        InVal = Cmd1.GetText(CType(7, ENUM_FIELD_TYPES), CInt(ct2))
                        RetVal = Cmd2.PutText(InVal, CType(7, ENUM_FIELD_TYPES), CInt(ct2))
                        'duplicate
                        RetVal = Cmd2.PutText(InVal, CType(22, ENUM_FIELD_TYPES), CInt(ct2))


                        InVal = Cmd1.GetText(CType(8, ENUM_FIELD_TYPES), CInt(ct2))
                        RetVal = Cmd2.PutText(InVal, CType(8, ENUM_FIELD_TYPES), CInt(ct2))
                        'duplicate
                        RetVal = Cmd2.PutText(InVal, CType(23, ENUM_FIELD_TYPES), CInt(ct2))

                        InVal = Cmd1.GetText(CType(9, ENUM_FIELD_TYPES), CInt(ct2))
                        RetVal = Cmd2.PutText(InVal, CType(9, ENUM_FIELD_TYPES), CInt(ct2))
                        'duplicate
                        RetVal = Cmd2.PutText(InVal, CType(24, ENUM_FIELD_TYPES), CInt(ct2))

                        ' Yielding twice for each point keeps a long point list from holding the
                        ' caller for the whole copy.
                        Await Task.Yield()

                        InVal = Cmd1.GetText(CType(16, ENUM_FIELD_TYPES), CInt(ct2))
                        RetVal = Cmd2.PutText(InVal, CType(16, ENUM_FIELD_TYPES), CInt(ct2))
                        'duplicate
                        RetVal = Cmd2.PutText(InVal, CType(25, ENUM_FIELD_TYPES), CInt(ct2))


                        InVal = Cmd1.GetText(CType(17, ENUM_FIELD_TYPES), CInt(ct2))
                        RetVal = Cmd2.PutText(InVal, CType(17, ENUM_FIELD_TYPES), CInt(ct2))
                        'duplicate
                        RetVal = Cmd2.PutText(InVal, CType(26, ENUM_FIELD_TYPES), CInt(ct2))


                        InVal = Cmd1.GetText(CType(18, ENUM_FIELD_TYPES), CInt(ct2))
                        RetVal = Cmd2.PutText(InVal, CType(18, ENUM_FIELD_TYPES), CInt(ct2))
                        'duplicate
                        RetVal = Cmd2.PutText(InVal, CType(27, ENUM_FIELD_TYPES), CInt(ct2))

                        Await Task.Yield()

                    Next


                    If (Cmd1 IsNot Nothing) And (Cmd2 IsNot Nothing) Then

                        RunProgress?.Report(New Services.ConversionProgress() With {.StatusText = LocalizedResource.LookupFormat("Status_ConvertedCommand_Format", "Converted command    {0} Type: {1}  >>>>  {2} Type: {3}",
                                                                Cmd1.ID, Cmd1.TypeDescription, Cmd2.ID, Cmd2.TypeDescription)})

                    End If

                    ' The modes are set only after all fields have been copied, and on
                    ' BasicScanCommand rather than ScanCommand, using the same values as the
                    ' motion scans.
                    Cmd2.BasicScanCommand.OperationMode = CType(500021, BSCANOPMODE_ENUM)
                    Cmd2.BasicScanCommand.NominalMode = CType(400002, BSCANNMODE_ENUM)

                    'IT IS NECESSARY TO ADD A SPLIT COMMAND WHEN BASIC SCAN COMMAND HAS NO MOVEMENT
                    If ThisIsABasicScanAlone Then
                        ' The type 213 command goes directly after a standalone basic scan; other
                        ' basic scans get none here.
                        CMDs2.Add(CType(213, OBTYPE), True)
                    End If

                    ' Cleared after use; the next slot also resets the flag at its start.
                    ThisIsABasicScanAlone = False
                End If

            Else
                ' Slots without a scan command add a type 213 command only when EndMeasureCommand
                ' is set for the same index; otherwise the slot adds nothing.
                If EndMeasureCommand(ct1) Then
                    CMDs2.Add(CType(213, OBTYPE), True)
                End If
            End If

        Next

    End Function

#End Region

End Module
