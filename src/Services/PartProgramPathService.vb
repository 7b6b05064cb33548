Namespace Services
''' <summary>
''' Pure deriver of <see cref="PartProgramPaths"/> from a tactile source
''' part program path.
''' </summary>
Public NotInheritable Class PartProgramPathService
    Implements IPartProgramPathService

    ''' <inheritdoc />
    Public Function Derive(sourcePartProgramPath As String) As PartProgramPaths Implements IPartProgramPathService.Derive
        If String.IsNullOrEmpty(sourcePartProgramPath) Then
            Throw New ArgumentException("sourcePartProgramPath must not be empty.", NameOf(sourcePartProgramPath))
        End If

        ' Drops the last four characters, which assumes a three-letter extension. Example:
        ' "C:\Parts\Bracket.PRG" gives "C:\Parts\Bracket_Laser_Mode_1.PRG" and
        ' "C:\Parts\Conversion_log.txt". A path shorter than four characters throws.
        Dim base As String = sourcePartProgramPath.Substring(0, sourcePartProgramPath.Length - 4)

        Dim laserMode1 As String = base & "_Laser_Mode_1.PRG"
        Dim laserMode2 As String = base & "_Laser_Mode_2.PRG"

        ' The log file lives in the source directory (kept with its trailing '\', or '/' where
        ' paths use it).
        Dim lastBackslash As Integer = base.LastIndexOfAny({"\"c, "/"c})
        ' With no backslash, the log name has no directory and resolves against the current
        ' directory.
        Dim dir As String = If(lastBackslash >= 0, base.Substring(0, lastBackslash + 1), String.Empty)
        Dim convLog As String = dir & "Conversion_log.txt"

        Return New PartProgramPaths() With {
            .SourcePath = sourcePartProgramPath,
            .LaserMode1Path = laserMode1,
            .LaserMode2Path = laserMode2,
            .ConversionLogPath = convLog
        }
    End Function
End Class
End Namespace
