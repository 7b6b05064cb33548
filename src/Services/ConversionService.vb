' Runs one full conversion from the source part program PCDPP1 into the target part program
' PCDPP2. After a preflight check it writes a block of header comments into the target. For scan
' conversion type 2 it first gathers every source scan and may build the point cloud before the
' main loop. The loop walks the source commands in order, sets the target arm and offers each
' command to TryHandleCommandAsync. Otherwise it dispatches on the numeric command type, either
' copying chosen fields inline or calling a Caso* method. Class fields such as Cmd1, Cmd2, CMDs1,
' CMDs2, Counter and the scan flags carry state between the loop and those methods, and progress
' goes to the IProgress sink and the diagnostics log.
Imports System.Threading
Imports PCDLRN
Imports LaserConverter.Models.Localization
Imports LaserConverter.Models

Namespace Services
Partial Public NotInheritable Class ConversionService
    Implements IConversionService

    ' ================================================================
    '  Main conversion: copies every command of the source part program
    '  into the target part program and reports the progress.
    ' ================================================================
    Private Async Function RunAsyncCore(progress As IProgress(Of ConversionProgress), Optional ct As CancellationToken = Nothing) As Task
        ' Any exception from the preflight, header, loop or completion steps is caught below and
        ' shown through the UI bridge, and the Finally clears the run context whichever way the
        ' block ends.
        Try
            Dim StartTime As String = ""
            Dim TipID As String = ""
            Dim FieldContent As String = ""
            ' Shared counter for the small For loops that copy indexed fields; it is a Long, so
            ' each GetText and PutText call narrows it with CInt.
            Dim i As Long = 0
            ' Makes the CONV_START search for a partial conversion run only once per run, on the
            ' first loop iteration.
            Dim FoundPartialCommand As Boolean = False
            ' Holds the host window's visibility around the type 19 add so it can be put back
            ' afterwards.
            Dim PCDAppVisible As Boolean = False
            ' Loop index over the source commands, declared outside the loop because the
            ' partial-conversion search advances it by hand and the completion summary reads its
            ' final value.
            Dim CmdIndex As Long = 0
            Dim percent As Integer

            ' The preflight runs before anything in the target is touched. On failure the host is
            ' made visible, the UI is restored and the source program is made active again, and
            ' the method returns without a log header or any new command.
            Dim preflightResult As ConversionPreflightResult = _preflight.Validate()
            If Not preflightResult.IsValid Then
                _uiBridge.ShowPreflightError(preflightResult.ErrorMessage)
                PCDApp.Visible = True
                _uiBridge.RestoreUiAfterPreflightFailure()
                PCDApp.ActivePartProgram = PCDPP1
                Return
            End If

            ' Applies the user's visibility choice to the host and mirrors it in the UI check box,
            ' so the two agree for the whole run.
            _lifecycle.SetVisible(IWantPCDMISVisible)
            _uiBridge.SetPcdmisVisibleCheck(IWantPCDMISVisible)

            ' RunProgress is set right after this, so the scan search and handlers can report
            ' through the same sink as this method.
            _uiBridge.MarkConversionStarting()
            ' The scan steps in Procedures report through the same progress.
            RunProgress = progress

            ' These fields hold the two command collections for the rest of the run; the source
            ' count read below fixes the denominator of every percent value.
            CMDs1 = PCDPP1.Commands
            CMDs2 = PCDPP2.Commands

            ' With zero source commands the main loop body never runs, so no percent is ever
            ' divided by TotalCommands.
            TotalCommands = CMDs1.Count
            ' Counter starts at 1 and rises once per processed source command; types 1 to 5 need
            ' it above 2 and type 19 needs it above 3 before they produce anything.
            Counter = 1
            ' The first report resets the bar to 0 % before any target command exists.
            progress?.Report(New ConversionProgress() With {
                .Percent = 0,
                .ProgressText = LocalizedResource.LookupFormat("Status_Progress_Format", "{0} % done.", 0),
                .StatusText = "Starting conversion....."
            })
            ' When the host window is hidden, the target program is made active before commands
            ' are added to it.
            If PCDApp.Visible = False Then
                PCDPP2.Activate()
            End If


            ' Task.Yield returns control to the caller's context so pending UI work, such as the
            ' report above, can run. The same call appears before nearly every step of the run.
            Await Task.Yield()

            ' BeginRun supplies the start time for the log header and the run context used for
            ' every elapsed-time text. It is also kept in _currentRunContext until the Finally
            ' clears it.
            Dim runContext = _clock.BeginRun()
            _currentRunContext = runContext
            StartTime = runContext.FormattedStartTime
            progress?.Report(New ConversionProgress() With {.StartTimeText = runContext.StartTimeLabel})

            ' The target name in the log header depends on GlobalConversionType: 1 and 2 each pick
            ' their own name, and any other value gives an empty name.
            Dim LaserPPName As String = If(GlobalConversionType = 1, LaserPPNameMode1, If(GlobalConversionType = 2, LaserPPNameMode2, String.Empty))
            ' The log header is written before the diagnostics run starts, so the header sits
            ' first in the log file.
            _logWriter.WriteHeader(ConversionLogFileName, _uiBridge.ApplicationTitle, SourcePPName, LaserPPName, StartTime)
            _diagnostics.BeginRun(ConversionLogFileName)


            ' Visibility is applied a second time, just before the scan search and the header
            ' comments.
            _lifecycle.SetVisible(IWantPCDMISVisible)
            ' Scan conversion type 2 needs every source scan known before the loop, so the search
            ' and the scan header comments come first.
            If ScanConversionType = 2 Then
                '******************SEARCH FOR SCANS VECTOR******************
                progress?.Report(New ConversionProgress() With {.StatusText = "Scan conv. type = Scans + Surface points. Searching for SCANS. PLEASE BE PATIENT!!!"})
                Await Task.Yield()
                ' Fills the global scan arrays named below from the whole source program.
                ' ThereAreScanCommands, which is read next, decides which header branch is taken.
                Await SearchAllThePartprogramForScans()
                '(GLOBALs: ScanName(), ScanCommand(),ScanCmdCounter())

                CMDs2.InsertionPointAfter(CMDs2.LastCommand)
                ' Each header comment uses the same steps: add a comment command, take it back as
                ' LastCommand, set comment type 3 and its text, then call SetMasterArm.
                PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                Cmd2 = CMDs2.LastCommand
                Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                Cmd2.CommentCommand.Comment = "**"
                Cmd2.SetMasterArm()
                PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                Cmd2 = CMDs2.LastCommand
                Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                Cmd2.CommentCommand.Comment = "**"
                Cmd2.SetMasterArm()
                Await Task.Yield()

                '****WRITING COMMENTS WITH INFORMATION OF THE SCANS***** COMMENTS LOCATED ON THE TOP OF THE OUTPUT PART PROGRAM
                PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                Cmd2 = CMDs2.LastCommand
                Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                Cmd2.CommentCommand.Comment = "Convert Scans to Scans + Surface points selected"
                Cmd2.SetMasterArm()
                ' The chosen mode is also written to the diagnostics log, so the log and the
                ' target program describe the run the same way.
                _diagnostics.RecordInfo("Convert Scans to Scans + Surface points selected")

                If ThereAreScanCommands Then
                    ' Only GlobalConversionType 1 and 2 add a line describing where the scans go;
                    ' any other value adds none here.
                    If GlobalConversionType = 1 Then
                        'Convertirá todas los scans al principio del partprogram 2 (Caso general)
                        PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2 = CMDs2.LastCommand
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "All the scans as scans are located on the top of the partprogram"
                        _diagnostics.RecordInfo("All the scans as scans are located on the top of the partprogram")
                        _diagnostics.RecordInfo("#")
                    ElseIf GlobalConversionType = 2 Then 'Mismo estructura partprogram 1
                        PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2 = CMDs2.LastCommand
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "All the scans are located following the logic partprogram structure"
                        _diagnostics.RecordInfo("All the scans are located following the logic partprogram structure")
                        _diagnostics.RecordInfo("#")

                    End If
                    ' This applies to the mode comment just added. If neither mode matched, Cmd2
                    ' still holds the "Convert Scans" comment and SetMasterArm runs on it again.
                    Cmd2.SetMasterArm()
                    PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2 = CMDs2.LastCommand
                    Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2 = CMDs2.LastCommand
                    Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()

                    ' Only mode 1 builds the point cloud and writes every scan at the top. The
                    ' block is closed by three "**" comments, an end marker and three more "**"
                    ' comments.
                    If ThereAreScanCommands And GlobalConversionType = 1 Then
                        ' CreateNewPointCloud is raised right before each CasoPointCloud call in
                        ' this header section.
                        CreateNewPointCloud = True
                        Await CasoPointCloud()
                        Await CreateAllTheScansAsScansOnTheTop()
                        For i = 1 To 3
                            PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                            Cmd2 = CMDs2.LastCommand
                            Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                            Cmd2.CommentCommand.Comment = "**"
                            Cmd2.SetMasterArm()
                        Next i
                        PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2 = CMDs2.LastCommand
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "End of scans on the top of the partprogram "
                        Cmd2.SetMasterArm()
                        For i = 1 To 3
                            PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                            Cmd2 = CMDs2.LastCommand
                            Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                            Cmd2.CommentCommand.Comment = "**"
                            Cmd2.SetMasterArm()
                        Next i
                    End If
                Else
                    ' When no scans are found, a comment is left in the target and a warning goes
                    ' to the log; the main loop still runs normally afterwards.
                    PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                    Cmd2 = CMDs2.LastCommand
                    Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                    Cmd2.CommentCommand.Comment = "No scans have been found in the source partprogram"
                    Cmd2.SetMasterArm()
                    _diagnostics.RecordWarning("WARNING: Convert Scans to Scans + Surface points selected but NO SCANS have been found in the source part program." & vbCrLf & "NO SCANS have been converted.")
                    Await Task.Yield()
                End If

                ' Mode 2 only builds the point cloud here. Its scans are created later, where the
                ' main loop meets types 211 and 214.
                If GlobalConversionType = 2 And ScanConversionType = 2 And ThereAreScanCommands Then
                    CreateNewPointCloud = True
                    Await CasoPointCloud()
                End If


            End If


            ' Two "**" comments always close the header, whether or not scan type 2 ran.
            PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
            Cmd2.CommentCommand.Comment = "**"
            Cmd2.SetMasterArm()

            PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
            Cmd2 = CMDs2.LastCommand
            Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
            Cmd2.CommentCommand.Comment = "**"
            Cmd2.SetMasterArm()
            ' Moves the insertion point to the end of the target, so the first converted command
            ' follows the header.
            CMDs2.InsertionPointAfter(CMDs2.LastCommand)


            ' Resets the bar to 0 after the header steps and before the per-command reports begin.
            progress?.Report(New ConversionProgress() With {.Percent = 0})

            _diagnostics.RecordInfo("#")
            ' The loop start, the source command count and the loop end are logged between "#"
            ' separator lines.
            _diagnostics.RecordInfo("Main conversion loop START - " & CMDs1.Count & " source commands")
            _diagnostics.RecordInfo("#")

            ' Cmd2 still holds the last header comment; the shared tail of the first command must
            ' not mark, redraw or report it.
            Cmd2 = Nothing
            ' Visits the source commands from 1 to Count. The partial-conversion search can
            ' advance CmdIndex inside the body, so fewer iterations may run than there are
            ' commands.
            For CmdIndex = 1 To CMDs1.Count

                '**MOVE THE CURRENT POSITION OF THE VECTOR OF COMMANDS**
                Cmd1 = CMDs1.Item(CmdIndex)

                '**CHECK IF THE CONVERSION SHOULD BE PARTIAL(START COMMAND) or TOTAL **
                If PartialConversion And Not FoundPartialCommand Then
                    ' With PartialConversion on, every source command is skipped up to and
                    ' including the flow-control command whose label matches the command with ID
                    ' "CONV_START". Conversion then resumes at the command after it.
                    LabelPartialCmd = CMDs1.Item("CONV_START")
                    Do

                        ' Labels are compared only when both commands are flow-control commands;
                        ' any other command is skipped without a comparison.
                        If LabelPartialCmd.IsFlowControl And Cmd1.IsFlowControl Then
                            If LabelPartialCmd.FlowControlCommand.Label = Cmd1.FlowControlCommand.Label Then
                                Exit Do
                            End If
                        End If


                        ' Skipped commands still move the bar; for example, CmdIndex 50 of 200
                        ' gives Round(0.25, 2) * 100 = 25 %.
                        CmdIndex = CmdIndex + 1
                        Cmd1 = CMDs1.Item(CmdIndex)
                        percent = CInt(Math.Round(CmdIndex / TotalCommands, 2) * 100)
                        CurrentTime = Now
                        progress?.Report(New ConversionProgress() With {
                            .Percent = percent,
                            .ElapsedText = LocalizedResource.LookupFormat("Status_Elapsed_Format", "Elapsed time: {0}", _clock.FormatElapsed(runContext, CurrentTime, False))
                        })
                        Await Task.Yield()
                        _uiBridge.TickElapsedDisplay()
                    Loop
                    ' Steps past the matching label command itself, so the label is never copied
                    ' to the target.
                    CmdIndex = CmdIndex + 1
                    Cmd1 = CMDs1.Item(CmdIndex)
                    ' Marks the search as done, so later iterations go straight to arm selection.
                    FoundPartialCommand = True
                End If
                If Debugger.IsAttached AndAlso String.Equals(Cmd1.ID, "A3") Then Debugger.Break()
                ' ****Select the arm of the target part program according to the source command****
                If (Cmd1) IsNot Nothing Then
                    If Cmd1.BothArms = False Then
                        If Cmd1.SlaveArm = True Then
                            If PCDPP2.CurrentArm = 1 Then
                                PCDPP2.CurrentArm = 2
                            End If
                        Else
                            If PCDPP2.CurrentArm = 2 Then
                                PCDPP2.CurrentArm = 1
                            End If
                        End If

                    End If
                End If

                ' TryHandleCommandAsync gets the first chance, with options built from the
                ' globals. When it returns True, the Select is skipped and control jumps to the
                ' shared tail at NextComand.
                Dim handlerResult As Boolean = Await TryHandleCommandAsync(Cmd1, Counter, ConversionOptions.FromGlobals())
                If handlerResult Then GoTo NextComand

                ' Dispatches on the numeric type. Some types are copied inline by adding a command
                ' of the same type and copying chosen field texts, others go to Caso* methods,
                ' empty cases add nothing, and unknown types fall to Case Else.
                Select Case CInt(Cmd1.Type)

                    Case 1, 2, 3, 4, 5
                        Await Task.Yield()
                        ' Types 1 to 5 are only handled from the third source command on, so the
                        ' first two create nothing in the target.
                        If Counter > 2 Then
                            Await CasoAlignment1()
                        End If

                    Case 6
                        Await Task.Yield()
                        CasoAlignmentRotateOffset()

                    Case 9
                        Await Task.Yield()
                        ' Inline copies add a target command of the source's type at the insertion
                        ' point, then copy each listed field text by its field type code and
                        ' index.
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(152, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(152, ENUM_FIELD_TYPES), 0)
                        FieldContent = Cmd1.GetText(CType(151, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(151, ENUM_FIELD_TYPES), 0)

                    Case 10
                        Await Task.Yield()
                        CasoRecallAlign()

                    Case 11
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        ' Copies field type 3 at indices 1 and 2.
                        FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 1)
                        Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), 1)
                        FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 2)
                        Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), 2)

                    Case 12
                        Await Task.Yield()
                        Await CasoIterativeAlign()

                    Case 13, 15, 17
                        Await Task.Yield()
                        Await CasoBestFit()

                    Case 14
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        ' Copies field types 132 and 3 for indices 1 and 2, in that order for each
                        ' index.
                        For i = 1 To 2
                            FieldContent = Cmd1.GetText(CType(132, ENUM_FIELD_TYPES), CInt(i))
                            Cmd2.PutText(FieldContent, CType(132, ENUM_FIELD_TYPES), CInt(i))
                            FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(i))
                            Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), CInt(i))
                        Next i

                    Case 16
                        Await Task.Yield()
                        Await CasoPointcloudAlign()

                    Case 19
                        Await Task.Yield()
                        ' When IterativeJustCreated is set and the host is hidden, the host is
                        ' shown only while the command is added and then returns to its previous
                        ' state. The add happens only after the third command, and
                        ' IterativeJustCreated is cleared in every case.
                        PCDAppVisible = PCDApp.Visible
                        If IterativeJustCreated And Not PCDAppVisible Then
                            PCDApp.Visible = True
                        End If
                        If Counter > 3 Then
                            PCDPP2.Commands.Add(Cmd1.Type, True)
                        End If
                        If IterativeJustCreated Then
                            PCDApp.Visible = PCDAppVisible
                        End If
                        IterativeJustCreated = False

                    Case 21
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(154, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(154, ENUM_FIELD_TYPES), 0)

                    Case 22
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        ' Copies field type 3 at indices 1 to 3, then field 152 at index 1.
                        For i = 1 To 3
                            FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(i))
                            Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), CInt(i))
                            Await Task.Yield()
                        Next i
                        FieldContent = Cmd1.GetText(CType(152, ENUM_FIELD_TYPES), 1)
                        Cmd2.PutText(FieldContent, CType(152, ENUM_FIELD_TYPES), 1)

                    Case 38
                        Await Task.Yield()
                        Await CasoConstructedFeatures()

                    Case 45, 46, 47, 99, 100, 101, 102, 168
                        ' Modal commands are only transferred when machine motions are converted
                        If ConvertMachineMotion AndAlso ((Not (Cmd1.Type = 100)) And (Not (Cmd1.Type = 101)) And (Not (Cmd1.Type = 102))) Then
                            Await Task.Yield()
                            PCDPP2.Commands.Add(Cmd1.Type, True)
                            Cmd2 = CMDs2.LastCommand
                            Cmd2.ModalCommand.Speed = Cmd1.ModalCommand.Speed
                            Cmd2.ModalCommand.DISTANCE = Cmd1.ModalCommand.DISTANCE
                            Cmd2.ModalCommand.Distance2 = Cmd1.ModalCommand.Distance2
                            Cmd2.ModalCommand.[On] = Cmd1.ModalCommand.[On]
                        End If

                    Case 49
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(95, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(95, ENUM_FIELD_TYPES), 0)

                    Case 50
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        ' For type 50 only the ID is carried over.
                        Cmd2.ID = Cmd1.ID

                    Case 51
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), 0)

                    Case 60
                        Await Task.Yield()
                        ' Tip commands are copied only when tools are converted and the conversion
                        ' is not portable. Every "T1" to "T5" substring is removed from the source
                        ' TipID, "T1" is put in front and "C0" added when a C axis is present, so
                        ' "T2A0B90" becomes "T1A0B90" or "T1A0B90C0".
                        If ConvertTools And Not PortableConversion Then
                            PCDPP2.Commands.Add(Cmd1.Type, True)
                            Cmd2 = CMDs2.LastCommand
                            TipID = Cmd1.ActiveTipCommand.TipID
                            TipID = Replace(TipID, "T1", "")
                            TipID = Replace(TipID, "T2", "")
                            TipID = Replace(TipID, "T3", "")
                            TipID = Replace(TipID, "T4", "")
                            TipID = Replace(TipID, "T5", "")
                            If CAxisPresent = True Then
                                Cmd2.ActiveTipCommand.TipID = "T1" + TipID + "C0"
                            Else
                                Cmd2.ActiveTipCommand.TipID = "T1" + TipID
                            End If
                        End If

                    Case 61
                        Await Task.Yield()
                        ' Type 61 is not copied. It becomes three comments, and the middle one
                        ' names the probe file of the source command.
                        PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2 = CMDs2.LastCommand
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "**"

                        PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Await Task.Yield()
                        Cmd2 = CMDs2.LastCommand
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "LOADPROBE COMMAND Ignored. Probe file name:  " & Cmd1.LoadProbeCommand.FileName
                        PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2 = CMDs2.LastCommand
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "**"

                    Case 62
                        Await Task.Yield()
                        Await CasoThermalComp()

                    Case 70
                        Await Task.Yield()
                        Await CasoLoopStart()

                    Case 71
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)

                    Case 72
                        Await Task.Yield()
                        ' Type 72 with the ID "CLOUD", in any case and with surrounding spaces,
                        ' goes to the point-cloud method. Other type 72 commands are copied with
                        ' the spaces in field 2 turned into underscores, so "MY LABEL" becomes
                        ' "MY_LABEL".
                        If UCase(Trim(Cmd1.ID)) = "CLOUD" Then 'PUNTOS DE LA NUBE DE PUNTOS.
                            Await CasoPointCloud()
                        Else
                            PCDPP2.Commands.Add(Cmd1.Type, True)
                            Cmd2 = CMDs2.LastCommand
                            FieldContent = Cmd1.GetText(CType(2, ENUM_FIELD_TYPES), 0)
                            FieldContent = Replace(FieldContent, " ", "_")
                            Cmd2.PutText(FieldContent, CType(2, ENUM_FIELD_TYPES), 0)
                        End If

                    Case 73, 74
                        Await Task.Yield()
                        Await CasoControlPairs()

                    Case 75
                        Await Task.Yield()
                        Await CasoStartSub()

                    Case 76
                        Await Task.Yield()
                        Await CasoCallSub()

                    Case 77
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(134, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(134, ENUM_FIELD_TYPES), 0)

                    ' Types in empty cases, here and further down, add nothing to the target; only
                    ' the shared tail runs for them, with Cmd2 still Nothing.
                    Case 78, 95

                    Case 96
                        Await Task.Yield()
                        Await CasoFileManagement()

                    Case 97
                        Await Task.Yield()
                        Await CasoDMISFile()

                    Case 103

                    Case 104, 105, 106, 107, 108, 109
                        Await Task.Yield()
                        Await CasoContacts()

                    Case 110, 111

                    Case 112
                        Await Task.Yield()
                        Await CasoAcceleration()

                    Case 113, 114, 115, 116, 117, 119, 120, 123, 130, 140, 141, 143, 144, 150, 151, 154, 162, 163,
                        153, 155, 156, 157, 158, 159, 160, 161

                    Case 169
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand

                    Case 170
                        Await Task.Yield()
                        Await CasoComments()

                    Case 171
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(227, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(227, ENUM_FIELD_TYPES), 0)

                    Case 172
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(226, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(226, ENUM_FIELD_TYPES), 0)
                        FieldContent = Cmd1.GetText(CType(355, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(355, ENUM_FIELD_TYPES), 0)

                    Case 175
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(256, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(256, ENUM_FIELD_TYPES), 0)
                        FieldContent = Cmd1.GetText(CType(245, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(245, ENUM_FIELD_TYPES), 0)

                    Case 176
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        ' Copies field type 3 from index 1 up to the first empty text, at most
                        ' 1000 entries.
                        For i = 1 To 1000
                            FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(i))
                            If FieldContent = "" Then Exit For
                            Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), CInt(i))
                        Next i

                    Case 179
                        Await Task.Yield()
                        Await CasoTableFormat()

                    Case 180
                        Await Task.Yield()
                        Await CasoDimensionFormat()

                    Case 182
                        Await Task.Yield()
                        Await CasoDimensionInfo()

                    Case 183
                        Await Task.Yield()
                        Await CasoPointInfo()

                    Case 184
                        Await Task.Yield()
                        ' Version numbers of 9 or lower use the handler method; higher ones use
                        ' CasoCopyPaste_1.
                        If PCDMIS_Version(0).dblVersionNumber <= 9 Then
                            Await CasoFeatureControlFrame()
                        Else
                            CasoCopyPaste_1()
                        End If

                    Case 189
                        Await Task.Yield()
                        Await CasoXMLStats()

                    Case 190
                        Await Task.Yield()
                        Await CasoStats()

                    Case 191
                        Await Task.Yield()
                        Await CasoTraceField()

                    Case 192
                        Await Task.Yield()
                        Await CasoReadPoint()

                    Case 193
                        Await Task.Yield()
                        Await CasoGapRetrolinear()

                    Case 194
                        Await Task.Yield()
                        Await CasoGapRetrolinear()

                    Case 195
                        Await Task.Yield()
                        Await CasoAssign()

                    Case 196
                        Await Task.Yield()
                        Await CasoPositiveReport()

                    Case 200
                        Await Task.Yield()
                        Await CasoMeasuredTorus()

                    Case 202, 203, 205, 206, 208, 209
                        Await Task.Yield()
                        Await CasoRoundFeaturesFromMeasured()

                    Case 204, 207, 210
                        Await Task.Yield()
                        Await CasoMeasuredPlaneLineSet()

                    Case 211
                        Await Task.Yield()
                        ' Type 211 first makes sure the point cloud exists under scan type 2, then
                        ' stores its ID as ScanName. What follows depends on ScanConversionType.
                        If PointCloudCreated = False And ScanConversionType = 2 Then
                            Await CasoPointCloud()
                        End If
                        ScanName = Cmd1.ID

                        If ScanConversionType = 1 Then
                            ' Scan type 1 only opens the scan here: ConvertingScan is set and the
                            ' thickness is read from field 77 at index 1. Later type 214 commands
                            ' then build the points.
                            ConvertingScan = True
                            ScanThiknessValue = Cmd1.GetText(CType(77, ENUM_FIELD_TYPES), 1)
                        ElseIf ScanConversionType = 0 Then
                            'GENERAL CASE CONVERT SCANS TO SCANS
                            If ScanName = "" Then 'No existe Scan Command
                            Else  'si tiene existe Scan command ScanName = SC00001 Por ejemplo.
                                ' Under scan type 0 an empty ID creates nothing, and any other ID
                                ' is converted by CasoScanToGeneric.
                                Await CasoScanToGeneric()
                            End If
                        ElseIf ScanConversionType = 2 And ConvertMachineMotion Then
                            Dim TotalMemScans As Integer
                            Dim ScanCmdNumbeOnGlobalScanVector As Integer
                            Dim ScanAddCounter As Integer
                            ' Cmd3, TotalMemScans and the start index are passed to
                            ' IdentifyScanToCreate, a header is written, and then TotalMemScans
                            ' stored entries are created from the start index on; a start of 4
                            ' with a count of 3 creates entries 4, 5 and 6.
                            IdentifyScanToCreate(Cmd3, TotalMemScans, ScanCmdNumbeOnGlobalScanVector)
                            Await CreateScanAsScan_Header(Cmd3)
                            For ScanAddCounter = ScanCmdNumbeOnGlobalScanVector To TotalMemScans + ScanCmdNumbeOnGlobalScanVector - 1
                                Await CreateBasicScanAsScan(ScanCommand(ScanAddCounter))
                            Next

                            ' After the For loop, ScanAddCounter is one past the last entry
                            ' created (7 in that example), and that entry's EndMeasureCommand
                            ' value decides whether a type 213 command is added.
                            If EndMeasureCommand(ScanAddCounter) Then
                                PCDPP2.Commands.Add(CType(213, OBTYPE), True)
                            End If
                        End If

                    Case 213
                        Await Task.Yield()
                        Await CasoEndMeasure() 'A PARTIR DE LA VERSION 9 DE PCDMIS ES OBLIGATORIO EL COMANDO ENDMEASURECOMMAND.

                    Case 214
                        Await Task.Yield()
                        If PointCloudCreated = False And ScanConversionType = 2 Then
                            Await CasoPointCloud()
                        End If
                        ' ScanName is only replaced when no scan is open and the ID is not empty,
                        ' so an open scan keeps its name.
                        If ConvertingScan = False And Not Cmd1.ID = "" Then
                            ScanName = Cmd1.ID 'asigna el identificador del scan.
                        End If

                        ' Scan type 1 with a scan already open converts this command, then creates
                        ' all the collected basic-scan points.
                        If ConvertingScan = True And ScanConversionType = 1 Then
                            Await CasoMeasuredPlaneLineSet()
                            Await CreateAllThePointsOfBasicScans()
                        ElseIf ScanConversionType = 1 Then
                            ConvertingScan = True
                            'Ensures that the actual point is not processed as a member point of a Basic Scan
                            'When The SCAN TO COMMAND IS FOUND WITHOUT A PRECEDING SCAN COMMAND.
                            ThisIsABasicScanAlone = True
                            ' The two flags are raised only around the two calls below and cleared
                            ' afterwards; the thickness comes from field 77 at index 1000001.
                            ScanThiknessValue = Cmd1.GetText(CType(77, ENUM_FIELD_TYPES), 1000001)
                            Await CasoMeasuredPlaneLineSet()
                            Await CreateAllThePointsOfBasicScans()
                            ConvertingScan = False
                            ThisIsABasicScanAlone = False
                        ElseIf ScanConversionType = 0 Then
                            ScanName = Cmd1.ID
                            ' Under scan type 0 an empty ID creates nothing, and any other ID is
                            ' converted by CasoScanToGeneric.
                            If ScanName = "" Then
                            Else
                                Await CasoScanToGeneric()
                            End If
                        ElseIf ScanConversionType = 2 Then
                            ' Under scan type 2 with GlobalConversionType 2, a command with an ID
                            ' gets its own scan created in place, with a header before it and a
                            ' type 213 command after it, before its points are built.
                            If GlobalConversionType = 2 AndAlso Not Cmd1.ID = "" Then
                                Dim TotalMemScans As Integer
                                Dim ScanCmdNumbeOnGlobalScanVector As Integer
                                IdentifyScanToCreate(Cmd3, TotalMemScans, ScanCmdNumbeOnGlobalScanVector)
                                ThisIsABasicScanAlone = True
                                Await CreateScanAsScan_Header(Cmd3)
                                Await CreateBasicScanAsScan(Cmd3)
                                ThisIsABasicScanAlone = False
                                CMDs2.Add(CType(213, OBTYPE), True)
                                Cmd2 = CMDs2.LastCommand
                            End If
                            ConvertingScan = True
                            ' While the points are built, ThisIsABasicScanAlone follows whether
                            ' the command has an ID.
                            If Cmd1.ID = "" Then
                                ThisIsABasicScanAlone = False
                            Else
                                ThisIsABasicScanAlone = True
                            End If
                            ScanThiknessValue = Cmd1.GetText(CType(77, ENUM_FIELD_TYPES), 1000001)
                            Await CasoMeasuredPlaneLineSet()
                            Await CreateAllThePointsOfBasicScans()

                            ConvertingScan = False
                        End If

                    Case 215, 231, 233, 262

                    Case 505 To 596, 598
                        Await Task.Yield()
                        ' Types 505 to 596 and 598 use the handler method on version 9 or lower,
                        ' or when the source has more than 7000 commands; for example, 8000
                        ' commands on a higher version still use the handler. Otherwise the
                        ' copy-paste path is used.
                        If PCDMIS_Version(0).dblVersionNumber <= 9 Or CMDs1.Count > 7000 Then
                            Await CasoConstructedFeatures()
                        Else
                            CasoCopyPaste_1()
                        End If

                    Case 597
                        Await Task.Yield()
                        ' Type 597 has its own handler method.
                        Await CasoGenericFeature()

                    Case 201, 602, 603
                        Await Task.Yield()
                        ' Types 201, 602 and 603 share one point method.
                        Await CasoPoints()

                    Case 604
                        Await Task.Yield()
                        Await CasoEdgePoints()

                    Case 605, 606, 607, 622
                        Await Task.Yield()
                        ' Types 605, 606, 607 and 622 share one method.
                        Await CasoRarePoints()

                    Case 612, 613, 615, 616, 621
                        Await Task.Yield()
                        ' Types 612, 613, 615, 616 and 621 share one method.
                        Await CasoRoundFeatures()

                    Case 614, 617
                        Await Task.Yield()
                        ' Types 614 and 617 run two methods in turn: CasoMeasuredPlaneLineSet
                        ' first, then CasoPlaneLine.
                        Await CasoMeasuredPlaneLineSet()
                        Await CasoPlaneLine()

                    Case 618, 619
                        Await Task.Yield()
                        ' Types 618 and 619 share one method.
                        Await CasoSlots()

                    Case 627
                        Await Task.Yield()
                        Await CasoPolygon()

                    Case 702
                        Await Task.Yield()
                        Await CasoDisplayMetafile()

                    Case 750
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand

                    Case 751
                        Await Task.Yield()
                        ' Type 751 goes to CasoPrintCommand.
                        Await CasoPrintCommand()

                    Case 752, 753
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        ' Types 752 and 753 copy the ID and field 141 at index 0.
                        Cmd2.ID = Cmd1.ID
                        FieldContent = Cmd1.GetText(CType(141, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(141, ENUM_FIELD_TYPES), 0)

                    Case 900
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        FieldContent = Cmd1.GetText(CType(285, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(285, ENUM_FIELD_TYPES), 0)

                    Case 901
                        Await Task.Yield()
                        ' InvalMemory holds the text copied just before. Copying stops at the
                        ' first empty text or the first text equal to the one before it, at most
                        ' five entries; "A", "B", "B" copies two.
                        InvalMemory = ""
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        For i = 1 To 5
                            FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(i))
                            If FieldContent = "" Or FieldContent = InvalMemory Then Exit For
                            InvalMemory = FieldContent
                            Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), CInt(i))
                        Next i

                    Case 1000, 1200
                        Await Task.Yield()
                        ' Types 1000 and 1200 both go to CasoDimensionStart.
                        Await CasoDimensionStart()

                    Case 1001, 1201
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand

                    Case 1002 To 1020, 1101 To 1104, 1108, 1109, 1113, 1202 To 1219, 1301
                        Await Task.Yield()
                        ' These dimension type ranges share CasoGeneralDimensions.
                        Await CasoGeneralDimensions()

                    Case 1106, 1107
                        Await Task.Yield()
                        ' Types 1106 and 1107 go to CasoDistances.
                        Await CasoDistances()

                    Case 1105, 1118
                        Await Task.Yield()
                        ' Types 1105 and 1118 go to CasoDimensionProfile.
                        Await CasoDimensionProfile()

                    Case 1299
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        ' Copies the ID, then field 3 and field 2 at index 0.
                        Cmd2.ID = Cmd1.ID
                        FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), 0)
                        FieldContent = Cmd1.GetText(CType(2, ENUM_FIELD_TYPES), 0)
                        Cmd2.PutText(FieldContent, CType(2, ENUM_FIELD_TYPES), 0)

                    Case 1300
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand
                        Cmd2.ID = Cmd1.ID
                        ' Same copy-to-first-empty rule as type 176, with a yield before each
                        ' entry.
                        For i = 1 To 1000
                            Await Task.Yield()
                            FieldContent = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(i))
                            If FieldContent = "" Then Exit For
                            Cmd2.PutText(FieldContent, CType(3, ENUM_FIELD_TYPES), CInt(i))
                        Next i

                    Case 1320
                        Await Task.Yield()
                        ' Type 1320 uses CasoCopyPaste_1.
                        CasoCopyPaste_1()

                    Case 2001
                        Await Task.Yield()
                        ' Type 2001 only makes sure the point cloud exists and adds no command of
                        ' its own.
                        If PointCloudCreated = False Then
                            Await CasoPointCloud()
                        End If

                    Case 2117
                        Await Task.Yield()
                        ' Type 2117 also uses CasoCopyPaste_1.
                        CasoCopyPaste_1()

                    Case 12346, 12348, 12350, 12352, 12353, 12356
                        Await Task.Yield()
                        ' These report types share CasoReports.
                        Await CasoReports()

                    Case 12347
                        Await Task.Yield()
                        PCDPP2.Commands.Add(Cmd1.Type, True)
                        Cmd2 = CMDs2.LastCommand

                    Case Else
                        '********NOT SUPPORTED COMMAND: WRITES A COMMENT IN THE TARGET PART PROGRAM AND LOGS IT
                        Await Task.Yield()
                        ' Unsupported types are not copied. Five comments are inserted, each
                        ' placed after the one before, and the middle one names the source ID,
                        ' numeric type and description; an error is logged. Cmd2 ends on the last
                        ' "**" comment, which the shared tail then handles.
                        Cmd2 = CMDs2.LastCommand
                        CMDs2.InsertionPointAfter(Cmd2)
                        Cmd2 = PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "**"
                        Cmd2.ReDraw()
                        CMDs2.InsertionPointAfter(Cmd2)
                        Cmd2 = PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "**"
                        Cmd2.ReDraw()
                        CMDs2.InsertionPointAfter(Cmd2)
                        Cmd2 = PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Await Task.Yield()
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "COMMAND: " & Cmd1.ID & "   TYPE: " & CInt(Cmd1.Type) & "   " & Cmd1.TypeDescription & "   NOT SUPPORTED.  "
                        Cmd2.ReDraw()
                        CMDs2.InsertionPointAfter(Cmd2)
                        Cmd2 = PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "**"
                        Cmd2.ReDraw()
                        CMDs2.InsertionPointAfter(Cmd2)
                        Cmd2 = PCDPP2.Commands.Add(OBTYPE.PCD_COMMENT_COMMAND, True)
                        Cmd2.CommentCommand.CommentType = CType(3, ENUM_PCD_COMMENT_TYPES)
                        Cmd2.CommentCommand.Comment = "**"
                        Cmd2.ReDraw()
                        Await Task.Yield()
                        _diagnostics.RecordError("NOT SUPPORTED: CMD ID = " & Cmd1.ID & " -  CMD TYPE = " & CInt(Cmd1.Type) & " - " & Cmd1.TypeDescription)

                End Select
' Shared tail for every source command, including those taken by TryHandleCommandAsync. Feature
' commands update the report vector with their target command, and the target takes the source's
' Marked state. Arm handling runs, and the target is redrawn with its CAD ID hidden when it is a
' feature.
NextComand:
                If Cmd1.IsFeature Then
                    UpdateReportVector(Cmd1, Cmd2)
                End If
                Await Task.Yield()
                ' Marked is copied only when this source command produced a target command.
                If Cmd2 IsNot Nothing And Cmd1 IsNot Nothing Then
                    Cmd2.Marked = Cmd1.Marked
                End If
                ' Runs for every source command, even when no target command was created.
                Await SetMasterOrSlave()
                If Cmd2 IsNot Nothing Then
                    Cmd2.ReDraw()
                    If Cmd2.IsFeature Then
                        Cmd2.ShowIDOnCad = False
                    End If
                    Await Task.Yield()
                End If

                ' The percent comes from the current index, for example 37 of 120 gives
                ' Round(0.3083, 2) = 0.31, times 100 = 31 %.
                Dim percentDone As Integer = CInt(Math.Round(CmdIndex / TotalCommands, 2) * 100)
                Dim statusText As String = Nothing
                ' The status text is built only when both commands exist; otherwise the report
                ' carries a null status and nothing is logged for this command.
                If Cmd1 IsNot Nothing And Cmd2 IsNot Nothing Then
                    statusText = LocalizedResource.LookupFormat("Status_ConvertedCommand_Format", "Converted command    {0} Type: {1}  >>>>  {2} Type: {3}", Cmd1.ID, Cmd1.TypeDescription, Cmd2.ID, Cmd2.TypeDescription)
                End If
                CurrentTime = Now
                progress?.Report(New ConversionProgress() With {
                    .Percent = percentDone,
                    .ProgressText = LocalizedResource.LookupFormat("Status_Progress_Format", "{0} % done.", percentDone),
                    .StatusText = statusText,
                    .ElapsedText = LocalizedResource.LookupFormat("Status_Elapsed_Format", "Elapsed time: {0}", _clock.FormatElapsed(runContext, CurrentTime, False))
                })
                percent = percentDone
                If Not String.IsNullOrEmpty(statusText) Then
                    ' Each converted command is logged with its percent padded to three
                    ' characters, for example "[ 31%]".
                    _diagnostics.RecordInfo(String.Format("[{0,3}%] {1}", percentDone, statusText))
                End If
                Await Task.Yield()

                ' Clearing Cmd2 lets a type that creates nothing reach the next tail with Nothing.
                ' Moving the insertion point keeps later adds at the end of the target.
                Cmd2 = Nothing
                PCDPP2.Commands.InsertionPointAfter(PCDPP2.Commands.LastCommand)
                _uiBridge.TickElapsedDisplay()
                ' Counter follows the processed commands and is the value checked by types 1 to 5
                ' and 19.
                Counter = Counter + 1
            Next CmdIndex

            _diagnostics.RecordInfo("#")
            _diagnostics.RecordInfo("Main conversion loop END")
            _diagnostics.RecordInfo("#")

            'Calculates the Final Time
            EstimatedTime = CDate("00:00:00")
            progress?.Report(New ConversionProgress() With {
                .EstimatedText = LocalizedResource.LookupFormat("Status_Estimated_Format", "Estimated remaining time: {0}", Format(EstimatedTime, "H:mm:ss"))
            })
            Await Task.Yield()
            Dim CompletedTime As String
            CompletedTime = Format(Now, "dd/MMM/yyyy  hh:mm")
            ' After a For loop runs to the end, CmdIndex is one past the last index, so the
            ' processed count is CmdIndex - 1: 250 for 250 source commands.
            Dim completionSummary = _diagnostics.EndRun(CInt(CmdIndex - 1), _clock.FormatElapsed(runContext, CurrentTime, True), CurrentTime)
            ' Completion is shown and the finalizer gets the log file name only when the loop
            ' finished without an exception.
            _uiBridge.ShowCompletion(completionSummary.CompletionMessage, completionSummary.CompletionIcon)

            _finalizer.Complete(ConversionLogFileName)
        Catch ex As Exception
            ' Any exception ends the run here, with its message shown under this method's name;
            ' the finalizer is then skipped.
            _uiBridge.ShowConversionError("ConversionService.RunAsyncCore", ex.Message)
        Finally
            ' Clearing the run context in Finally means no later code sees a context from a
            ' finished run, whether the run ended normally, by the preflight Return or by an
            ' exception.
            _currentRunContext = Nothing
        End Try

        ' Reached after normal completion or a caught exception, but not after the preflight
        ' Return, which leaves the method from inside the Try.
        _uiBridge.FinalizeConversionHost()

    End Function

End Class
End Namespace
