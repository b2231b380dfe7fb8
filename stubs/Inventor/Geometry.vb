' Part of the plain stand-in for Inventor's API (not the real API): transient geometry and bodies.
' No geometry kernel: points, vectors and boxes are plain X/Y/Z values; a body's facets are data a
' host or test sets.
Namespace Global.Inventor

    Public Class Point
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Class

    Public Class Vector
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Class

    Public Class Box
        Public MinPoint As New Point
        Public MaxPoint As New Point
    End Class

    Public Class Matrix
        Public Translation As New Vector
    End Class

    ' Kinds of geometry that constraint code tells apart with TypeOf (Point, Vector and Vertex are elsewhere).
    Public Class Plane
    End Class

    Public Class Line
    End Class

    Public Class Cylinder
    End Class

    Public Class Circle
    End Class

    Public Class Arc3d
    End Class

    Public Class Sphere
    End Class

    Public Class BSplineSurface
    End Class

    Public Class TransientGeometry
        Public Function CreatePoint(Optional XCoord As Double = 0, Optional YCoord As Double = 0, Optional ZCoord As Double = 0) As Point
            Return New Point With {.X = XCoord, .Y = YCoord, .Z = ZCoord}
        End Function

        Public Function CreateVector(Optional XCoord As Double = 0, Optional YCoord As Double = 0, Optional ZCoord As Double = 0) As Vector
            Return New Vector With {.X = XCoord, .Y = YCoord, .Z = ZCoord}
        End Function

        Public Function CreateBox() As Box
            Return New Box
        End Function

        Public Function CreateMatrix() As Matrix
            Return New Matrix
        End Function
    End Class

    ''' <summary>
    ''' A body whose facets a host or test sets: VertexCoordinates (x, y, z per node), NormalVectors
    ''' and VertexIndices (three per facet). FacetTolerances lists the tolerances at which facets
    ''' exist; CalculateFacets adds its tolerance there.
    ''' </summary>
    Public Class SurfaceBody
        Public Name As String = ""
        Public VertexCoordinates As Double() = {}
        Public NormalVectors As Double() = {}
        Public VertexIndices As Integer() = {}
        Public FacetTolerances As New List(Of Double)

        Public ReadOnly Property Application As Application
            Get
                Return InventorApplication.Current
            End Get
        End Property

        Public Sub GetExistingFacetTolerances(ByRef ToleranceCount As Integer, ByRef ExistingTolerances() As Double)
            ToleranceCount = FacetTolerances.Count
            ExistingTolerances = FacetTolerances.ToArray()
        End Sub

        Public Sub GetExistingFacets(Tolerance As Double, ByRef VertexCount As Integer, ByRef FacetCount As Integer, ByRef Coordinates() As Double, ByRef Normals() As Double, ByRef Indices() As Integer)
            If Not FacetTolerances.Contains(Tolerance) Then Throw New ArgumentException("No facets at tolerance " & Tolerance)
            CalculateFacets(Tolerance, VertexCount, FacetCount, Coordinates, Normals, Indices)
        End Sub

        Public Sub CalculateFacets(Tolerance As Double, ByRef VertexCount As Integer, ByRef FacetCount As Integer, ByRef Coordinates() As Double, ByRef Normals() As Double, ByRef Indices() As Integer)
            If Not FacetTolerances.Contains(Tolerance) Then FacetTolerances.Add(Tolerance)
            VertexCount = VertexCoordinates.Length \ 3
            FacetCount = VertexIndices.Length \ 3
            Coordinates = VertexCoordinates
            Normals = NormalVectors
            Indices = VertexIndices
        End Sub
    End Class

End Namespace
