' Part of the plain stand-in for Inventor's API (not the real API): the model objects of parts and
' assemblies (component definitions, occurrences, constraints, coordinate systems, work features,
' features, sketches, parameters, bodies). Plain objects a host or test fills; no geometry kernel.
Namespace Global.Inventor

    ''' <summary>
    ''' Holds every collection of Inventor's part and assembly definitions, so any definition answers
    ''' the calls the code makes on it. A new one has the origin planes, axes and centre point.
    ''' </summary>
    Public Class ComponentDefinition
        Public Type As ObjectTypeEnum
        Public Document As _Document
        ''' <summary>
        ''' A plain field that stays as set here; in Inventor this version string is read-only and
        ''' changes whenever the model geometry changes.
        ''' </summary>
        Public ModelGeometryVersion As String = ""
        ''' <summary>
        ''' Occurrences and Welds exist on every definition here, parts included; in Inventor a part
        ''' definition has no Occurrences and only a weldment definition has Welds, so code reading
        ''' them on any definition works here but not there.
        ''' </summary>
        Public Occurrences As New ComponentOccurrences
        Public Constraints As New AssemblyConstraints
        Public UserCoordinateSystems As New UserCoordinateSystems
        Public WorkPoints As New WorkPoints
        Public WorkAxes As New WorkAxes
        Public WorkPlanes As New WorkPlanes
        Public WorkSurfaces As New ObjectList(Of ModelEntity)
        Public Features As New PartFeatures
        Public Welds As New Welds
        Public Sketches As New PlanarSketches
        Public Sketches3D As New Sketches3D
        Public SurfaceBodies As New ObjectList(Of SurfaceBody)
        Public ReferenceComponents As New ReferenceComponents
        Public Parameters As New Parameters
        Public MassProperties As New MassProperties
        Public Material As New Material
        Public RepresentationsManager As New RepresentationsManager
        ''' <summary>Sheet-metal bend radius (read as Parent.Bendradius of a contour flange).</summary>
        Public BendRadius As Parameter

        Public Sub New(peType As ObjectTypeEnum, poDocument As _Document)
            Type = peType
            Document = poDocument
            For Each sName As String In {"YZ Plane", "XZ Plane", "XY Plane"}
                WorkPlanes.Add(New WorkPlane With {.Name = sName})
            Next
            For Each sName As String In {"X Axis", "Y Axis", "Z Axis"}
                WorkAxes.Add(New WorkAxis With {.Name = sName})
            Next
            WorkPoints.Add(New WorkPoint With {.Name = "Center Point"})
        End Sub
    End Class

    Public Class PartComponentDefinition
        Inherits ComponentDefinition
        Public Sub New(Optional poDocument As _Document = Nothing)
            MyBase.New(ObjectTypeEnum.kPartComponentDefinitionObject, poDocument)
        End Sub
    End Class

    Public Class SheetMetalComponentDefinition
        Inherits PartComponentDefinition
        Public Sub New(Optional poDocument As _Document = Nothing)
            MyBase.New(poDocument)
            Type = ObjectTypeEnum.kSheetMetalComponentDefinitionObject
        End Sub
    End Class

    Public Class AssemblyComponentDefinition
        Inherits ComponentDefinition
        Public Sub New(Optional poDocument As _Document = Nothing)
            MyBase.New(ObjectTypeEnum.kAssemblyComponentDefinitionObject, poDocument)
        End Sub
    End Class

    Public Class WeldmentComponentDefinition
        Inherits AssemblyComponentDefinition
        Public Sub New(Optional poDocument As _Document = Nothing)
            MyBase.New(poDocument)
            Type = ObjectTypeEnum.kWeldmentComponentDefinitionObject
        End Sub
    End Class

    ''' <summary>
    ''' Something a constraint or the code can name: it has a Name, a Type and its Geometry. As in
    ''' Inventor, only a proxy (an entity seen through an occurrence) has a ContainingOccurrence;
    ''' reading it on any other entity throws.
    ''' </summary>
    Public Class ModelEntity
        Public Name As String = ""
        Public Type As ObjectTypeEnum
        Public Geometry As Object
        Private oContainingOccurrence As ComponentOccurrence

        Public Property ContainingOccurrence As ComponentOccurrence
            Get
                If oContainingOccurrence Is Nothing Then Throw New MissingMemberException("Not a proxy: no ContainingOccurrence")
                Return oContainingOccurrence
            End Get
            Set(value As ComponentOccurrence)
                oContainingOccurrence = value
            End Set
        End Property
    End Class

    Public Class Face
        Inherits ModelEntity
        Public Sub New()
            Type = ObjectTypeEnum.kFaceObject
        End Sub
    End Class

    Public Class Edge
        Inherits ModelEntity
        Public Sub New()
            Type = ObjectTypeEnum.kEdgeObject
        End Sub
    End Class

    ''' <summary>Both an entity and a geometry kind (TypeOf ... Is Vertex).</summary>
    Public Class Vertex
        Inherits ModelEntity
        Public Point As New Point
        Public Sub New()
            Type = ObjectTypeEnum.kVertexObject
        End Sub
    End Class

    Public Class WorkFeature
        Inherits ModelEntity
        Public IsCoordinateSystemElement As Boolean
        Public IsOwnedByFeature As Boolean
    End Class

    Public Class WorkPoint
        Inherits WorkFeature
        Public Sub New()
            Type = ObjectTypeEnum.kWorkPointObject
        End Sub
    End Class

    Public Class WorkAxis
        Inherits WorkFeature
        Public Sub New()
            Type = ObjectTypeEnum.kWorkAxisObject
        End Sub
    End Class

    Public Class WorkPlane
        Inherits WorkFeature
        Public Sub New()
            Type = ObjectTypeEnum.kWorkPlaneObject
        End Sub
    End Class

    Public Class WorkPoints
        Inherits ObjectList(Of WorkPoint)
    End Class

    Public Class WorkAxes
        Inherits ObjectList(Of WorkAxis)
    End Class

    Public Class WorkPlanes
        Inherits ObjectList(Of WorkPlane)
    End Class

    ''' <summary>An occurrence of a document in an assembly: New ComponentOccurrence(document, "Name:1").</summary>
    Public Class ComponentOccurrence
        Inherits ModelEntity
        Public Suppressed As Boolean
        Public Grounded As Boolean
        Public Flexible As Boolean
        Public Adaptive As Boolean
        Public Definition As ComponentDefinition
        Public ReferencedDocumentDescriptor As DocumentDescriptor
        Public RangeBox As New Box
        Public Transformation As New Matrix

        Public Sub New(Optional poDocument As _Document = Nothing, Optional psName As String = "")
            Type = ObjectTypeEnum.kComponentOccurrenceObject
            Name = psName
            If poDocument IsNot Nothing Then
                Definition = poDocument.ComponentDefinition
                ReferencedDocumentDescriptor = New DocumentDescriptor With {.ReferencedDocument = poDocument}
            End If
        End Sub

        Public ReadOnly Property DefinitionDocumentType As DocumentTypeEnum
            Get
                If Definition Is Nothing OrElse Definition.Document Is Nothing Then Return DocumentTypeEnum.kUnknownDocumentObject
                Return Definition.Document.DocumentType
            End Get
        End Property
    End Class

    Public Class ComponentOccurrences
        Inherits ObjectList(Of ComponentOccurrence)
    End Class

    Public Class DocumentDescriptor
        Public ReferencedDocument As _Document
        Public ReferenceMissing As Boolean
        Private sFullDocumentName As String

        ''' <summary>The referenced document's name unless one was set.</summary>
        Public Property FullDocumentName As String
            Get
                If sFullDocumentName Is Nothing AndAlso ReferencedDocument IsNot Nothing Then Return ReferencedDocument.FullDocumentName
                Return sFullDocumentName
            End Get
            Set(value As String)
                sFullDocumentName = value
            End Set
        End Property
    End Class

    ''' <summary>Any assembly constraint; Type tells which (kMateConstraintObject, kFlushConstraintObject ...).</summary>
    Public Class AssemblyConstraint
        Public Name As String = ""
        Public Type As ObjectTypeEnum
        Public Suppressed As Boolean
        ''' <summary>
        ''' HealthStatus stays as set here; Inventor derives it from how the constraint solves.
        ''' </summary>
        Public HealthStatus As HealthStatusEnum = HealthStatusEnum.kUpToDateHealth
        Public IsDefaultName As Boolean
        Public EntityOne As Object
        Public EntityTwo As Object
        Public GeometryOne As Object
        Public GeometryTwo As Object
        Public OccurrenceOne As ComponentOccurrence
        Public OccurrenceTwo As ComponentOccurrence
        Public Offset As New Parameter
        ''' <summary>
        ''' Every constraint here carries Offset, Angle and Distance; in Inventor each kind is its
        ''' own object (MateConstraint, AngleConstraint ...) with only its own members, so reading
        ''' Angle on a mate there fails.
        ''' </summary>
        Public Angle As New Parameter
        Public Distance As New Parameter
        ''' <summary>A MateConstraintSolutionTypeEnum or, for angle constraints, an AngleConstraintSolutionTypeEnum.</summary>
        Public SolutionType As Object
        Public Directed As Boolean
        Public DirectionOneReversed As Boolean
        Public DirectionTwoReversed As Boolean
        Public ReferenceVectorEntity As Object
        Public InsideTangency As Boolean
        Public AxesOpposed As Boolean
        Public NormalsOpposed As Boolean
        Public SymmetryPlane As Object
        Public ConstraintLimits As New ConstraintLimits
    End Class

    Public Class AssemblyConstraints
        Inherits ObjectList(Of AssemblyConstraint)
    End Class

    Public Class ConstraintLimits
        Public MaximumEnabled As Boolean
        Public MinimumEnabled As Boolean
        Public RestingPositionEnabled As Boolean
        Public Maximum As New Parameter
        Public Minimum As New Parameter
    End Class

    Public Class UserCoordinateSystem
        Public Name As String = ""
        Public Type As ObjectTypeEnum = ObjectTypeEnum.kUserCoordinateSystemObject
        Public XOffset As New Parameter
        Public YOffset As New Parameter
        Public ZOffset As New Parameter
        Public XAngle As New Parameter
        Public YAngle As New Parameter
        Public ZAngle As New Parameter
    End Class

    Public Class UserCoordinateSystems
        Inherits ObjectList(Of UserCoordinateSystem)
    End Class

    ''' <summary>
    ''' Any part feature; Type tells which (kExtrudeFeatureObject ...). Parent is the definition it
    ''' belongs to; BendFeature is the bend of a contour flange.
    ''' </summary>
    Public Class PartFeature
        Public Name As String = ""
        Public ExtendedName As String = ""
        Public Type As ObjectTypeEnum = ObjectTypeEnum.kPartFeatureObject
        Public Suppressed As Boolean
        Public Parent As Object
        Public BendFeature As PartFeature
    End Class

    Public Class Features
        Inherits ObjectList(Of PartFeature)
    End Class

    Public Class PartFeatures
        Inherits Features
    End Class

    Public Class Weld
        Public Name As String = ""
    End Class

    Public Class Welds
        Inherits ObjectList(Of Weld)
    End Class

    Public Class PlanarSketch
        Public Name As String = ""
        ''' <summary>
        ''' Both stay as set here; Inventor works out a sketch's constraint status, and whether a
        ''' feature consumed it, from the model.
        ''' </summary>
        Public ConstraintStatus As ConstraintStatusEnum = ConstraintStatusEnum.kFullyConstrainedConstraintStatus
        Public Consumed As Boolean = True
    End Class

    Public Class PlanarSketches
        Inherits ObjectList(Of PlanarSketch)
    End Class

    Public Class Sketch3D
        Public Name As String = ""
        Public SketchLines3D As New SketchLines3D
        Friend oOwner As Sketches3D

        Public Sub Delete()
            If oOwner IsNot Nothing Then oOwner.Items.Remove(Me)
        End Sub
    End Class

    Public Class Sketches3D
        Inherits ObjectList(Of Sketch3D)

        Public Overloads Function Add() As Sketch3D
            Dim oSketch As New Sketch3D With {.Name = "3D Sketch" & (Count + 1), .oOwner = Me}
            Items.Add(oSketch)
            Return oSketch
        End Function
    End Class

    Public Class SketchLine3D
        Public StartPoint As Point
        Public EndPoint As Point
    End Class

    Public Class SketchLines3D
        Inherits ObjectList(Of SketchLine3D)

        Public Function AddByTwoPoints(StartPoint As Point, EndPoint As Point) As SketchLine3D
            Return Add(New SketchLine3D With {.StartPoint = StartPoint, .EndPoint = EndPoint})
        End Function
    End Class

    Public Class ReferenceComponents
        Public DerivedPartComponents As New ObjectList(Of DerivedPartComponent)
    End Class

    Public Class DerivedPartComponent
        Public Name As String = ""
    End Class

    ''' <summary>A parameter, also the offset, angle or distance of a constraint.</summary>
    Public Class Parameter
        Public Name As String = ""
        Public ParameterType As ParameterTypeEnum = ParameterTypeEnum.kModelParameter
        Public Units As String = "mm"
        Public Expression As String = ""
        ''' <summary>
        ''' Value and Expression are independent fields here; in Inventor setting either one updates
        ''' the other.
        ''' </summary>
        Public Value As Object = 0.0
        Public ExposedAsProperty As Boolean
    End Class

    Public Class Parameters
        Inherits ObjectList(Of Parameter)
        Public DerivedParameterTables As New ObjectList(Of DerivedParameterTable)
        Public ParameterTables As New ObjectList(Of ParameterTable)
    End Class

    ''' <summary>Parent is the component definition (or document) that holds the table.</summary>
    Public Class DerivedParameterTable
        Public ReferencedDocumentDescriptor As New DocumentDescriptor
        Public Parent As Object
    End Class

    Public Class ParameterTable
        Public FileName As String = ""
        Public Parent As Object
    End Class

    Public Class MassProperties
        ''' <summary>
        ''' These stay zero unless set; Inventor computes mass, volume and centre of mass from the
        ''' bodies and material.
        ''' </summary>
        Public Mass As Double
        Public Volume As Double
        Public CenterOfMass As New Point
    End Class

    Public Class Material
        Public Name As String = ""
        Public InternalName As String = ""
    End Class

    Public Class RepresentationsManager
        Public DesignViewRepresentations As New ObjectList(Of DesignViewRepresentation)
    End Class

    Public Class DesignViewRepresentation
        Public Name As String = ""
        Public DesignViewType As DesignViewTypeEnum = DesignViewTypeEnum.kPublicDesignViewType
        Public DesignViewInfo As String
    End Class

End Namespace
