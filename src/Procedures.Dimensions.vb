' Copies a measurement command from one command list into another, with one function per kind of
' command. Each function creates an empty command of the same type and moves the source's text
' fields across by numeric field ID and index. All four functions use module-level state shared
' with the rest of Procedures. Cmd1 must hold the source command and CMDs2 the target list before
' the call, and afterwards Cmd2 points at the new copy. InVal carries each value across, and
' RetVal keeps only the result of the latest write.
Imports System.Xml.Serialization
Imports System.Reflection
Imports System.Drawing.Text
Imports System.Numerics
Imports System.Security.Principal
Imports System.ComponentModel.DataAnnotations
Imports Common.WpfCustomControlLib.Common.WpfCustomControlLib
Imports WpfRibbonAppF1.UiHelper
Imports Common.WpfCustomControlLib.WpfCustomControlLib
Imports AvalonDock
Imports AvalonDock.Layout
Imports PCDLRN

Partial Module Procedures
    ''' <summary>
    ''' Copies a general dimension command: five name lines, the user-defined display lines, then a
    ''' fixed set of single-value fields.
    ''' </summary>
    Public Async Function CasoGeneralDimensions() As Task
        CMDs2.Add(Cmd1.Type, True)
        ' The new command is taken as the list's last command, so this relies on Add appending it
        ' at the end. The source ID is then set on it so both carry the same identifier.
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID

        'LISTA DE IDs DE DATOS ESTÁNDARES DE UN COMANDO SON:
        '3, PDMIS_DATA_NAME_FLD;
        '172, PDMIS_HEADER_DESCRIPTION_FLD;
        '162, PDMIS_FEATURE_REF_LINE_1_FLD;
        '163, PDMIS_FEATURE_REF_LINE_2_FLD;
        '164, PDMIS_FEATURE_REF_LINE_3_FLD;
        '173, PDMIS_DISPLAY_ATTRIBUTE_FLD;
        '373, PDMIS_SIMUL_STRING_DISABLED_FLD;

        'DATOS EXTRA:
        '169, 0, PDMIS_GEN_DIM_USER_DEF_DISP_LINE_X1_FLD;
        '169, 1, PDMIS_GEN_DIM_USER_DEF_DISP_LINE_X2_FLD;
        '169, 2, PDMIS_GEN_DIM_USER_DEF_DISP_LINE_X3_FLD;
        '169, 3, PDMIS_GEN_DIM_USER_DEF_DISP_LINE_X4_FLD;
        '169, 4, PDMIS_GEN_DIM_USER_DEF_DISP_LINE_X5_FLD;

        For ct1 = 0 To 4
            ' Indices 0 through 4 of field 3 are copied whether or not they hold text, so empty
            ' source slots are also written to the target.
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(ct1)) : RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), CInt(ct1))
            ' Each yield hands control back to the caller, and the copy resumes later on the
            ' captured context. Shared variables such as Cmd1 and Cmd2 must not be changed by
            ' other code in between.
            Await Task.Yield()
        Next

        For ct1 = 0 To 4
            ' Copying stops at the first empty display line. If index 0 has text, index 1 is empty
            ' and index 2 has text, only index 0 is copied.
            InVal = Cmd1.GetText(CType(169, ENUM_FIELD_TYPES), CInt(ct1)) : If InVal = "" Then Exit For
            RetVal = Cmd2.PutText(InVal, CType(169, ENUM_FIELD_TYPES), CInt(ct1))
        Next

        ' Single-value fields are read and written at index 0 only.
        InVal = Cmd1.GetText(CType(172, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(172, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(162, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(162, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(163, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(163, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(164, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(164, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(173, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(173, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(373, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(373, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(886, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(886, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(165, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(165, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(166, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(166, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(167, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(167, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(168, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(168, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(390, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(390, ENUM_FIELD_TYPES), 0)
    End Function

    ''' <summary>
    ''' Copies a distance command. Besides the five name lines, it carries the construction type and
    ''' reference point fields listed above, plus further single-value fields.
    ''' </summary>
    Public Async Function CasoDistances() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID

        'LISTA DE IDs DE DATOS ESTÁNDARES DE UN COMANDO SON:
        '3, PDMIS_DATA_NAME_FLD;
        '172, PDMIS_HEADER_DESCRIPTION_FLD;
        '162, PDMIS_FEATURE_REF_LINE_1_FLD;
        '163, PDMIS_FEATURE_REF_LINE_2_FLD;
        '164, PDMIS_FEATURE_REF_LINE_3_FLD;
        '173, PDMIS_DISPLAY_ATTRIBUTE_FLD;
        '373, PDMIS_SIMUL_STRING_DISABLED_FLD;

        'DATOS EXTRA:
        '170, 0, PDMIS_DISTANCES_CONSTRUCTION_TYPE_FLD;
        '171, 0, PDMIS_DISTANCES_REFERENCE_POINT_FLD; (SOLO SI TIPO = PUNTO)

        For ct1 = 0 To 4
            ' This is the same unconditional five-index copy of field 3 as in the general
            ' dimension case.
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), CInt(ct1)) : RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), CInt(ct1))
            Await Task.Yield()
        Next

        'DATOS ADICIONALES.
        InVal = Cmd1.GetText(CType(170, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(170, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(171, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(171, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(166, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(166, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(167, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(167, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(168, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(168, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(51, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(51, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(171, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(171, ENUM_FIELD_TYPES), 0)
    End Function

    ''' <summary>
    ''' Copies a profile dimension command, reading only index 0 of field 3 rather than several name
    ''' lines.
    ''' </summary>
    Public Async Function CasoDimensionProfile() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID
        ' Here the yield comes right after the target command is created, before any field is
        ' copied.
        Await Task.Yield()

        'DATOS ADICIONALES.
        InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(174, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(174, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(244, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(244, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()

        InVal = Cmd1.GetText(CType(49, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(49, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(154, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(154, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(167, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(167, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(168, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(168, ENUM_FIELD_TYPES), 0)
    End Function

    ''' <summary>
    ''' Copies a point cloud operator command: field 620 first, then a variable-length run of field
    ''' 3 entries, then two more single-value fields.
    ''' </summary>
    Public Async Function CasoPointcloudOperator() As Task
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        Cmd2.ID = Cmd1.ID

        'LISTA DE IDs DE DATOS ESTÁNDARES DE UN COMANDO SON:
        '620, PDMIS_FEATURE_INDEX_FLD
        '3, PDMIS_DATA_NAME_FLD

        'DATOS ADICIONALES.
        InVal = Cmd1.GetText(CType(620, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(620, ENUM_FIELD_TYPES), 0)
        Await Task.Yield()

        ' Reads field 3 from index 1 upward, yielding before each read, and stops at the first
        ' empty string or after 1000 entries. For example, with entries at indices 1 to 3, the
        ' read at index 4 returns empty and ends the loop after three writes.
        For ct1 = 1 To 1000
            Await Task.Yield()
            InVal = Cmd1.GetText(CType(3, ENUM_FIELD_TYPES), ct1) : If InVal = "" Then Exit For
            RetVal = Cmd2.PutText(InVal, CType(3, ENUM_FIELD_TYPES), ct1)
        Next

        ' These two fields are copied whether the loop ended on an empty entry or ran to 1000.
        InVal = Cmd1.GetText(CType(621, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(621, ENUM_FIELD_TYPES), 0)
        InVal = Cmd1.GetText(CType(791, ENUM_FIELD_TYPES), 0) : RetVal = Cmd2.PutText(InVal, CType(791, ENUM_FIELD_TYPES), 0)

    End Function

End Module
