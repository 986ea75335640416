' Stand-in of the host application's IFC4 library: the wrapper classes that the add-in casts to,
' in the IFC4 schema's own inheritance, with the attributes it reads as plain properties. A wrapper
' made for a row is the one that Factory.GetWrapper returns for it.

Imports System.Runtime.CompilerServices
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4

    Public NotInheritable Class Factory

        Private Shared ReadOnly _wrappers As New ConditionalWeakTable(Of Row, Ifc4Base)

        Private Sub New()
        End Sub

        Friend Shared Sub Register(row As Row, wrapper As Ifc4Base)
            _wrappers.Remove(row)
            _wrappers.Add(row, wrapper)
        End Sub

        ''' <summary>
        ''' The IFC4 object that the row stands for; Nothing when there is none.
        ''' </summary>
        Public Shared Function GetWrapper(row As Row) As Ifc4Base
            Dim wrapper As Ifc4Base = Nothing
            _wrappers.TryGetValue(row, wrapper)
            Return wrapper
        End Function

    End Class

    Public MustInherit Class Ifc4Base

        Private ReadOnly _row As Row

        Protected Sub New()
        End Sub

        Protected Sub New(model As Model)
        End Sub

        Protected Sub New(row As Row)
            _row = row
            Factory.Register(row, Me)
        End Sub

        ''' <summary>
        ''' The rows that this object's row references through the named column, or through all of
        ''' its reference columns when the name is empty.
        ''' </summary>
        Protected Function GetReferencedRowList(name As String) As List(Of Row)
            Dim rows As New List(Of Row)
            If _row Is Nothing Then Return rows
            For Each column In _row.Table.Columns
                Dim referenced As DataCube.Query.RowCollection = Nothing
                If (name = String.Empty OrElse column.Name = name) AndAlso _row.Helper.TryGetReferencedRows(column.Key, referenced) Then rows.AddRange(referenced)
            Next
            Return rows
        End Function

    End Class

    Public MustInherit Class IfcRoot : Inherits Ifc4Base
        Protected Sub New(model As Model)
            MyBase.New(model)
        End Sub
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub
    End Class

    Public MustInherit Class IfcObjectDefinition : Inherits IfcRoot
        Protected Sub New(model As Model)
            MyBase.New(model)
        End Sub
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub
    End Class

    Public MustInherit Class IfcObject : Inherits IfcObjectDefinition
        Protected Sub New(model As Model)
            MyBase.New(model)
        End Sub
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub
    End Class

    Public MustInherit Class IfcProduct : Inherits IfcObject
        Protected Sub New(model As Model)
            MyBase.New(model)
        End Sub
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub
        Public Property Representation As IfcProductRepresentation
    End Class

    Public MustInherit Class IfcElement : Inherits IfcProduct
        Protected Sub New(model As Model)
            MyBase.New(model)
        End Sub
        Protected Sub New(row As Row)
            MyBase.New(row)
        End Sub
    End Class

    Public Class IfcElementAssembly : Inherits IfcElement
        Public Sub New(model As Model)
            MyBase.New(model)
        End Sub
        Public Sub New(row As Row)
            MyBase.New(row)
        End Sub
    End Class

    ' Representations

    Public Class IfcProductRepresentation : Inherits Ifc4Base
        Public ReadOnly Property Representations As New List(Of IfcRepresentation)
    End Class

    Public Class IfcRepresentation : Inherits Ifc4Base
        Public Property RepresentationIdentifier As String
        Public ReadOnly Property Items As New List(Of IfcRepresentationItem)
    End Class

    ''' <summary>
    ''' In IFC4 a representation map also has a mapping origin besides its mapped representation;
    ''' this stub holds only the mapped representation.
    ''' </summary>
    Public Class IfcRepresentationMap : Inherits Ifc4Base
        Public Property MappedRepresentation As IfcRepresentation
    End Class

    Public MustInherit Class IfcRepresentationItem : Inherits Ifc4Base
    End Class

    ''' <summary>
    ''' IFC4 also gives a mapped item a mapping target, the transformation that places the mapped
    ''' representation; this stub keeps only the mapping source.
    ''' </summary>
    Public Class IfcMappedItem : Inherits IfcRepresentationItem
        Public Property MappingSource As IfcRepresentationMap
    End Class

    Public MustInherit Class IfcGeometricRepresentationItem : Inherits IfcRepresentationItem
    End Class

    ''' <summary>
    ''' The select type of the operands of a boolean result.
    ''' </summary>
    Public Interface IfcBooleanOperand
    End Interface

    ''' <summary>
    ''' IFC4 gives a boolean result an operator and a second operand besides the first; this stub
    ''' carries only the first operand, so neither the operator nor the second operand can be read
    ''' here.
    ''' </summary>
    Public Class IfcBooleanResult : Inherits IfcGeometricRepresentationItem : Implements IfcBooleanOperand
        Public Property FirstOperand As IfcBooleanOperand
    End Class

    Public Class IfcBooleanClippingResult : Inherits IfcBooleanResult
    End Class

    Public MustInherit Class IfcSolidModel : Inherits IfcGeometricRepresentationItem : Implements IfcBooleanOperand
    End Class

    ''' <summary>
    ''' IFC4 also gives a swept area solid a position for its swept profile; this stub keeps only
    ''' the swept area.
    ''' </summary>
    Public MustInherit Class IfcSweptAreaSolid : Inherits IfcSolidModel
        Public Property SweptArea As IfcProfileDef
    End Class

    Public Class IfcExtrudedAreaSolid : Inherits IfcSweptAreaSolid
    End Class

    Public MustInherit Class IfcManifoldSolidBrep : Inherits IfcSolidModel
    End Class

    Public Class IfcFacetedBrep : Inherits IfcManifoldSolidBrep
    End Class

    Public Class IfcFacetedBrepWithVoids : Inherits IfcFacetedBrep
    End Class

    ' Profiles

    Public Class IfcProfileDef : Inherits Ifc4Base
        Public Property ProfileName As String
    End Class

    Public Class IfcArbitraryClosedProfileDef : Inherits IfcProfileDef
    End Class

    Public Class IfcArbitraryProfileDefWithVoids : Inherits IfcArbitraryClosedProfileDef
    End Class

    Public Class IfcArbitraryOpenProfileDef : Inherits IfcProfileDef
    End Class

    Public Class IfcCenterLineProfileDef : Inherits IfcArbitraryOpenProfileDef
        Public Property Thickness As Double?
    End Class

    ''' <summary>
    ''' In IFC4 a composite profile lists its member profiles besides its label; this stub has only
    ''' the label, so no member profile can be reached through it.
    ''' </summary>
    Public Class IfcCompositeProfileDef : Inherits IfcProfileDef
        Public Property Label As String
    End Class

    ''' <summary>
    ''' IFC4 gives a derived profile its parent profile and the operator applied to it besides the
    ''' label; this stub keeps only the label.
    ''' </summary>
    Public Class IfcDerivedProfileDef : Inherits IfcProfileDef
        Public Property Label As String
    End Class

    Public Class IfcMirroredProfileDef : Inherits IfcDerivedProfileDef
    End Class

    Public MustInherit Class IfcParameterizedProfileDef : Inherits IfcProfileDef
    End Class

    Public Class IfcRectangleProfileDef : Inherits IfcParameterizedProfileDef
        Public Property XDim As Double?
        Public Property YDim As Double?
    End Class

    Public Class IfcRoundedRectangleProfileDef : Inherits IfcRectangleProfileDef
        Public Property RoundingRadius As Double?
    End Class

    Public Class IfcRectangleHollowProfileDef : Inherits IfcRectangleProfileDef
        Public Property WallThickness As Double?
        Public Property InnerFilletRadius As Double?
        Public Property OuterFilletRadius As Double?
    End Class

    Public Class IfcCircleProfileDef : Inherits IfcParameterizedProfileDef
        Public Property Radius As Double?
    End Class

    Public Class IfcCircleHollowProfileDef : Inherits IfcCircleProfileDef
        Public Property WallThickness As Double?
    End Class

    Public Class IfcEllipseProfileDef : Inherits IfcParameterizedProfileDef
        Public Property SemiAxis1 As Double?
        Public Property SemiAxis2 As Double?
    End Class

    Public Class IfcAsymmetricIShapeProfileDef : Inherits IfcParameterizedProfileDef
        Public Property BottomFlangeWidth As Double?
        Public Property OverallDepth As Double?
        Public Property WebThickness As Double?
        Public Property BottomFlangeThickness As Double?
        Public Property BottomFlangeFilletRadius As Double?
        Public Property TopFlangeWidth As Double?
        Public Property TopFlangeThickness As Double?
        Public Property TopFlangeFilletRadius As Double?
        Public Property BottomFlangeEdgeRadius As Double?
        Public Property BottomFlangeSlope As Double?
        Public Property TopFlangeEdgeRadius As Double?
        Public Property TopFlangeSlope As Double?
    End Class

    Public Class IfcCShapeProfileDef : Inherits IfcParameterizedProfileDef
        Public Property Depth As Double?
        Public Property Width As Double?
        Public Property WallThickness As Double?
        Public Property Girth As Double?
        Public Property InternalFilletRadius As Double?
    End Class

    Public Class IfcIShapeProfileDef : Inherits IfcParameterizedProfileDef
        Public Property OverallWidth As Double?
        Public Property OverallDepth As Double?
        Public Property WebThickness As Double?
        Public Property FlangeThickness As Double?
        Public Property FilletRadius As Double?
        Public Property FlangeEdgeRadius As Double?
        Public Property FlangeSlope As Double?
    End Class

    Public Class IfcLShapeProfileDef : Inherits IfcParameterizedProfileDef
        Public Property Depth As Double?
        Public Property Width As Double?
        Public Property Thickness As Double?
        Public Property FilletRadius As Double?
        Public Property EdgeRadius As Double?
        Public Property LegSlope As Double?
    End Class

    Public Class IfcTrapeziumProfileDef : Inherits IfcParameterizedProfileDef
        Public Property BottomXDim As Double?
        Public Property TopXDim As Double?
        Public Property YDim As Double?
        Public Property TopXOffset As Double?
    End Class

    Public Class IfcTShapeProfileDef : Inherits IfcParameterizedProfileDef
        Public Property Depth As Double?
        Public Property FlangeWidth As Double?
        Public Property WebThickness As Double?
        Public Property FlangeThickness As Double?
        Public Property FilletRadius As Double?
        Public Property FlangeEdgeRadius As Double?
        Public Property WebEdgeRadius As Double?
        Public Property WebSlope As Double?
        Public Property FlangeSlope As Double?
    End Class

    Public Class IfcUShapeProfileDef : Inherits IfcParameterizedProfileDef
        Public Property Depth As Double?
        Public Property FlangeWidth As Double?
        Public Property WebThickness As Double?
        Public Property FlangeThickness As Double?
        Public Property FilletRadius As Double?
        Public Property EdgeRadius As Double?
        Public Property FlangeSlope As Double?
    End Class

    Public Class IfcZShapeProfileDef : Inherits IfcParameterizedProfileDef
        Public Property Depth As Double?
        Public Property FlangeWidth As Double?
        Public Property WebThickness As Double?
        Public Property FlangeThickness As Double?
        Public Property FilletRadius As Double?
        Public Property EdgeRadius As Double?
    End Class

End Namespace
