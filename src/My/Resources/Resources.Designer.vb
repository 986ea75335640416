Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Simplebim.Prototypes.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        '''  Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Ressource vom Typ System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property scale_bim_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("scale_bim_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die DECIDE ähnelt.
        '''</summary>
        Friend ReadOnly Property Action_Decide() As String
            Get
                Return ResourceManager.GetString("Action_Decide", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die EXCLUDE ähnelt.
        '''</summary>
        Friend ReadOnly Property Action_Exclude() As String
            Get
                Return ResourceManager.GetString("Action_Exclude", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die INCLUDE ähnelt.
        '''</summary>
        Friend ReadOnly Property Action_Include() As String
            Get
                Return ResourceManager.GetString("Action_Include", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die ROWSELECTION ähnelt.
        '''</summary>
        Friend ReadOnly Property Action_RowSelection() As String
            Get
                Return ResourceManager.GetString("Action_RowSelection", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die SELECT ähnelt.
        '''</summary>
        Friend ReadOnly Property Action_Select() As String
            Get
                Return ResourceManager.GetString("Action_Select", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die csv ähnelt.
        '''</summary>
        Friend ReadOnly Property FileExtension_csv() As String
            Get
                Return ResourceManager.GetString("FileExtension_csv", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die csv files (*.csv)|*.csv ähnelt.
        '''</summary>
        Friend ReadOnly Property FileFilter_csv() As String
            Get
                Return ResourceManager.GetString("FileFilter_csv", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die UserDefinedIdentifier ähnelt.
        '''</summary>
        Friend ReadOnly Property Identity_GUID() As String
            Get
                Return ResourceManager.GetString("Identity_GUID", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die FileName ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleConfiguration_Filename() As String
            Get
                Return ResourceManager.GetString("ModuleConfiguration_Filename", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Guids ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleConfiguration_Guids() As String
            Get
                Return ResourceManager.GetString("ModuleConfiguration_Guids", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Action ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleConfiguration_ModuleAction() As String
            Get
                Return ResourceManager.GetString("ModuleConfiguration_ModuleAction", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Prototype ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleConfiguration_Prototype() As String
            Get
                Return ResourceManager.GetString("ModuleConfiguration_Prototype", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die [0-9A-Fa-f]{8}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{12} ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleConfiguration_RegexMatchGuid() As String
            Get
                Return ResourceManager.GetString("ModuleConfiguration_RegexMatchGuid", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Load row combined Guids ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleDescription_toolLoadGuids() As String
            Get
                Return ResourceManager.GetString("ModuleDescription_toolLoadGuids", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die 1A8B4A64-EFC5-4025-BF35-F5C8B8E3A424 ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleGuid_toolLoadGuids() As String
            Get
                Return ResourceManager.GetString("ModuleGuid_toolLoadGuids", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die {0} rows found, action {1}. ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleInformation_Found() As String
            Get
                Return ResourceManager.GetString("ModuleInformation_Found", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die {0}: file name is not configured. ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleMessageErrorMissingConfiguration() As String
            Get
                Return ResourceManager.GetString("ModuleMessageErrorMissingConfiguration", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die {0}: no action is configured, the rows found are included. ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleMessageInformationNoGuidsFound() As String
            Get
                Return ResourceManager.GetString("ModuleMessageInformationNoGuidsFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die No guids found in the input file  ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleMessageWarningNoGuidsMatchingRegexFoundInInputFile() As String
            Get
                Return ResourceManager.GetString("ModuleMessageWarningNoGuidsMatchingRegexFoundInInputFile", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Load row combined Guids ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleName_toolLoadGuids() As String
            Get
                Return ResourceManager.GetString("ModuleName_toolLoadGuids", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Load selected Guids ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleOldName_toolLoadGuids() As String
            Get
                Return ResourceManager.GetString("ModuleOldName_toolLoadGuids", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die No rows found. ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleOverrule_NothingFound() As String
            Get
                Return ResourceManager.GetString("ModuleOverrule_NothingFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Sucht eine lokalisierte Zeichenfolge, die Select file for loading GUIDs ähnelt.
        '''</summary>
        Friend ReadOnly Property ModuleTitleFileBrowserDialog() As String
            Get
                Return ResourceManager.GetString("ModuleTitleFileBrowserDialog", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
