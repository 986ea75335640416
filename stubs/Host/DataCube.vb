' Stand-in of the host application's developer API (data cube part): the cube with its identities
' and classifications, with metadata and children, all held in memory.

Namespace Belritro.Simplebim.Developer.Core.DataCube

    Public Enum AggregationType
        None
        [Single]
        List
    End Enum

    ''' <summary>
    ''' The identities and classifications that models are described with. A new cube holds the
    ''' built-in identities.
    ''' </summary>
    Public Class Cube

        Public Sub New()
            For Each builtin As Identification.BuiltinIdentity In [Enum].GetValues(GetType(Identification.BuiltinIdentity))
                Identities.Add(builtin.ToString(), builtin.ToString())
            Next
        End Sub

        Public ReadOnly Property Identities As New Identification.IdentityCollection
        Public ReadOnly Property Classifications As New Identification.ClassificationCollection

    End Class

End Namespace

Namespace Belritro.Simplebim.Developer.Core.DataCube.Identification

    Public Enum BuiltinIdentity
        UserDefinedIdentifier
    End Enum

    Public Enum IdentificationSource
        UserGenerated
        Application
    End Enum

    Public Class MetadataCollection

        Private ReadOnly _items As New Dictionary(Of String, String)

        Public Sub SetItem(key As String)
            SetItem(key, String.Empty)
        End Sub

        Public Sub SetItem(key As String, value As String)
            _items(key) = value
        End Sub

        Public Function TryGetValue(key As String, ByRef value As String) As Boolean
            Return _items.TryGetValue(key, value)
        End Function

    End Class

    Public Class IdentityBase

        Friend Sub New(key As String, name As String, description As String, source As IdentificationSource)
            Me.Key = key
            Me.Name = name
            Me.Description = description
            Me.Source = source
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Description As String
        Public ReadOnly Property Source As IdentificationSource
        Public ReadOnly Property Metadata As New MetadataCollection

    End Class

    ''' <summary>
    ''' Identities by key. Adding a key that is already there returns the identity that holds it.
    ''' </summary>
    Public Class IdentityCollection
        Inherits List(Of IdentityBase)

        ''' <summary>
        ''' Nothing when no identity has the key.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(key As String) As IdentityBase
            Get
                Return Find(Function(i) i.Key = key)
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(builtin As BuiltinIdentity) As IdentityBase
            Get
                Return Item(builtin.ToString())
            End Get
        End Property

        Public Function TryGetValue(key As String, ByRef identity As IdentityBase) As Boolean
            Return TryAssign(Item(key), identity)
        End Function

        Public Overloads Function Add(key As String, name As String) As IdentityBase
            Return GetOrAdd(key, name, String.Empty, IdentificationSource.UserGenerated)
        End Function

        ''' <summary>
        ''' The key is the name space and the name joined by a dot, so one name space holds many names.
        ''' </summary>
        Public Overloads Function Add(nameSpaceKey As String, name As String, description As String, source As IdentificationSource) As IdentityBase
            Return GetOrAdd(nameSpaceKey & "." & name, name, description, source)
        End Function

        Private Function GetOrAdd(key As String, name As String, description As String, source As IdentificationSource) As IdentityBase
            Dim identity = Item(key)
            If identity Is Nothing Then
                identity = New IdentityBase(key, name, description, source)
                Add(identity)
            End If
            Return identity
        End Function

    End Class

    ''' <summary>
    ''' The identities of one table or column.
    ''' </summary>
    Public Class ItemIdentityCollection
        Inherits List(Of IdentityBase)
    End Class

    Public MustInherit Class ClassificationBase

        Protected Sub New(key As String, name As String)
            Me.Key = key
            Me.Name = name
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Metadata As New MetadataCollection
        Public ReadOnly Property Children As New List(Of SemanticClassification)
        Public Property Parent As ClassificationBase

        ''' <summary>
        ''' True for this classification and for every classification below it.
        ''' </summary>
        Public Function Includes(other As ClassificationBase) As Boolean
            Do While other IsNot Nothing
                If other Is Me Then Return True
                other = other.Parent
            Loop
            Return False
        End Function

    End Class

    Public Class SemanticClassification
        Inherits ClassificationBase

        Public Sub New(key As String, name As String)
            MyBase.New(key, name)
        End Sub

    End Class

    ''' <summary>
    ''' The cube's classifications by key; a classification added under a parent is one of its
    ''' children.
    ''' </summary>
    Public Class ClassificationCollection

        Private ReadOnly _items As New Dictionary(Of String, ClassificationBase)

        ''' <summary>
        ''' Nothing when no classification has the key.
        ''' </summary>
        Default Public ReadOnly Property Item(key As String) As ClassificationBase
            Get
                Dim classification As ClassificationBase = Nothing
                _items.TryGetValue(key, classification)
                Return classification
            End Get
        End Property

        Public Function Add(key As String, name As String, Optional parent As ClassificationBase = Nothing) As SemanticClassification
            Dim classification As New SemanticClassification(key, name)
            _items.Add(key, classification)
            If parent IsNot Nothing Then
                classification.Parent = parent
                parent.Children.Add(classification)
            End If
            Return classification
        End Function

    End Class

    ''' <summary>
    ''' The classifications of one table or column.
    ''' </summary>
    Public Class ItemClassificationCollection
        Inherits List(Of ClassificationBase)

        Public Overloads Sub Add(classification As ClassificationBase)
            If Not MyBase.Contains(classification) Then MyBase.Add(classification)
        End Sub

        Public Overloads Function Contains(key As String) As Boolean
            Return Exists(Function(c) c.Key = key)
        End Function

    End Class

End Namespace
