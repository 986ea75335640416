' Stores two module settings, a mode and a pattern, as string entries in the inherited
' Configuration and exposes the mode as the TargetKind enum. The constructor seeds both entries
' and then calls ResolveDefaults. The Target getter maps the stored string back to an enum member
' by case-insensitive comparison, falling back to TryGetDefaultValue when the entry is missing,
' and the setter writes the matching string. A string that matches no known kind reads back as
' UA_Undefined, and GetTargetValue and SetTargetValue give raw access to such strings. Pattern
' uses the same lookup, first the entry and then the default.
Imports Belritro.Simplebim.Developer.Core.Libraries.DC

Namespace Simplebim.Configuration

<System.CodeDom.Compiler.GeneratedCode("ConfigurationClassGenerator", "0.0.1")>
Friend Class ModuleSettings
    Inherits configBase

#Region "ParameterKeys"
    ''' <summary>
    ''' These constants are key names into Configuration, not the stored values themselves.
    ''' </summary>
    Private Const PatternConfigurationStrings As String = "patternStrings"
    Private Const Mode As String = "Mode"
#End Region

    ''' <summary>
    ''' Every member except None and UA_Undefined has its own stored string in Target. None means
    ''' there is neither an entry nor a default, and UA_Undefined means a stored string that matches
    ''' none of the known strings.
    ''' </summary>
    Public Enum TargetKind As Integer
        None = 0
        Identified_By_GUIDs = 1
        With_Constraints = 2
        Expand_Level = 3
        ElementsAdded = 4
        Preview = 5
        SystemSeparated = 6
        asCamelGbxml = 7
        asNominal = 8
        asCustomDomainMapping = 9
        UA_Undefined = 10
    End Enum

    Friend Sub New()
        ' Seeds the mode so that a fresh instance reads as Identified_By_GUIDs and the pattern as
        ' empty, before ResolveDefaults runs.
        Configuration.Add(Mode, "x0205000002Identified_By_GUIDs_")
        Configuration.Add(PatternConfigurationStrings, "")
        ResolveDefaults()
    End Sub

    Friend Property Target As TargetKind
        Get
            Dim modeString As String = Nothing

            ' A missing entry falls back to the default, and None comes back only when both are
            ' absent. So after the setter removes the entry for None, Target can still read as
            ' whatever kind the default holds.
            If Configuration.TryGetValue(Mode, modeString) = False Then
                If TryGetDefaultValue(Mode, modeString) = False Then
                    Return TargetKind.None
                End If
            End If

            ' Comparisons ignore case, so stored text that differs only in letter case still maps
            ' to the same kind. Each string here must match the one the setter writes, or a set
            ' followed by a get yields UA_Undefined.
            If modeString.Equals("x0205000002Identified_By_GUIDs_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.Identified_By_GUIDs
            End If

            If modeString.Equals("x0205000002With_Constraints_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.With_Constraints
            End If

            If modeString.Equals("x0205000002Expand_Level_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.Expand_Level
            End If

            If modeString.Equals("x0205000002ElementsAdded_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.ElementsAdded
            End If

            If modeString.Equals("x0205000002Preview_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.Preview
            End If

            If modeString.Equals("x0205000002SystemSeparated_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.SystemSeparated
            End If

            If modeString.Equals("x0205000002asCamelGbxml_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.asCamelGbxml
            End If

            If modeString.Equals("x0205000002asNominal_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.asNominal
            End If

            If modeString.Equals("x0205000002asCustomDomainMapping_", StringComparison.OrdinalIgnoreCase) Then
                Return TargetKind.asCustomDomainMapping
            End If

            ' Any other string lands here, for example one stored through SetTargetValue.
            Return TargetKind.UA_Undefined
        End Get

        Set(value As TargetKind)
            ' None removes the entry instead of storing a string. UA_Undefined throws because it
            ' has no string to write, so arbitrary strings have to go through SetTargetValue.
            Select Case value
                Case TargetKind.asNominal
                    Configuration.Add(Mode, "x0205000002asNominal_")
                Case TargetKind.With_Constraints
                    Configuration.Add(Mode, "x0205000002With_Constraints_")
                Case TargetKind.None
                    Configuration.Remove(Mode)
                Case TargetKind.UA_Undefined
                    Throw New ArgumentException("Invalid conversion mode")
                Case TargetKind.Identified_By_GUIDs
                    Configuration.Add(Mode, "x0205000002Identified_By_GUIDs_")
                Case TargetKind.SystemSeparated
                    Configuration.Add(Mode, "x0205000002SystemSeparated_")
                Case TargetKind.Preview
                    Configuration.Add(Mode, "x0205000002Preview_")
                Case TargetKind.Expand_Level
                    Configuration.Add(Mode, "x0205000002Expand_Level_")
                Case TargetKind.asCamelGbxml
                    Configuration.Add(Mode, "x0205000002asCamelGbxml_")
                Case TargetKind.asCustomDomainMapping
                    Configuration.Add(Mode, "x0205000002asCustomDomainMapping_")
                Case TargetKind.ElementsAdded
                    Configuration.Add(Mode, "x0205000002ElementsAdded_")
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns the raw stored string only when Target is UA_Undefined and an entry exists. For
    ''' every known kind, for None, and for an unrecognized default with no entry, the result is an
    ''' empty string.
    ''' </summary>
    Friend Function GetTargetValue() As String
        Dim modeString As String = Nothing

        If Target = TargetKind.UA_Undefined Then
            If Configuration.TryGetValue(Mode, modeString) = True Then
                Return modeString

            Else
                Return (String.Empty)
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Null or empty removes the entry, so Target then falls back to the default. Any other string
    ''' is stored unchanged, and one that is not a known string reads back as UA_Undefined.
    ''' </summary>
    Friend Sub SetTargetValue(value As String)
        If Not String.IsNullOrEmpty(value) Then
            Configuration.Add(Mode, value)
        Else
            Configuration.Remove(Mode)
        End If
    End Sub

    Friend Property Pattern As String
        Get
            Dim patternValue As String = String.Empty

            ' Same order as Target: the entry first, then the default, then an empty string when
            ' neither exists.
            If Configuration.TryGetValue(PatternConfigurationStrings, patternValue) = False Then
                If TryGetDefaultValue(PatternConfigurationStrings, patternValue) = True Then
                    Return patternValue
                Else
                    Return String.Empty
                End If
            End If
            Return patternValue
        End Get

        Set(value As String)
            ' Removing the entry instead of storing an empty string lets a default show through on
            ' the next read.
            If String.IsNullOrEmpty(value) Then
                Configuration.Remove(PatternConfigurationStrings)
            Else
                Configuration.Add(PatternConfigurationStrings, value)
            End If
        End Set
    End Property

End Class
End Namespace
