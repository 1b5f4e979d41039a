' Keeps a table that maps each part of the application's look to a XAML resource path, and
' rebuilds the application's merged resource dictionaries from that table when an entry changes.
' The shared constructor fills the table with default paths but merges nothing on its own. Only
' UpdateDictionarysifItemChanged, reached directly or through ApplyTemplate, triggers UpdateList,
' and only when the new value differs from the stored one. UpdateList replaces every merged
' dictionary with one per non-empty path, and GetStyle then looks up styles in that merged set.
Imports System.Windows
Imports System.Collections.Generic
Imports System.Linq
Imports Tormevo.Framework.ExtensionMethods
Imports Tormevo.Framework.Attributes

''' <summary>
''' Is used to change overall template style of Tormevo. <para/>
''' as well as letting users change that style as well
''' </summary>
Public Class TemplateHelper

#Region " Events "
#End Region

#Region " Fields "
    ''' <summary>
    ''' The one shared table behind ResourceDictionaryList, keyed by enum member with a pack path as
    ''' the value. An empty value marks an entry that UpdateList skips.
    ''' </summary>
    Shared m_ResourceDictionaryList As New Dictionary(Of DictionaryList, String)
#End Region

#Region " Enums "
    ''' <summary>
    ''' Members with a StringEnumValue attribute name the XAML file that AddByEnum builds a path
    ''' for. ColorSchemes, StringResources, CustomTemplatesAndStyles, MasterCalendarTemplate and
    ''' CurrentCalendar get explicit paths in the constructor instead. TemplatesAndStyles is never
    ''' added, so using it as a key in UpdateDictionarysifItemChanged throws KeyNotFoundException.
    ''' </summary>
    Public Enum DictionaryList

        ColorSchemes
        StringResources

        <StringEnumValue("ValueConverters")>
        ValueConverters

        <StringEnumValue("Image")>
        Image

        <StringEnumValue("AdorningPanelContentControl")>
        AdorningPanelContentControl

        <StringEnumValue("Border")>
        Border

        <StringEnumValue("Button")>
        Button

        <StringEnumValue("Calendar")>
        Calendar

        <StringEnumValue("CalloutContentControl")>
        CalloutContentControl

        <StringEnumValue("CarouselContentControl")>
        CarouselContentControl

        <StringEnumValue("Chart")>
        Chart

        <StringEnumValue("CheckBox")>
        CheckBox

        <StringEnumValue("ComboBox")>
        ComboBox

        <StringEnumValue("ComboBoxWithDataGrid")>
        ComboBoxWithDataGrid

        <StringEnumValue("DataGrid")>
        DataGrid

        <StringEnumValue("Expander")>
        Expander

        <StringEnumValue("FlowDocumentReader")>
        FlowDocumentReader

        <StringEnumValue("Grid")>
        Grid

        <StringEnumValue("GroupBox")>
        GroupBox

        <StringEnumValue("HeaderedContentControl")>
        HeaderedContentControl

        <StringEnumValue("HeaderedItemsControl")>
        HeaderedItemsControl

        <StringEnumValue("Hyperlink")>
        Hyperlink

        <StringEnumValue("Icons")>
        Icons

        <StringEnumValue("Label")>
        Label

        <StringEnumValue("LinkButton")>
        LinkButton

        <StringEnumValue("ListBox")>
        ListBox

        <StringEnumValue("ListView")>
        ListView

        <StringEnumValue("Menu")>
        Menu

        <StringEnumValue("MultiExpandPanel")>
        MultiExpandPanel

        <StringEnumValue("Popup")>
        Popup

        <StringEnumValue("ParticipantHeaderIcon")>
        ParticipantHeaderIcon

        <StringEnumValue("PasswordBox")>
        PasswordBox

        <StringEnumValue("ProgressBar")>
        ProgressBar

        <StringEnumValue("RadioButton")>
        RadioButton

        <StringEnumValue("RepeatButton")>
        RepeatButton

        <StringEnumValue("RichTextBox")>
        RichTextBox

        <StringEnumValue("ScrollBar")>
        ScrollBar

        <StringEnumValue("Slider")>
        Slider

        <StringEnumValue("StatusBar")>
        StatusBar

        <StringEnumValue("TabControl")>
        TabControl

        <StringEnumValue("TabItem")>
        TabItem

        <StringEnumValue("TextBlock")>
        TextBlock

        <StringEnumValue("TextBox")>
        TextBox

        <StringEnumValue("TimePicker")>
        TimePicker

        <StringEnumValue("ToggleButton")>
        ToggleButton

        <StringEnumValue("ToolBar")>
        ToolBar

        <StringEnumValue("ToolTip")>
        ToolTip

        <StringEnumValue("TreeView")>
        TreeView

        <StringEnumValue("ViewBase")>
        ViewBase

        <StringEnumValue("Window")>
        Window

        TemplatesAndStyles
        CustomTemplatesAndStyles
        MasterCalendarTemplate

        CurrentCalendar
    End Enum

#End Region

#Region " Constructors "

    '-- set up initial resource dictionary
    Shared Sub New()
        ' The color scheme is the entry ApplyTemplate replaces. It only takes effect once
        ' UpdateList runs.
        ResourceDictionaryList.Add(DictionaryList.ColorSchemes, "/Tormevo.Clinic.View;component/Resources/Styles/ThemeColorSets/DefaultColorScheme.xaml")
        ResourceDictionaryList.Add(DictionaryList.StringResources, "/Tormevo.Clinic.View;component/Resources/Styles/StringSets/StringResourcesEnglish.xaml")

        ' The value converters are registered before the control styles in the table.
        AddByEnum(DictionaryList.ValueConverters)

        AddByEnum(DictionaryList.Image)
        AddByEnum(DictionaryList.AdorningPanelContentControl)
        AddByEnum(DictionaryList.Border)
        AddByEnum(DictionaryList.Button)
        AddByEnum(DictionaryList.Calendar)
        AddByEnum(DictionaryList.CalloutContentControl)
        AddByEnum(DictionaryList.CarouselContentControl)
        AddByEnum(DictionaryList.Chart)
        AddByEnum(DictionaryList.CheckBox)
        AddByEnum(DictionaryList.ComboBox)
        AddByEnum(DictionaryList.ComboBoxWithDataGrid)
        AddByEnum(DictionaryList.DataGrid)
        AddByEnum(DictionaryList.Expander)
        AddByEnum(DictionaryList.FlowDocumentReader)
        AddByEnum(DictionaryList.Grid)
        AddByEnum(DictionaryList.GroupBox)
        AddByEnum(DictionaryList.HeaderedContentControl)
        AddByEnum(DictionaryList.HeaderedItemsControl)
        AddByEnum(DictionaryList.Hyperlink)
        AddByEnum(DictionaryList.Icons)
        AddByEnum(DictionaryList.Label)
        AddByEnum(DictionaryList.LinkButton)
        AddByEnum(DictionaryList.ListBox)
        AddByEnum(DictionaryList.ListView)
        AddByEnum(DictionaryList.Menu)
        AddByEnum(DictionaryList.MultiExpandPanel)
        AddByEnum(DictionaryList.Popup)
        AddByEnum(DictionaryList.ParticipantHeaderIcon)
        AddByEnum(DictionaryList.PasswordBox)
        AddByEnum(DictionaryList.ProgressBar)
        AddByEnum(DictionaryList.RadioButton)
        AddByEnum(DictionaryList.RepeatButton)
        AddByEnum(DictionaryList.RichTextBox)
        AddByEnum(DictionaryList.ScrollBar)
        AddByEnum(DictionaryList.Slider)
        AddByEnum(DictionaryList.StatusBar)
        AddByEnum(DictionaryList.TabControl)
        AddByEnum(DictionaryList.TabItem)
        AddByEnum(DictionaryList.TextBlock)
        AddByEnum(DictionaryList.TextBox)
        AddByEnum(DictionaryList.TimePicker)
        AddByEnum(DictionaryList.ToggleButton)
        AddByEnum(DictionaryList.ToolBar)
        AddByEnum(DictionaryList.ToolTip)
        AddByEnum(DictionaryList.TreeView)
        AddByEnum(DictionaryList.ViewBase)
        AddByEnum(DictionaryList.Window)

        ' With the two fixed paths above and the 48 AddByEnum calls, the table holds 52 non-empty
        ' paths here.
        ResourceDictionaryList.Add(DictionaryList.CustomTemplatesAndStyles, "/Tormevo.Clinic.View;component/Resources/Styles/CustomTemplatesAndStylesList.xaml")
        ResourceDictionaryList.Add(DictionaryList.MasterCalendarTemplate, "/Tormevo.Clinic.View;component/Resources/Styles/MasterCalendarTemplateLists.xaml")

        ' CurrentCalendar starts empty, so it is left out of the merge until a caller sets a path
        ' for it.
        ResourceDictionaryList.Add(DictionaryList.CurrentCalendar, String.Empty)
    End Sub
    ''' <summary>
    ''' Only members carrying a StringEnumValue attribute are passed here, since the attribute text
    ''' becomes the file name in the path.
    ''' </summary>
    Private Shared Sub AddByEnum(ByVal value As DictionaryList)
        ' Button gives
        ' "/Tormevo.Clinic.View;component/Resources/Styles/TemplatesAndStyles/Button.xaml".
        ' Adding the same key twice throws, which surfaces as a TypeInitializationException.
        ResourceDictionaryList.Add(value, "/Tormevo.Clinic.View;component/Resources/Styles/TemplatesAndStyles/" & value.StringValue & ".xaml")
    End Sub

#End Region

#Region " Events "
#End Region

#Region " Methods "


#Region " Apply Templates "

    ''' <summary>
    ''' Updates dictionary
    ''' </summary>
    ''' <param name="ListType">name of the Template to update</param>
    ''' <param name="Value">Resource to set as template</param>
    Public Shared Sub UpdateDictionarysifItemChanged(ByVal ListType As DictionaryList, ByVal Value As String)
        ' The Dictionary indexer throws KeyNotFoundException for a member that was never added. If
        ' the value matches the stored one, nothing is merged, so the first call with the default
        ' path leaves the application's resources untouched.
        If ResourceDictionaryList(ListType) <> Value Then

            ' Setting String.Empty here drops that entry from the merged set on this rebuild.
            ResourceDictionaryList(ListType) = Value
            UpdateList()

        End If
    End Sub
#End Region

#Region " Updaters "
    ''' <summary>
    ''' Finds a style by name
    ''' </summary>
    ''' <param name="styleName">Style name to find</param>
    ''' <returns>Style or nothing</returns>
    Public Shared Function GetStyle(ByVal styleName As String) As Style
        ' With no merged dictionaries, the query is skipped and Nothing is returned.
        If Application.Current.Resources.MergedDictionaries.Count > 0 Then

            ' Note: for this to work all keys of Styles and Templates must be of type String
            Dim rd As ResourceDictionary = (From md As ResourceDictionary In Application.Current.Resources.MergedDictionaries Where md.Contains(styleName) Select md).LastOrDefault

            If rd IsNot Nothing Then
                ' CType throws InvalidCastException if the resource under this key is not a Style.
                Return CType(rd(styleName), Style)
            End If

        End If
        ' Default to nothing if key isn't found
        Return Nothing
    End Function


    ''' <summary>
    ''' Merges the mergeddictionary into the Application.current.resources
    ''' </summary>
    Private Shared Sub UpdateList()
        ' Clearing removes every merged dictionary, including any added outside this class, before
        ' the table is merged again.
        Application.Current.Resources.MergedDictionaries.Clear()

        For Each rd In ResourceDictionaryList
            ' In VB, a string compared with "" is also equal when it is Nothing, so both null and
            ' empty paths are skipped. The IsNot test compares references only.
            If rd.Value IsNot [String].Empty AndAlso rd.Value <> "" Then

                ' Each path starts with "/", so it resolves from the root of the StartupUri base
                ' rather than from the startup page's folder. Setting Source loads the XAML at
                ' once, so a wrong path throws here.
                Application.Current.Resources.MergedDictionaries.Add(New ResourceDictionary() With {.Source = New Uri(Application.Current.StartupUri, rd.Value)})

            End If
        Next
    End Sub

#End Region

#End Region

#Region " Properties "
    ''' <summary>
    ''' Returns the same shared instance, not a copy. Code in the assembly that writes to it
    ''' directly changes the table without calling UpdateList.
    ''' </summary>
    Friend Shared ReadOnly Property ResourceDictionaryList() As IDictionary(Of DictionaryList, String)
        Get
            Return m_ResourceDictionaryList
        End Get
    End Property
#End Region

#Region " Functions "
#End Region

#Region " Service method calls "

    ''' <summary>
    ''' The color theme string is a resource path that replaces the ColorSchemes entry. A new path
    ''' rebuilds all 52 default dictionaries with the new scheme; the current path does nothing.
    ''' </summary>
    Public Shared Sub ApplyTemplate(ByVal colorTheme As String)
        UpdateDictionarysifItemChanged(DictionaryList.ColorSchemes, colorTheme)
    End Sub

#End Region

#Region " INotifyPropertyChange "
#End Region

End Class
