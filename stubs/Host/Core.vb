' Stand-in of the host application's developer API (core part): the application object with its
' reports, version, string encoding, module configuration and module interfaces. The host itself
' can't be had; this keeps only what the add-in calls, with plain in-memory behaviour.

Imports System.Collections.ObjectModel
Imports System.Globalization

Namespace Belritro.Simplebim.Developer.Core

    ''' <summary>
    ''' The host application. Reported errors, warnings and information are kept in the lists below,
    ''' where a caller can read (and clear) them.
    ''' </summary>
    Public NotInheritable Class Application

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Name As String = "Host stand-in"

        Public Shared ReadOnly Property ReportedErrors As New List(Of String)
        Public Shared ReadOnly Property ReportedWarnings As New List(Of String)
        Public Shared ReadOnly Property ReportedInformation As New List(Of String)

        Public Shared ReadOnly Property UnitUtility As New Units.UnitUtility

        Public Shared Sub ReportError(message As String)
            ReportedErrors.Add(message)
        End Sub

        Public Shared Sub ReportWarning(message As String)
            ReportedWarnings.Add(message)
        End Sub

        Public Shared Sub ReportInformation(message As String)
            ReportedInformation.Add(message)
        End Sub

        ''' <summary>
        ''' Numeric for a number, Alphabetic for letters and spaces only, Mixed for anything else.
        ''' </summary>
        Public Shared Function GetStringEncoding(value As String) As StringEncoding
            Dim number As Double
            If Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return StringEncoding.Numeric
            If value.All(Function(c) Char.IsLetter(c) OrElse c = " "c) Then Return StringEncoding.Alphabetic
            Return StringEncoding.Mixed
        End Function

    End Class

    ''' <summary>
    ''' The value 0 is none of the three.
    ''' </summary>
    Public Enum StringEncoding
        Numeric = 1
        Alphabetic = 2
        Mixed = 3
    End Enum

    Public Class Version

        Private ReadOnly _value As System.Version

        Public Sub New(major As Integer, minor As Integer, build As Integer, revision As Integer)
            _value = New System.Version(major, minor, build, revision)
        End Sub

        Public Sub New(value As System.Version)
            _value = value
        End Sub

        Public Shared Operator >(left As Version, right As Version) As Boolean
            Return left._value > right._value
        End Operator

        Public Shared Operator <(left As Version, right As Version) As Boolean
            Return left._value < right._value
        End Operator

        Public Overrides Function ToString() As String
            Return _value.ToString()
        End Function

    End Class

    ''' <summary>
    ''' Keys with or without a value. A key without a value is present for Contains, but TryGetValue
    ''' gives False for it.
    ''' </summary>
    Public Class ModuleConfiguration

        Private ReadOnly _items As New Dictionary(Of String, String)

        Friend ReadOnly Property Keys As IEnumerable(Of String)
            Get
                Return _items.Keys
            End Get
        End Property

        Public Sub Add(key As String)
            If Not _items.ContainsKey(key) Then _items.Add(key, Nothing)
        End Sub

        Public Sub Add(key As String, value As String)
            _items(key) = value
        End Sub

        Public Sub Remove(key As String)
            _items.Remove(key)
        End Sub

        Public Function Contains(key As String) As Boolean
            Return _items.ContainsKey(key)
        End Function

        Public Function TryGetValue(key As String, ByRef value As String) As Boolean
            Dim stored As String = Nothing
            If Not _items.TryGetValue(key, stored) OrElse stored Is Nothing Then Return False
            value = stored
            Return True
        End Function

    End Class

    ''' <summary>
    ''' The Try pattern of the stand-in: True, with the match in result, when there is a match.
    ''' </summary>
    Friend Module TryPattern

        Friend Function TryAssign(Of T As Class)(match As T, ByRef result As T) As Boolean
            If match Is Nothing Then Return False
            result = match
            Return True
        End Function

    End Module

    Public Interface IWithModuleConfiguration
        ReadOnly Property Configuration As ModuleConfiguration
    End Interface

    ''' <summary>
    ''' A module that the host loads.
    ''' </summary>
    Public Interface IModule
        ReadOnly Property Guid As Guid
        ReadOnly Property Name As String
        ReadOnly Property Description As String
        ReadOnly Property Image As Bitmap
        ReadOnly Property Enabled As Boolean
        ReadOnly Property Modules As ReadOnlyCollection(Of Guid)
        Sub ApplicationStartup()
        Sub ApplicationClose()
    End Interface

End Namespace

Namespace Belritro.Simplebim.Developer.Core.DataCube.Layers

    ''' <summary>
    ''' A template tool that the host applies to a model view.
    ''' </summary>
    Public Interface ITemplateModule2
        ReadOnly Property Guid As Guid
        ReadOnly Property Name As String
        ReadOnly Property OldNames As ReadOnlyCollection(Of String)
        ReadOnly Property Description As String
        ReadOnly Property Image As Bitmap
        ReadOnly Property Enabled As Boolean
        ReadOnly Property IsUndoable As Boolean
        Sub Apply(modelView As DataModelView.ModelView)
        ReadOnly Property ModelChanged As Boolean
        ReadOnly Property ModelViewChanged As Boolean
        ReadOnly Property ReferenceGeometryChanged As Boolean
    End Interface

End Namespace

Namespace Belritro.Simplebim.Developer.Core.Units

    Public Enum DimensionalUnitName
        Millimeter
        Meter
    End Enum

    Public Enum UnitType
        Length
        PlaneAngle
    End Enum

    Public Class LengthUnit

        Public Sub New(name As DimensionalUnitName)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As DimensionalUnitName

        Friend ReadOnly Property MetersPerUnit As Double
            Get
                Return If(Name = DimensionalUnitName.Millimeter, 0.001, 1.0)
            End Get
        End Property

    End Class

    Public Class UnitUtility

        Public Function ConvertMeasureValue(value As Double, fromUnit As LengthUnit, toUnit As LengthUnit) As Double
            Return value * fromUnit.MetersPerUnit / toUnit.MetersPerUnit
        End Function

    End Class

End Namespace
