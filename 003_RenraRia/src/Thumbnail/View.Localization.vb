' Supplies the View class with its localized strings and declares the fields for its folder view,
' file list, thumbnail manager, file watcher and menus. A shared loader reads this class's section
' for a culture from the language resource base, or falls back to built-in strings. The
' ILocalizationResource members let a caller read, replace or switch the string set. Entry names
' always come from the ResourceIndex enum, so array positions match enum values. _Resources and
' _CurrentCultureName hold the state these members update.
Option Strict On

Imports System.IO
Imports IxteRio.IxteRio.doc
Imports System.IO.File

Imports RenraRia.Initialization
Imports RenraRia.Localization
Imports IxteRio.IxteRio.com.drawing
Imports RenraRia.Shell
Namespace Thumbnail
    Partial Public Class View
        Implements IDisposable
        Implements RenraRia.Initialization.Initable
        Implements RenraRia.Localization.ILocalizationResource
#Region "Localization"

        ''' <summary>
        ''' Uses the application culture. If the resource base yields a section for this class,
        ''' entries named after ResourceIndex override the local defaults, and only then is
        ''' _CurrentCultureName recorded. Otherwise the local strings for that culture are returned
        ''' unchanged.
        ''' </summary>
        Private Shared Function ReloadResources() As String()
            _LocalizationBase = LocalizationBase.LanguageResource
            Dim culture_name As String = My.Application.Culture.Name
            Dim rsect As INI.Section

            If _LocalizationBase IsNot Nothing Then
                rsect = _LocalizationBase.LoadResourceDataSection(culture_name, _ResourceClassName)
            Else
                rsect = Nothing
            End If

            If rsect IsNot Nothing Then
                _CurrentCultureName = culture_name
                Return LanguageResourceBase.LoadLocalizationFromSection(rsect, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(culture_name, Nothing))
            End If
            Return GetLocalResources(culture_name, Nothing)
        End Function

        Public Shared Function ResourceNames() As String()
            Return System.Enum.GetNames(GetType(View.ResourceIndex))
        End Function

        Private Function GetResourceClassName() As String Implements ILocalizationResource.GetResourceClassName
            Return _ResourceClassName
        End Function

        Private Function GetLocalCultureNames() As String() Implements ILocalizationResource.GetLocalCultureNames
            ' Two local culture sets: "de" and the empty name for the default strings.
            Dim Result(1) As String
            Result(0) = "de"
            Result(1) = ""
            Return Result
        End Function

        Private Function GetCurrentCultureName() As String Implements ILocalizationResource.GetCurrentCultureName
            ' Prefers the culture applied last. Otherwise a name starting with "de", e.g. "de-AT",
            ' maps to "de", and any other name maps to "".
            If _CurrentCultureName IsNot Nothing Then
                Return _CurrentCultureName
            End If
            If My.Application.Culture.Name.StartsWith("de") Then
                Return "de"
            End If
            Return ""
        End Function

        ''' <summary>
        ''' CultureName is not read. When strings are loaded, a clone is handed out so that editing
        ''' Values leaves _Resources untouched. Otherwise the local defaults for the current culture
        ''' are returned. The result is always True.
        ''' </summary>
        Private Function GetCultureData(ByVal CultureName As String, ByRef Names() As String, ByRef Values() As String) As Boolean Implements ILocalizationResource.GetCultureData
            Names = System.Enum.GetNames(GetType(ResourceIndex))
            If _Resources Is Nothing Then
                Values = GetLocalResources(GetCurrentCultureName(), Nothing)
            Else
                Values = CType(_Resources.Clone, String())
            End If
            Return True
        End Function

        Private Function SetCultureData(ByVal CultureName As String, ByVal Names() As String, ByVal Values() As String) As Boolean Implements ILocalizationResource.SetCultureData
            Dim RscNames() As String
            Dim resources() As String, n As Integer
            Dim id As ResourceIndex

            RscNames = System.Enum.GetNames(GetType(ResourceIndex))
            resources = GetLocalResources(CultureName, Nothing)
            For n = 0 To Names.GetUpperBound(0)
                ' TryParse skips names that ResourceIndex does not define. A match is written to
                ' the slot at the enum value, so entries absent from Names keep their local
                ' default. Values must be at least as long as Names.
                If System.Enum.TryParse(Names(n), id) Then resources(id) = Values(n)
            Next
            _CurrentCultureName = CultureName
            _Resources = resources
            Return True
        End Function

        ''' <summary>
        ''' Unlike SetCultureData, this records CultureName only when a section loads and parses. On
        ''' fallback, _Resources gets that culture's local strings, but the previously recorded name
        ''' stays.
        ''' </summary>
        Private Sub SetCurrentCultureName(ByVal CultureName As String) Implements ILocalizationResource.SetCurrentCultureName
            Dim rsect As INI.Section

            If _LocalizationBase IsNot Nothing Then
                rsect = _LocalizationBase.LoadResourceDataSection(CultureName, GetResourceClassName)
            Else
                rsect = Nothing
            End If
            If rsect IsNot Nothing Then
                _Resources = LanguageResourceBase.LoadLocalizationFromSection(rsect, System.Enum.GetNames(GetType(ResourceIndex)), GetLocalResources(CultureName, Nothing))
                If _Resources IsNot Nothing Then
                    _CurrentCultureName = CultureName
                    Exit Sub
                End If
            End If
            _Resources = GetLocalResources(CultureName, Nothing)
        End Sub

#End Region

#Region "Events"

#End Region

#Region "Properties"

        Public Property FileGroups() As FileGroups

        ''' <summary>
        ''' WithEvents lets Handles clauses elsewhere in this partial class react to these objects'
        ''' events.
        ''' </summary>
        Private WithEvents mv_DirView As DirView
        Private WithEvents mv_FileView As ListView
        Private WithEvents mv_ThumbManager As Manager
        Private WithEvents mv_IOWatcher As FileSystemWatcher
        Private WithEvents mv_ContextMenu As ContextMenuStrip
        Private WithEvents mv_MetadatenMenu As ToolStripMenuItem
        Private WithEvents mv_DetailAnzeige As ToolStripMenuItem
        Private WithEvents mv_SelectionMenu As ToolStripMenuItem
        Private WithEvents mv_ViewMenu As ToolStripMenuItem
        Private WithEvents mv_SizeMenu As ToolStripMenuItem
        Private WithEvents mv_MenuFile As ToolStripMenuItem

#End Region
    End Class
End Namespace
