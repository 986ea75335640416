' Wraps an element-assembly row and, on first request, collects the wrappers of its referenced
' rows that are object definitions, caching them for later calls. GetObjectDefinitions passes an
' empty argument to GetReferencedRowList, turns each row into a wrapper through Factory.GetWrapper
' and keeps only IfcObjectDefinition instances.
Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel

Namespace Simplebim.Prototypes

Public Class IfcElementAssembly
    Inherits Belritro.Simplebim.Developer.Core.Libraries.IFC4.Models.Ifc4.IfcElementAssembly

    Private _ObjectDefinitions As List(Of IfcObjectDefinition)

    Friend Sub New(ByVal model As Model)
        MyBase.New(model)
    End Sub

    Friend Sub New(ByVal row As Row)
        MyBase.New(row)
    End Sub

    Friend Function GetObjectDefinitions() As ReadOnlyCollection(Of IfcObjectDefinition)

        ' The list is built once per instance, so references added later are not picked up by
        ' subsequent calls.
        If (_ObjectDefinitions Is Nothing) Then
            _ObjectDefinitions = New List(Of IfcObjectDefinition)

            Dim referencedRows As List(Of Row) = GetReferencedRowList("")
            For Each referencedRow As Row In referencedRows

                Dim wrapper As Ifc4Base = Factory.GetWrapper(referencedRow)
                If TypeOf wrapper Is IfcObjectDefinition Then
                    Me._ObjectDefinitions.Add(DirectCast(wrapper, IfcObjectDefinition))
                End If
            Next
        End If

        ' Callers get a read-only view and cannot alter the cached list.
        Return _ObjectDefinitions.AsReadOnly()
    End Function

End Class

End Namespace
