' Plain stand-in for PC-DMIS's automation library PCDLRN (the typed views of a command:
' FeatureCommand, AlignmentCommand, CommentCommand, ...), written from the program's callers.
' Each view reads and writes the data of its command (CommandData): the comment text is the
' field iFT_COMMENT_DESC (index 0) and the tip the field PCD_FIELD_ACTIVE_TIP (index 0), so
' GetText reads what these views write; the other values are named values of the command (PROP
' records in the file), points are kept by (point kind, data set), hits in order.
Imports System.Globalization

Namespace PCDLRN

    ''' <summary>The feature view: points, hits and theoretical/measured values.</summary>
    Public Class IFeatCmd
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        ''' <summary>Reads a point; False, and 0, 0, 0, when the command holds none of that kind and data set.</summary>
        Public Function GetPoint(pointType As FPOINT_TYPES, dataType As FDATA_DATASET, ByRef x As Double, ByRef y As Double, ByRef z As Double) As Boolean
            Dim point As Double() = Nothing
            Dim found = Node.Points.TryGetValue(Tuple.Create(CInt(pointType), CInt(dataType)), point)
            If Not found Then point = {0, 0, 0}
            x = point(0)
            y = point(1)
            z = point(2)
            Return found
        End Function

        Public Function PutPoint(pointType As FPOINT_TYPES, dataType As FDATA_DATASET, x As Double, y As Double, z As Double) As Boolean
            Node.Points(Tuple.Create(CInt(pointType), CInt(dataType))) = {x, y, z}
            Node.Touch()
            Return True
        End Function

        ''' <summary>
        ''' The hit at a 1-based index as the command holds it (the stand-in does not transform
        ''' between data sets, coordinate systems or alignments); Nothing when there is none.
        ''' </summary>
        Public Function GetHit(hitIndex As Integer, hitType As FHITDATA_TYPES, dataType As FDATA_DATASET, coordSys As FDATA_COORDSYS, alignmentId As String, planeType As ENUM_PLANE_TYPE) As PointData
            If hitIndex < 1 OrElse hitIndex > Node.Hits.Count Then Return Nothing
            Dim hit = Node.Hits(hitIndex - 1)
            Return New PointData() With {.X = hit(0), .Y = hit(1), .Z = hit(2)}
        End Function

        Public ReadOnly Property NumHits As Integer
            Get
                Return Node.Hits.Count
            End Get
        End Property

        Public Property AutoPH9 As Boolean
            Get
                Return Node.GetBoolean("AutoPH9", False)
            End Get
            Set(value As Boolean)
                Node.SetBoolean("AutoPH9", value)
            End Set
        End Property

        Public Property TheoDiam As Double
            Get
                Return Node.GetDouble("TheoDiam")
            End Get
            Set(value As Double)
                Node.SetDouble("TheoDiam", value)
            End Set
        End Property

        Public Property MeasDiam As Double
            Get
                Return Node.GetDouble("MeasDiam")
            End Get
            Set(value As Double)
                Node.SetDouble("MeasDiam", value)
            End Set
        End Property

        Public Property TheoLength As Double
            Get
                Return Node.GetDouble("TheoLength")
            End Get
            Set(value As Double)
                Node.SetDouble("TheoLength", value)
            End Set
        End Property

        Public Property MeasLength As Double
            Get
                Return Node.GetDouble("MeasLength")
            End Get
            Set(value As Double)
                Node.SetDouble("MeasLength", value)
            End Set
        End Property
    End Class

    Public Class FeatCmd
        Inherits IFeatCmd

        Friend Sub New(node As CommandData)
            MyBase.New(node)
        End Sub
    End Class

    ''' <summary>The alignment view; its ID is the command's ID.</summary>
    Public Class IAlignCommand
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Public Property ID As String
            Get
                Return Node.ID
            End Get
            Set(value As String)
                Node.ID = If(value, "")
                Node.Touch()
            End Set
        End Property

        Public Property InitID As String
            Get
                Return Node.GetProp("InitID")
            End Get
            Set(value As String)
                Node.SetProp("InitID", value)
            End Set
        End Property

        Public Property ExternalID As String
            Get
                Return Node.GetProp("ExternalID")
            End Get
            Set(value As String)
                Node.SetProp("ExternalID", value)
            End Set
        End Property

        Public Property ExternalFileID As String
            Get
                Return Node.GetProp("ExternalFileID")
            End Get
            Set(value As String)
                Node.SetProp("ExternalFileID", value)
            End Set
        End Property

        Public Property FeatID As String
            Get
                Return Node.GetProp("FeatID")
            End Get
            Set(value As String)
                Node.SetProp("FeatID", value)
            End Set
        End Property

        ''' <summary>Held as text.</summary>
        Public Property AboutAxis As Object
            Get
                Return Node.GetProp("AboutAxis")
            End Get
            Set(value As Object)
                Node.SetProp("AboutAxis", Convert.ToString(value, CultureInfo.InvariantCulture))
            End Set
        End Property

        ''' <summary>Held as text.</summary>
        Public Property AXIS As Object
            Get
                Return Node.GetProp("AXIS")
            End Get
            Set(value As Object)
                Node.SetProp("AXIS", Convert.ToString(value, CultureInfo.InvariantCulture))
            End Set
        End Property

        Public Property Offset As Double
            Get
                Return Node.GetDouble("Offset")
            End Get
            Set(value As Double)
                Node.SetDouble("Offset", value)
            End Set
        End Property
    End Class

    Public Class AlignCommand
        Inherits IAlignCommand

        Friend Sub New(node As CommandData)
            MyBase.New(node)
        End Sub
    End Class

    ''' <summary>The comment view; the text is the field iFT_COMMENT_DESC, index 0.</summary>
    Public Class IComment
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Public Property Comment As String
            Get
                Return Node.GetField(ENUM_FIELD_TYPES.iFT_COMMENT_DESC, 0)
            End Get
            Set(value As String)
                Node.SetField(ENUM_FIELD_TYPES.iFT_COMMENT_DESC, 0, value)
            End Set
        End Property

        Public Property CommentType As ENUM_PCD_COMMENT_TYPES
            Get
                Return CType(Node.GetInteger("CommentType"), ENUM_PCD_COMMENT_TYPES)
            End Get
            Set(value As ENUM_PCD_COMMENT_TYPES)
                Node.SetInteger("CommentType", value)
            End Set
        End Property
    End Class

    Public Class CommentCmd
        Inherits IComment

        Friend Sub New(node As CommandData)
            MyBase.New(node)
        End Sub
    End Class

    ''' <summary>A point (hit, move target).</summary>
    Public Class IPoint
        Friend Sub New()
        End Sub

        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double
    End Class

    Public Class PointData
        Inherits IPoint

        Friend Sub New()
        End Sub
    End Class

    ''' <summary>The move view; XYZ is a copy of the target point, and setting it stores the values.</summary>
    Public Class IMoveCmd
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Public Property XYZ As PointData
            Get
                Return New PointData() With {.X = Node.GetDouble("X"), .Y = Node.GetDouble("Y"), .Z = Node.GetDouble("Z")}
            End Get
            Set(value As PointData)
                Node.SetDouble("X", value.X)
                Node.SetDouble("Y", value.Y)
                Node.SetDouble("Z", value.Z)
            End Set
        End Property
    End Class

    Public Class MoveCmd
        Inherits IMoveCmd

        Friend Sub New(node As CommandData)
            MyBase.New(node)
        End Sub
    End Class

    ''' <summary>The load probe view.</summary>
    Public Class LoadProbe
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Public Property FileName As String
            Get
                Return Node.GetProp("FileName")
            End Get
            Set(value As String)
                Node.SetProp("FileName", value)
            End Set
        End Property
    End Class

    ''' <summary>The tip view; the tip is the field PCD_FIELD_ACTIVE_TIP, index 0.</summary>
    Public Class ActiveTipCmd
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Public Property TipID As String
            Get
                Return Node.GetField(ENUM_FIELD_TYPES.PCD_FIELD_ACTIVE_TIP, 0)
            End Get
            Set(value As String)
                Node.SetField(ENUM_FIELD_TYPES.PCD_FIELD_ACTIVE_TIP, 0, value)
            End Set
        End Property
    End Class

    ''' <summary>The flow control view.</summary>
    Public Class FlowControlCmd
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        ''' <summary>The label's name: the value set, or else the command's ID (a label's ID is its name).</summary>
        Public Property Label As String
            Get
                Dim text = Node.GetProp("Label")
                Return If(text = "", Node.ID, text)
            End Get
            Set(value As String)
                Node.SetProp("Label", value)
            End Set
        End Property

        Public Property Expression As String
            Get
                Return Node.GetProp("Expression")
            End Get
            Set(value As String)
                Node.SetProp("Expression", value)
            End Set
        End Property
    End Class

    ''' <summary>The temperature compensation view.</summary>
    Public Class TempCompCmd
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Public Property MaterialCoefficient As Double
            Get
                Return Node.GetDouble("MaterialCoefficient")
            End Get
            Set(value As Double)
                Node.SetDouble("MaterialCoefficient", value)
            End Set
        End Property
    End Class

    ''' <summary>The modal command view (speeds, distances, on/off).</summary>
    Public Class ModalCmd
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Public Property Speed As Double
            Get
                Return Node.GetDouble("Speed")
            End Get
            Set(value As Double)
                Node.SetDouble("Speed", value)
            End Set
        End Property

        Public Property DISTANCE As Double
            Get
                Return Node.GetDouble("DISTANCE")
            End Get
            Set(value As Double)
                Node.SetDouble("DISTANCE", value)
            End Set
        End Property

        Public Property Distance2 As Double
            Get
                Return Node.GetDouble("Distance2")
            End Get
            Set(value As Double)
                Node.SetDouble("Distance2", value)
            End Set
        End Property

        Public Property [On] As Boolean
            Get
                Return Node.GetBoolean("On", False)
            End Get
            Set(value As Boolean)
                Node.SetBoolean("On", value)
            End Set
        End Property
    End Class

    ''' <summary>The scan views (ScanCommand and BasicScanCommand hold the same two modes).</summary>
    Public Class ScanCmd
        Friend ReadOnly Node As CommandData

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Public Property OperationMode As BSCANOPMODE_ENUM
            Get
                Return CType(Node.GetInteger("OperationMode"), BSCANOPMODE_ENUM)
            End Get
            Set(value As BSCANOPMODE_ENUM)
                Node.SetInteger("OperationMode", value)
            End Set
        End Property

        Public Property NominalMode As BSCANNMODE_ENUM
            Get
                Return CType(Node.GetInteger("NominalMode"), BSCANNMODE_ENUM)
            End Get
            Set(value As BSCANNMODE_ENUM)
                Node.SetInteger("NominalMode", value)
            End Set
        End Property
    End Class

    Public Class BasicScanCmd
        Inherits ScanCmd

        Friend Sub New(node As CommandData)
            MyBase.New(node)
        End Sub
    End Class

End Namespace
