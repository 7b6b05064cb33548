' Appends a framed auto point cloud command after the last command in CMDs2, and does so only
' while CreateNewPointCloud is True and PointCloudCreated is False. Each new command is placed
' after the previous one and stored in the shared Cmd2, so the block reads in order: two "**"
' comments, a heading comment, two more, the point cloud named NewPointCloudName, then three more.
' Errors are shown as a warning rather than rethrown.
Imports PcdLib
Imports System
Imports System.Reflection
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports PCDLRN

Imports System.Drawing.Drawing2D.Matrix
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices

Partial Module Procedures


    Public Async Function CasoPointCloud() As Task

        Try

            If CreateNewPointCloud = True And PointCloudCreated = False Then

                ' Starting from the last command makes the whole block land at the end of the
                ' program.
                Cmd2 = CMDs2.LastCommand

                For ct1 = 1 To 2
                    ' Moving the insertion point after the command just added keeps the new
                    ' commands in the order they are created.
                    CMDs2.InsertionPointAfter(Cmd2)
                    Cmd2 = CMDs2.Add(PCDLRN.OBTYPE.PCD_OB_COMMENT, True)
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.COMMENT_GENERAL
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    ' Yielding after each addition lets the caller's UI process messages between
                    ' insertions.
                    Await Task.Yield()
                Next

                Cmd2 = CMDs2.Add(PCDLRN.OBTYPE.PCD_OB_COMMENT, True)
                Cmd2.SetMasterArm()
                Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.COMMENT_GENERAL
                Cmd2.CommentCommand.Comment = "**          N E W      P O I N T C L O U D"
                Cmd2.ReDraw()
                Await Task.Yield()

                For ct1 = 1 To 2
                    CMDs2.InsertionPointAfter(Cmd2)
                    Cmd2 = CMDs2.Add(PCDLRN.OBTYPE.PCD_OB_COMMENT, True)
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.COMMENT_GENERAL
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    Await Task.Yield()
                Next

                CMDs2.InsertionPointAfter(Cmd2)
                Cmd2 = CMDs2.Add(PCDLRN.OBTYPE.PCD_OB_AUTOPOINTCLOUD, True)
                Cmd2.ID = NewPointCloudName
                ' The flag is set as soon as the cloud exists, so later calls skip the whole block
                ' and add no second cloud.
                PointCloudCreated = True
                Cmd2.SetMasterArm()
                Cmd2.ReDraw()
                Await Task.Yield()

                For ct1 = 1 To 3
                    CMDs2.InsertionPointAfter(Cmd2)
                    Cmd2 = CMDs2.Add(PCDLRN.OBTYPE.PCD_OB_COMMENT, True)
                    Cmd2.CommentCommand.CommentType = PCDLRN.ENUM_PCD_COMMENT_TYPES.COMMENT_GENERAL
                    Cmd2.CommentCommand.Comment = "**"
                    Cmd2.SetMasterArm()
                    Cmd2.ReDraw()
                    Await Task.Yield()
                Next


            End If

        Catch ex As Exception

            ' The awaited task still completes normally after this message.
            MessageBox.Show(ex.Message, "Procedures - CasoPointCloud()", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Function

End Module
