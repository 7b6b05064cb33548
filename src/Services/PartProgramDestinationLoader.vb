' Builds a new offline laser part program through the PCDLRN automation objects, in one of two
' ways. OpenFull adapts the new program's own starting commands and appends a fixed trailer of
' comments, acceleration and speed settings, OnError GOTOs and both-arms commands. OpenPartial
' first copies the source program's commands, from index 3 up to the CONV_START label, into the
' new program through the clipboard, then appends a similar trailer. Both methods read and write
' state held outside the class (PCDApp, PCDPP2, CMDs2, Cmd2, CAxisPresent, PortableConversion and
' others), so afterwards that state points at the new program. Each returns True when the caller
' should stop and False when the program was built, and reports progress at fixed percentages
' before resetting it to zero.
Imports LaserConverter.Models
Imports LaserConverter.Models.Localization

Namespace Services

    ''' <summary>
    ''' Creates a new laser part program from the selected Tactile program, producing
    ''' both the full and the partial conversion variants.
    ''' </summary>
    Public NotInheritable Class PartProgramDestinationLoader : Implements IPartProgramDestinationLoader
        ''' <summary>
        ''' Every message and form-side action, such as already-exists notices, the visibility check
        ''' box and the autosave timer, is routed through this bridge.
        ''' </summary>
        Private ReadOnly _ui As IPartProgramDestinationLoaderUiBridge
        ''' <summary>
        ''' Only OpenPartial uses this detector; OpenFull works out CAxisPresent and
        ''' PortableConversion by reading tip commands itself.
        ''' </summary>
        Private ReadOnly _tipDetector As IPartProgramTipDetector

        ''' <summary>Progress sink for reporting conversion progress; can be null.</summary>
        Public Property Progress As IProgress(Of ConversionProgress) Implements IPartProgramDestinationLoader.Progress

        ''' <summary>
        ''' Constructor for the PartProgramDestinationLoader service.
        ''' </summary>
        ''' <param name="ui">UI bridge callbacks.</param>
        ''' <param name="tipDetector">Tip detection service shared with the source loader.</param>
        Public Sub New(ui As IPartProgramDestinationLoaderUiBridge, tipDetector As IPartProgramTipDetector)
            ' Both dependencies are checked here, so a null dependency fails at construction
            ' rather than partway through a conversion.
            ArgumentNullException.ThrowIfNull(ui, NameOf(ui))
            ArgumentNullException.ThrowIfNull(tipDetector, NameOf(tipDetector))
            _ui = ui
            _tipDetector = tipDetector
        End Sub

        ''' <summary>
        ''' Reports the conversion process back to the UI
        ''' </summary>
        ''' <param name="percent">Progress percentage</param>
        ''' <param name="statusText">Status text</param>
        Private Sub ReportProgress(ByVal percent As Integer, ByVal statusText As String)
            ' With no sink attached, progress reporting does nothing.
            If Me.Progress IsNot Nothing Then
                ' Keeps the value within 0..100, so 110 is reported as 100 and -5 as 0; the same
                ' clamped number feeds both Percent and the formatted text.
                Dim clamped = Math.Max(0, Math.Min(100, percent))
                ' Any exception thrown by the sink is swallowed, so a failing progress consumer
                ' cannot abort a conversion that is half written.
                Try
                    Me.Progress.Report(New ConversionProgress() With {
                        .Percent = clamped,
                        .ProgressText = LocalizedResource.LookupFormat("Status_Progress_Format", "{0} % done.", clamped),
                        .StatusText = statusText
                    })
                Catch
                End Try
            End If
        End Sub

        ''' <summary>Resets progress UI state after a conversion finishes.</summary>
        Private Sub ResetProgress()
            ' Sends 0 % and empty texts so the UI returns to its idle look; both methods call this
            ' immediately after their 100 % report.
            If Me.Progress IsNot Nothing Then
                Try
                    Me.Progress.Report(New ConversionProgress() With {
                        .Percent = 0,
                        .ProgressText = String.Empty,
                        .StatusText = String.Empty
                    })
                Catch
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Creates and opens a new laser compatible laser part program for the full conversion
        ''' </summary>
        ''' <param name="ppName">Name of the laser part program to be created</param>
        ''' <param name="interfac">Laser interface type</param>
        ''' <returns>True if the part program already exists or an automation call failed, False otherwise</returns>
        Public Function OpenFull(ByVal ppName As String, ByVal interfac As String) As Boolean Implements IPartProgramDestinationLoader.OpenFull
            Trace.WriteLine("PartProgramDestinationLoader.OpenFull - Entry")

            ReportProgress(0, "Creating laser part program...")

            Try
                ' VB's Dir returns the name of a matching file, or an empty string when none
                ' matches, so a non-empty result means the target file already exists.
                Dim strFileDummy As String = Dir(ppName)

                ' Partial conversion is disabled before the existence check, so it stays disabled
                ' even when the method returns early below.
                _ui.DisablePartialConversion()

                If strFileDummy <> "" Then
                    _ui.ShowPartProgramAlreadyExists(strFileDummy)
                    Return True
                End If

                ' The program is created offline with the source program's units and the arm-1
                ' probe file; the next line expects the new program to be the active one right
                ' after Add.
                PCDPPs = PCDApp.PartPrograms
                PCDPPs.Add(ppName, PartProgram1Units, "OFFLINE", ProbeFileNameArm1)
                PCDPP2 = PCDApp.ActivePartProgram
                PCD_CW2 = PCDPP2.CadWindows.Item(1)
                PCD_EW2 = PCDPP2.EditWindow
                PCD_RW2 = PCDPP2.ReportWindow
                ' The edit and CAD windows are shown and the report window hidden; final
                ' application visibility is set near the end from IWantPCDMISVisible.
                PCD_EW2.Visible = True
                PCD_CW2.Visible = True
                PCD_RW2.Visible = False

                _ui.MarkPcdmisVisibleCheck(True)

                ' In dual-arm mode the new program is switched to master/slave mode before any
                ' command is added, so the arm settings made on later commands are valid.
                If DualArmMode = True Then PCDPP2.ToggleMasterSlaveMode()

                CMDs2 = PCDPP2.Commands

                ReportProgress(10, "Reading template commands...")
                Dim iCnt As Integer
                Dim k As Long
                ' The count is taken once, before the loop, as the progress denominator; with 10
                ' commands, iCnt = 5 gives 10 + CInt(7.5) = 18 (CInt rounds half to even), and the
                ' last command gives 25.
                Dim iCntBack As Integer = CMDs2.Count
                For iCnt = 1 To CMDs2.Count
                    Cmd2 = CMDs2.Item(iCnt)
                    ' The new program's first command takes the ID of the source program's first
                    ' command.
                    If iCnt = 1 Then Cmd2.ID = CMDs1.Item(iCnt).ID
                    ' Draft-change commands have their file-name field set to DCC.
                    If Cmd2.Type = PCDLRN.OBTYPE.PCD_DRAFT_CHANGE_COMMAND Then
                        RetVal = Cmd2.PutText("DCC", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ATTR_FILENAME)
                    End If
                    ' The active tip text decides the flags. InStr returns a position, so any
                    ' non-zero result counts as True. CAxisPresent is set both ways, so with
                    ' several tip commands the last one wins. PortableConversion is only ever set
                    ' to True here, so a True from earlier is kept.
                    If Cmd2.Type = PCDLRN.OBTYPE.PCD_TIP_COMMAND Then
                        InVal = Cmd2.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ACTIVE_TIP)
                        If InStr(InVal, "C") Then
                            CAxisPresent = True
                        Else
                            CAxisPresent = False
                        End If
                        If InStr(InVal, "TIP") Then
                            PortableConversion = True
                        End If
                    End If
                    ' Guards the division in the progress formula below.
                    If iCntBack > 0 Then
                        ReportProgress(10 + CInt(15 * iCnt / iCntBack), $"Reading template command {iCnt}/{iCntBack}")
                    End If
                Next

                ' Moves the insertion point after the last command, so the following Adds append
                ' at the end in the order written.
                CMDs2.InsertionPointAfter(CMDs2.LastCommand)

                ReportProgress(30, "Writing probe / tip commands...")
                ' In dual-arm mode, arm 2 gets its own load-probe and tip commands. The tip ID
                ' depends first on CAxisPresent and then on PortableConversion, the same choice
                ' used for arm 1 in OpenPartial.
                If DualArmMode = True Then
                    PCDPP2.CurrentArm = 2
                    PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_LOAD_PROBE_COMMAND, True)
                    Cmd2 = PCDPP2.Commands.LastCommand
                    Cmd2.LoadProbeCommand.FileName = ProbeFileNameArm2
                    Cmd2.ReDraw()

                    PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_TIP_COMMAND, True)
                    Cmd2 = PCDPP2.Commands.LastCommand
                    If CAxisPresent Then
                        Cmd2.ActiveTipCommand.TipID = "T1A0B0C0"
                    Else
                        If Not PortableConversion Then Cmd2.ActiveTipCommand.TipID = "T1A0B0"
                        If PortableConversion Then Cmd2.ActiveTipCommand.TipID = "TIP1"
                    End If
                    Cmd2.ReDraw()
                End If

                ' Pairs of "**" external-document comments separate each block of the trailer.
                ' Each is tied to the master arm and redrawn, and DoEvents lets the form process
                ' messages during the long run of automation calls.
                For k = 1 To 2
                    PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2 = PCDPP2.Commands.LastCommand
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    System.Windows.Forms.Application.DoEvents()
                Next

                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                Cmd2 = PCDPP2.Commands.LastCommand
                Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                ' The header comment carries the running assembly's major.minor.build version.
                Cmd2.CommentCommand.Comment = "** LASER PARTPROGRAM CREATED BY TACTILE >>> LASER (CMS) CONVERTER,  V." & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
                Cmd2.SetMasterArm()
                Cmd2.ReDraw()
                System.Windows.Forms.Application.DoEvents()
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                Cmd2 = PCDPP2.Commands.LastCommand
                Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                Cmd2.CommentCommand.Comment = "** Conversion mode type = " & GlobalConversionType
                Cmd2.SetMasterArm()
                Cmd2.ReDraw()
                System.Windows.Forms.Application.DoEvents()
                ' Conversion types 1 and 2 add extra comments through the UI bridge; any other
                ' type adds only the line above.
                If GlobalConversionType = 1 Then
                    _ui.AppendGlobalConversionType1Comments()
                ElseIf GlobalConversionType = 2 Then
                    _ui.AppendGlobalConversionType2Comments()
                End If

                ReportProgress(50, "Writing acceleration / scan speed commands...")

                For k = 1 To 2
                    PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2 = PCDPP2.Commands.LastCommand
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    System.Windows.Forms.Application.DoEvents()
                Next

                ' Portable conversions skip the acceleration, speed and specify-speed commands
                ' entirely. Otherwise each gets a fixed value and, in dual-arm mode, applies to
                ' both arms.
                If Not PortableConversion Then
                    PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_DEFINE_ACCELERATION_COMMAND, True)
                    Cmd2 = PCDPP2.Commands.LastCommand
                    RetVal = Cmd2.PutText("150", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ACCELERATION)
                    Cmd2.ReDraw()
                    If DualArmMode = True Then Cmd2.SetBothArms()
                    Cmd2 = Nothing
                End If

                For k = 1 To 2
                    PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2 = PCDPP2.Commands.LastCommand
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    System.Windows.Forms.Application.DoEvents()
                Next

                If Not PortableConversion Then
                    PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_DEFINE_SPEED_COMMAND, True)
                    Cmd2 = PCDPP2.Commands.LastCommand
                    RetVal = Cmd2.PutText("5", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_TACTILE_SPEED)
                    Cmd2.ReDraw()
                    If DualArmMode = True Then Cmd2.SetBothArms()
                    Cmd2 = Nothing
                End If

                'Add SpecifySpeed command
                If Not PortableConversion Then
                    ' From here on, the insertion point is moved after the last command before
                    ' each Add, and the command returned by Add is used directly.
                    Cmd2 = PCDPP2.Commands.LastCommand
                    PCDPP2.Commands.InsertionPointAfter(Cmd2)

                    Cmd2 = PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_SPECIFY_SPEED_COMMAND, True)
                    RetVal = Cmd2.PutText("15", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_MM_PER_SEC)
                    ' The speed toggle is chosen by its index here, whereas OpenPartial sets the
                    ' same field by its language-specific text.
                    RetVal = Cmd2.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_TACT_SPEED_TIMES_MMS)
                    Cmd2.ReDraw()
                    If DualArmMode = True Then Cmd2.SetBothArms()
                    Cmd2 = Nothing
                End If

                For k = 1 To 2
                    Cmd2 = PCDPP2.Commands.LastCommand
                    PCDPP2.Commands.InsertionPointAfter(Cmd2)
                    Cmd2 = PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    System.Windows.Forms.Application.DoEvents()
                Next

                ' Five GOTO commands are appended, each with on-error enabled and the match option
                ' set by index 2.
                For k = 1 To 5
                    Cmd2 = PCDPP2.Commands.LastCommand
                    PCDPP2.Commands.InsertionPointAfter(Cmd2)
                    Cmd2 = PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_GOTO_COMMAND, True)
                    RetVal = Cmd2.SetToggleString(1, PCDLRN.ENUM_FIELD_TYPES.PCD_ONERROR_GO_ENABLE)
                    RetVal = Cmd2.SetToggleString(2, PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ON_ERROR_MATCH)
                    Cmd2.ReDraw()
                    If DualArmMode = True Then Cmd2.SetBothArms()
                    System.Windows.Forms.Application.DoEvents()
                Next

                For k = 1 To 2
                    Cmd2 = PCDPP2.Commands.LastCommand
                    PCDPP2.Commands.InsertionPointAfter(Cmd2)
                    Cmd2 = PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    System.Windows.Forms.Application.DoEvents()
                Next

                ' Dual-arm programs get five commands that apply the next command to both arms.
                If DualArmMode = True Then
                    For k = 1 To 5
                        Cmd2 = PCDPP2.Commands.LastCommand
                        PCDPP2.Commands.InsertionPointAfter(Cmd2)
                        Cmd2 = PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_SET_NEXT_CMD_BOTHARMS, True)
                        Cmd2.ReDraw()
                        If DualArmMode = True Then Cmd2.SetBothArms()
                    Next
                End If

                For k = 1 To 2
                    Cmd2 = PCDPP2.Commands.LastCommand
                    PCDPP2.Commands.InsertionPointAfter(Cmd2)
                    Cmd2 = PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    System.Windows.Forms.Application.DoEvents()
                Next

                Cmd2 = Nothing

                ' A ScanConversionType of -1 turns on the scan autosave timer.
                If ScanConversionType = -1 Then
                    _ui.EnableScanAutoSaveTimer()
                End If

                ' The application and the UI check box now return to the user's visibility choice;
                ' both were forced to visible while the program was being built.
                PCDApp.Visible = IWantPCDMISVisible
                _ui.MarkPcdmisVisibleCheck(IWantPCDMISVisible)

                ReportProgress(100, "Laser part program created.")
                ResetProgress()

            Catch exp As Exception
                ' A caught error is reported to the UI and returns True, so the caller does not go
                ' on with a half-built program.
                _ui.ShowLoaderError("Form1 - OpenPartProgram2FullConversion()", exp.Message)
                Return True
            End Try

            Trace.WriteLine("PartProgramDestinationLoader.OpenFull - Done")

            ' False is reached only when every step above ran without an exception.
            Return False
        End Function

        ''' <summary>
        ''' Creates and opens a new laser compatible laser part program for the partial conversion
        ''' </summary>
        ''' <param name="ppName">Name of the laser part program to be created</param>
        ''' <param name="interfac">Laser interface type</param>
        ''' <returns>True if the part program already exists or the CONV_START label is missing, False otherwise</returns>
        Public Function OpenPartial(ByVal ppName As String, ByVal interfac As String) As Boolean Implements IPartProgramDestinationLoader.OpenPartial
            Trace.WriteLine("PartProgramDestinationLoader.OpenPartial - Entry")

            ReportProgress(0, "Creating laser part program (partial)...")
            Dim strFile As String = ""
            Dim iPos As Integer = 0
            ' Holds saved to-memory values at indexes 0..500, one per alignment selected from the
            ' source. A 502nd alignment would raise IndexOutOfRangeException, and because this
            ' method has no Try, that exception goes to the caller.
            Dim strAlign(500) As String   'CHANGE FOR MAXIMUM NESTED ALIGNMENTS
            Dim iAdjust As Integer = 0
            Dim CmdIter As PCDLRN.Command = Nothing
            Dim CmdNew As PCDLRN.Command = Nothing
            Dim i As Long = 0

            ' Same existence check as OpenFull. Unlike OpenFull, partial conversion is not
            ' disabled here, and automation errors are not caught in this method.
            strFile = Dir(ppName)

            If strFile <> "" Then
                _ui.ShowPartProgramAlreadyExists(strFile)
                Return True
            End If


            PCDPPs = PCDApp.PartPrograms
            PCDPPs.Add(ppName, PartProgram1Units, "OFFLINE", ProbeFileNameArm1)
            PCDPP2 = PCDApp.ActivePartProgram
            PCD_CW2 = PCDPP2.CadWindows.Item(1)
            PCD_EW2 = PCDPP2.EditWindow
            PCD_RW2 = PCDPP2.ReportWindow
            PCD_EW2.Visible = True
            PCD_CW2.Visible = True
            PCD_RW2.Visible = False

            ' CMDs1 is the source program's command list and CMDs2 the new program's; the
            ' selection, copy and restore loops below depend on both.
            CMDs1 = PCDPP1.Commands
            CMDs2 = PCDPP2.Commands

            _ui.MarkPcdmisVisibleCheck(True)
            If DualArmMode = True Then PCDPP2.ToggleMasterSlaveMode()

            ' The detector reads the new program's commands. CAxisPresent is overwritten, while
            ' PortableConversion can only be raised to True.
            Dim tipResult = _tipDetector.Detect(CMDs2)
            CAxisPresent = tipResult.CAxisPresent
            If tipResult.PortableConversion Then PortableConversion = True

            Dim iCnt As Integer
            For iCnt = 1 To CMDs2.Count
                CmdIter = CMDs2.Item(iCnt)
                ' As in OpenFull, the first command's ID is copied from the source program's first
                ' command.
                If iCnt = 1 Then CmdIter.ID = CMDs1.Item(1).ID
                If CmdIter.Type = PCDLRN.OBTYPE.PCD_LOAD_PROBE_COMMAND Then
                    ' The template's probe is switched to the arm-1 tactile file; the laser probe
                    ' file is added only after the pasted block.
                    CmdIter.LoadProbeCommand.FileName = ProbeFileNameArm1_Tactile
                End If
                ' Template tip commands get the non-C-axis IDs whatever CAxisPresent says. The
                ' C-axis ID is only used on the tip commands appended after the paste.
                If CmdIter.Type = PCDLRN.OBTYPE.PCD_TIP_COMMAND Then

                    If Not PortableConversion Then CmdIter.ActiveTipCommand.TipID = "T1A0B0"
                    If PortableConversion Then CmdIter.ActiveTipCommand.TipID = "TIP1"
                End If
                CmdIter.ReDraw()
            Next

            ' Appends after the template so the arm-2 tactile commands and, later, the pasted
            ' block follow it.
            CMDs2.InsertionPointAfter(CMDs2.LastCommand)

            ' In dual-arm mode, arm 2 gets tactile probe and tip commands ahead of the pasted
            ' block.
            If DualArmMode = True Then
                PCDPP2.CurrentArm = 2
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_LOAD_PROBE_COMMAND, True)
                CmdIter = PCDPP2.Commands.LastCommand
                CmdIter.LoadProbeCommand.FileName = ProbeFileNameArm2_Tactile

                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_TIP_COMMAND, True)
                CmdIter = PCDPP2.Commands.LastCommand
                CmdIter.ActiveTipCommand.TipID = "T1A0B0"
            End If

            ' Selection and copy work on PCDPP1's edit window, so the source program is made
            ' active first. PCDPP2 is reactivated before the paste.
            PCDApp.ActivePartProgram = PCDPP1

            Cmd1 = CMDs1.Item(3)
            ' Looks the label up by name; the result is Nothing when the source program has no
            ' CONV_START.
            LabelPartialCmd = CMDs1.Item("CONV_START")
            ' With no label, nothing has been copied. The new program is quit, the source program
            ' is reactivated with its edit window shown, PartialConversion is cleared, and the
            ' method returns True.
            If LabelPartialCmd Is Nothing Then
                _ui.ShowPartialConversionLabelMissing()
                PartialConversion = False
                PCDPP2.Quit()
                PCDApp.ActivePartProgram = PCDPP1
                PCD_EW1.Visible = True
                Return True
            End If
            PCD_EW1.CommandMode()
            iPos = 0
            ' Commands of Type 752, from index 3 up to the CONV_START label, have their expanded
            ' field set before selection begins; LabelPartialCmd must already be set for this
            ' call.
            ExpandAllCollapsedGroups(True)
            ReportProgress(20, "Selecting source commands up to CONV_START...")
            ' Progress example: with srcTotal = 200, i = 100 reports 20 + CInt(15) = 35. Reaching
            ' the label early leaves progress below 50 until the jump to 55 below.
            Dim srcTotal As Long = CMDs1.Count
            ' Index 3 is the start here, in ExpandAllCollapsedGroups and in the restore loop,
            ' so the first two commands are never selected or touched.
            For i = 3 To CMDs1.Count
                ' Each command is made current and then selected, which adds it to the selection
                ' in the source edit window.
                CmdIter = CMDs1.Item(i)
                CMDs1.SetCurrentCommand(CmdIter)
                ' Each alignment's to-memory value is saved in order, and the source is set to NO
                ' before copying. Only the pasted copy gets the saved values back; the
                ' source commands keep NO.
                If CmdIter.Type = PCDLRN.OBTYPE.PCD_ALIGNMENT Then
                    ' strAlign is filled in the order the alignments are met, and iPos ends as the
                    ' number of alignments saved.
                    InVal = CmdIter.GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_TO_MEMORY)
                    strAlign(iPos) = InVal
                    RetVal = CmdIter.PutText("NO", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_TO_MEMORY)
                    iPos += 1
                End If

                ' The command is selected before the label test below, so the CONV_START command
                ' itself is part of the copied block.
                PCD_EW1.SelectCommand()

                If srcTotal > 0 Then
                    ReportProgress(20 + CInt(30 * i / srcTotal), $"Selecting source command {i}/{srcTotal}")
                End If

                ' Selection stops at the first flow-control command whose label text equals
                ' CONV_START's label.
                If CmdIter.IsFlowControl Then
                    If CmdIter.FlowControlCommand.Label = LabelPartialCmd.FlowControlCommand.Label Then
                        Exit For
                    End If
                End If
            Next

            ReportProgress(55, "Copying selection to laser part program...")
            ' Copy, then reactivate the new program and move its insertion point to the end, so
            ' the paste lands after the template and arm-2 commands.
            PCD_EW1.CopySelectedToClipboard()
            PCDApp.ActivePartProgram = PCDPP2
            CMDs2.InsertionPointAfter(CMDs2.LastCommand)

            PCD_EW2.PasteFromClipboard()

            iAdjust = 0

            ReportProgress(65, "Restoring alignment commands in laser part program...")
            ' Saved values go back, in order, to the alignments met from index 3 in the new
            ' program. Example: two saved values A and B go to the first and second alignments
            ' found, and the loop then exits because iAdjust equals iPos (2). This relies on those
            ' alignments lining up with the ones saved from the source.
            For i = 3 To CMDs2.Count
                CmdIter = CMDs2.Item(i)
                If CmdIter.Type = PCDLRN.OBTYPE.PCD_ALIGNMENT Then

                    RetVal = CmdIter.PutText(strAlign(iAdjust), PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_TO_MEMORY)
                    iAdjust += 1
                    If iPos = iAdjust Then Exit For
                End If
            Next

            ReportProgress(75, "Writing probe / tip commands...")
            ' After the pasted block, arm 1 switches to the laser probe file and a tip chosen by
            ' CAxisPresent and then PortableConversion; both commands are tied to the master arm.
            CMDs2.InsertionPointAfter(CMDs2.LastCommand)
            PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_LOAD_PROBE_COMMAND, True)
            CmdNew = PCDPP2.Commands.LastCommand
            CmdNew.LoadProbeCommand.FileName = ProbeFileNameArm1
            CmdNew.SetMasterArm()
            System.Windows.Forms.Application.DoEvents()
            CMDs2.InsertionPointAfter(CMDs2.LastCommand)
            PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_TIP_COMMAND, True)
            CmdNew = PCDPP2.Commands.LastCommand
            If CAxisPresent Then
                CmdNew.ActiveTipCommand.TipID = "T1A0B0C0"
            Else
                If Not PortableConversion Then CmdNew.ActiveTipCommand.TipID = "T1A0B0"
                If PortableConversion Then CmdNew.ActiveTipCommand.TipID = "TIP1"
            End If
            CmdNew.SetMasterArm()
            System.Windows.Forms.Application.DoEvents()
            ' In dual-arm mode, arm 2 also switches to its laser probe file, with the slave arm
            ' set. Its tip has only the C-axis or non-C-axis choice and no portable branch.
            If DualArmMode = True Then
                CMDs2.InsertionPointAfter(CMDs2.LastCommand)
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_LOAD_PROBE_COMMAND, True)
                CmdNew = CMDs2.LastCommand
                CmdNew.SetSlaveArm()
                CmdNew = PCDPP2.Commands.LastCommand
                CmdNew.LoadProbeCommand.FileName = ProbeFileNameArm2
                CMDs2.InsertionPointAfter(CMDs2.LastCommand)
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_TIP_COMMAND, True)
                CmdNew = CMDs2.LastCommand
                If CAxisPresent Then
                    CmdNew.ActiveTipCommand.TipID = "T1A0B0C0"
                Else
                    CmdNew.ActiveTipCommand.TipID = "T1A0B0"
                End If
                CmdNew.SetSlaveArm()
                System.Windows.Forms.Application.DoEvents()

            End If


            ' The trailer matches OpenFull's in order, but these Adds do not move the insertion
            ' point first, and the comments are not redrawn.
            For i = 1 To 2
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                CmdNew.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                CmdNew.CommentCommand.Comment = "**"
                CmdNew.SetMasterArm()
                System.Windows.Forms.Application.DoEvents()
            Next

            PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
            CmdNew = PCDPP2.Commands.LastCommand
            CmdNew.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
            ' The header text differs from OpenFull's, so each variant can be told apart in the
            ' finished program.
            CmdNew.CommentCommand.Comment = "** LASER PARTPROGRAM CREATED BY TACTILE >>> CMS CONVERTER,  V." & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build
            CmdNew.SetMasterArm()
            System.Windows.Forms.Application.DoEvents()
            PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
            CmdNew = PCDPP2.Commands.LastCommand
            CmdNew.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
            CmdNew.CommentCommand.Comment = "** Conversion mode type = " & GlobalConversionType
            CmdNew.SetMasterArm()
            System.Windows.Forms.Application.DoEvents()
            ' Same type-1 and type-2 extra comments as in OpenFull.
            If GlobalConversionType = 1 Then
                _ui.AppendGlobalConversionType1Comments()
            ElseIf GlobalConversionType = 2 Then
                _ui.AppendGlobalConversionType2Comments()
            End If

            ReportProgress(90, "Writing trailing OnError / MoveSync commands...")
            For i = 1 To 2
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                CmdNew.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                CmdNew.CommentCommand.Comment = "**"
                CmdNew.SetMasterArm()
                System.Windows.Forms.Application.DoEvents()
            Next

            ' As in OpenFull, portable conversions skip acceleration, speed and specify-speed; the
            ' values are the same fixed ones.
            If PortableConversion = False Then
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_DEFINE_ACCELERATION_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                RetVal = CmdNew.PutText("150", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ACCELERATION)
                If DualArmMode = True Then CmdNew.SetBothArms()
                CmdNew.ReDraw()
                CmdNew = Nothing
            End If

            For i = 1 To 2
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                CmdNew.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                CmdNew.CommentCommand.Comment = "**"
                CmdNew.SetMasterArm()
                System.Windows.Forms.Application.DoEvents()
            Next
            If PortableConversion = False Then
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_DEFINE_SPEED_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                RetVal = CmdNew.PutText("5", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_TACTILE_SPEED)
                If DualArmMode = True Then CmdNew.SetBothArms()
                CmdNew.ReDraw()
                CmdNew = Nothing
            End If
            'Add SpecifySpeed command
            If PortableConversion = False Then
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_SPECIFY_SPEED_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                RetVal = CmdNew.PutText("15", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_MM_PER_SEC)
                ' The speed toggle is written as language-specific text, ON for EN and ACT for ES;
                ' any other language code leaves the field unchanged.
                If strPCDMISLanguage = "EN" Then RetVal = CmdNew.PutText("ON", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_TACT_SPEED_TIMES_MMS)
                If strPCDMISLanguage = "ES" Then RetVal = CmdNew.PutText("ACT", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_TACT_SPEED_TIMES_MMS)
                If DualArmMode = True Then CmdNew.SetBothArms()
                CmdNew.ReDraw()
                Cmd2 = Nothing
            End If

            For i = 1 To 2
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                CmdNew.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                CmdNew.CommentCommand.Comment = "**"
                CmdNew.SetMasterArm()
                System.Windows.Forms.Application.DoEvents()
            Next
            ' Five GOTO commands; only the on-error match text is set here, again by language:
            ' SKIP for EN, SALTAR for ES, nothing for any other code.
            For i = 1 To 5
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_GOTO_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                If strPCDMISLanguage = "ES" Then RetVal = CmdNew.PutText("SALTAR", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ON_ERROR_MATCH)
                If strPCDMISLanguage = "EN" Then RetVal = CmdNew.PutText("SKIP", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ON_ERROR_MATCH)
                If DualArmMode = True Then CmdNew.SetBothArms()
                System.Windows.Forms.Application.DoEvents()
            Next
            For i = 1 To 2
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                CmdNew.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                CmdNew.CommentCommand.Comment = "**"
                CmdNew.SetMasterArm()
                System.Windows.Forms.Application.DoEvents()
            Next
            ' Dual-arm programs again get five commands that apply the next command to both arms.
            If DualArmMode = True Then
                For i = 1 To 5
                    PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_SET_NEXT_CMD_BOTHARMS, True)
                    CmdNew = PCDPP2.Commands.LastCommand
                    If DualArmMode = True Then CmdNew.SetBothArms()
                Next
            End If
            For i = 1 To 2
                PCDPP2.Commands.Add(PCDLRN.OBTYPE.PCD_COMMENT_COMMAND, True)
                CmdNew = PCDPP2.Commands.LastCommand
                CmdNew.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.PCD_COMMENT_EXTERNAL_DOCUMENT
                CmdNew.CommentCommand.Comment = "**"
                CmdNew.SetMasterArm()
                System.Windows.Forms.Application.DoEvents()
                CmdNew.ReDraw()
            Next

            Cmd2 = Nothing
            CmdIter = Nothing
            CmdNew = Nothing
            ' Same autosave and visibility handling as at the end of OpenFull.
            If ScanConversionType = -1 Then
                _ui.EnableScanAutoSaveTimer()
            End If

            PCDApp.Visible = IWantPCDMISVisible
            _ui.MarkPcdmisVisibleCheck(IWantPCDMISVisible)

            ReportProgress(100, "Laser part program created.")
            ResetProgress()

            Trace.WriteLine("PartProgramDestinationLoader.OpenPartial - Done")

            ' False here means the partial program was fully built; any exception raised above
            ' goes to the caller rather than being reported through the UI bridge.
            Return False
        End Function

        ''' <summary>
        ''' Sets the expanded field on commands of Type 752 in the source program, starting at index
        ''' 3. When ToLabel is True, it stops after the command whose label matches CONV_START.
        ''' </summary>
        Private Sub ExpandAllCollapsedGroups(ByRef ToLabel As Boolean)
            Dim Cmd1 As PCDLRN.Command
            Dim i As Long
            ' The local Cmd1 declared above shadows the shared Cmd1, so this loop leaves the
            ' shared reference unchanged.
            For i = 3 To CMDs1.Count
                Cmd1 = CMDs1.Item(i)
                ' The yes word depends on strPCDMISLanguage, YES for EN and SI for ES; with any
                ' other code these commands are left unchanged.
                If Cmd1.Type = 752 Then
                    If strPCDMISLanguage = "EN" Then RetVal = Cmd1.PutText("YES", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_EXPANDED)
                    If strPCDMISLanguage = "ES" Then RetVal = Cmd1.PutText("SI", PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_EXPANDED)
                End If

                ' LabelPartialCmd is read only when ToLabel is True and the command is flow
                ' control. With ToLabel False, the loop runs to the last command and never touches
                ' the label.
                If Cmd1.IsFlowControl And ToLabel Then
                    If Cmd1.FlowControlCommand.Label = LabelPartialCmd.FlowControlCommand.Label Then Exit For
                End If
            Next i
        End Sub

    End Class
End Namespace
