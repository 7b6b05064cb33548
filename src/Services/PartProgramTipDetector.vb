Namespace Services
''' <summary>
''' Pure scanner that walks the supplied command collection once, updates
''' the flags for C-axis and TIP configurations, and returns the result to
''' the caller.
''' </summary>
Public NotInheritable Class PartProgramTipDetector
    Implements IPartProgramTipDetector

    ''' <inheritdoc />
    Public Function Detect(commands As PCDLRN.Commands) As TipDetectionResult Implements IPartProgramTipDetector.Detect
        Dim result As New TipDetectionResult()

        If commands Is Nothing Then
            Return result
        End If

        ' Commands are indexed from 1, and Nothing entries are skipped.
        For index As Integer = 1 To commands.Count
            Dim commandCurrent As PCDLRN.Command = commands.Item(index)
            If commandCurrent IsNot Nothing Then
                If commandCurrent.Type = PCDLRN.OBTYPE.PCD_TIP_COMMAND Then
                    Dim activeTip As String = commandCurrent.GetText(CType(2, PCDLRN.ENUM_FIELD_TYPES), 0)
                    ' CAxisPresent is overwritten by every matching command, so it reflects the
                    ' last one. PortableConversion is only ever set, never cleared, once any value
                    ' contains "TIP".
                    If InStr(activeTip, "C") Then
                        result.CAxisPresent = True
                    Else
                        result.CAxisPresent = False
                    End If

                    If InStr(activeTip, "TIP") Then
                        result.PortableConversion = True
                    End If
                End If
            End If
        Next

        Return result
    End Function
End Class
End Namespace
