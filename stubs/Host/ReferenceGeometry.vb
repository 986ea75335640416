' Stand-in of the host application's developer API (3D reference geometry): actors with their
' axis-aligned boxes and node trees, each leaf node with its colour and transparency.

Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.Units

Namespace Belritro.Simplebim.Developer.Core.DataCube.ReferenceGeometry

    Public Class ReferenceGeometry3D

        Public Sub New()
            Actors = New Actor3DCollection(Me)
        End Sub

        Public Property LengthUnit As New LengthUnit(DimensionalUnitName.Meter)
        Public ReadOnly Property Actors As Actor3DCollection

        Public Function GetActorsReferencedByRow(row As Row) As Actor3DKeyCollection
            Dim keys As New Actor3DKeyCollection
            keys.AddRange(Actors.Where(Function(a) a.Row Is row).Select(Function(a) a.Key))
            Return keys
        End Function

    End Class

    Public Class Actor3DKey
    End Class

    Public Class Actor3DKeyCollection
        Inherits List(Of Actor3DKey)
    End Class

    Public Class Actor3DCollection
        Inherits List(Of Actor3D)

        Private ReadOnly _geometry As ReferenceGeometry3D

        Friend Sub New(geometry As ReferenceGeometry3D)
            _geometry = geometry
        End Sub

        Default Public Overloads ReadOnly Property Item(key As Actor3DKey) As Actor3D
            Get
                Return Find(Function(a) a.Key Is key)
            End Get
        End Property

        ''' <summary>
        ''' Adds an actor that shows the row with the box and the nodes.
        ''' </summary>
        Public Overloads Function Add(row As Row, box As AABB, topNode As Geometry3DNode) As Actor3D
            Dim actor As New Actor3D(_geometry, row, box, topNode)
            Add(actor)
            Return actor
        End Function

    End Class

    Public Class Actor3D

        Friend Sub New(geometry As ReferenceGeometry3D, row As Row, box As AABB, topNode As Geometry3DNode)
            ParentReferenceGeometry = geometry
            Me.Row = row
            AABB = box
            Me.TopNode = topNode
        End Sub

        Public ReadOnly Property Key As New Actor3DKey
        Public ReadOnly Property ParentReferenceGeometry As ReferenceGeometry3D
        Public ReadOnly Property Row As Row
        Public ReadOnly Property AABB As AABB
        Public ReadOnly Property TopNode As Geometry3DNode

    End Class

    ''' <summary>
    ''' An axis-aligned bounding box in the length unit of the reference geometry.
    ''' </summary>
    Public Structure AABB

        Public Sub New(xMin As Double, yMin As Double, zMin As Double, xMax As Double, yMax As Double, zMax As Double)
            Me.XMin = xMin
            Me.YMin = yMin
            Me.ZMin = zMin
            Me.XMax = xMax
            Me.YMax = yMax
            Me.ZMax = zMax
        End Sub

        Public ReadOnly Property XMin As Double
        Public ReadOnly Property YMin As Double
        Public ReadOnly Property ZMin As Double
        Public ReadOnly Property XMax As Double
        Public ReadOnly Property YMax As Double
        Public ReadOnly Property ZMax As Double

    End Structure

    Public Class Geometry3DNodeKey

        Friend Sub New(node As Geometry3DLeafNode)
            Me.Node = node
        End Sub

        Friend ReadOnly Property Node As Geometry3DLeafNode

    End Class

    Public Class Geometry3DNode

        Public ReadOnly Property Children As New List(Of Geometry3DNode)

        Public Function GetLeafNodes() As List(Of Geometry3DLeafNode)
            Dim leaves As New List(Of Geometry3DLeafNode)
            For Each child In Children
                If TypeOf child Is Geometry3DLeafNode Then
                    leaves.Add(DirectCast(child, Geometry3DLeafNode))
                Else
                    leaves.AddRange(child.GetLeafNodes())
                End If
            Next
            Return leaves
        End Function

    End Class

    Public Class Geometry3DLeafNode
        Inherits Geometry3DNode

        Public Sub New(color As Color, transparency As Transparency)
            Me.Color = color
            Me.Transparency = transparency
            Key = New Geometry3DNodeKey(Me)
        End Sub

        Public ReadOnly Property Key As Geometry3DNodeKey
        Public ReadOnly Property Color As Color
        Public ReadOnly Property Transparency As Transparency

    End Class

    ''' <summary>
    ''' From 0 (opaque) to 1 (fully transparent).
    ''' </summary>
    Public Structure Transparency

        Public Sub New(value As Double)
            Me.Value = value
        End Sub

        Public ReadOnly Property Value As Double

        Public Shared Operator =(left As Transparency, right As Transparency) As Boolean
            Return left.Value = right.Value
        End Operator

        Public Shared Operator <>(left As Transparency, right As Transparency) As Boolean
            Return left.Value <> right.Value
        End Operator

    End Structure

    Public Class Appearance3DInfo

        Friend Sub New(color As Color, transparency As Transparency)
            Me.Color = color
            Me.Transparency = transparency
        End Sub

        Public ReadOnly Property Color As Color
        Public ReadOnly Property Transparency As Transparency

        Public Function ColorEquals(other As Color) As Boolean
            Return Color.ToArgb() = other.ToArgb()
        End Function

    End Class

End Namespace
