' Edits one communication template's per-language content, held as FlowDocument XAML in a string,
' and lets the user insert merge fields, images and tables, switch languages, preview and save.
' The constructor loads the template and its content list. It also builds the allowed merge fields
' from three lookups, grouped by module name, and picks a starting language. A language change
' goes from the SelectedTemplateLanguage setter through the SelectedTemplateLanguageChanged event
' to an optional save prompt, and then to ChangeSelectedLanguage. Image and table insertion
' rebuild m_DocumentXaml by splitting it on angle brackets and splicing markup at a point
' estimated from caretOffSet. Save writes the XAML and subject back through CommunicationTemplate
' and publishes a status message through the event aggregator.
#Region " Imports "

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Windows.Documents
Imports Tormevo.Common.WebServices
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.MessageBoxVM
Imports Tormevo.Clinic.ViewModel.Reports
Imports System.Xml
Imports System.Windows.Markup
Imports System.Printing
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Input
#End Region

''' <summary>
''' State lives in m_ fields that the UI reaches through the public properties. Most setters raise
''' PropertyChanged with their own property name so bound controls refresh. Internal methods often
''' write the m_ fields directly, which skips the side effects of the setters.
''' </summary>
Public Class ManageCommunicationTemplates
    Inherits ViewModelBase
    Implements ISavable

#Region " Constructor "

    ''' <summary>
    ''' Attaches no handlers, so raising SelectedTemplateItemChanged or
    ''' SelectedTemplateLanguageChanged on an instance built this way does nothing, and every field
    ''' keeps its default.
    ''' </summary>
    Public Sub New()
        'do nothing
    End Sub

    ''' <summary>
    ''' The handlers are attached first so that later property sets route field and language changes
    ''' to their handlers. The rest of the constructor writes fields directly and calls the handlers
    ''' itself where needed.
    ''' </summary>
    Public Sub New(ByVal NotificationID As Integer) 'Flow Document
        AddHandler SelectedTemplateItemChanged, AddressOf OnSelectedTemplateItemChanged
        AddHandler SelectedTemplateLanguageChanged, AddressOf OnSelectedTemplateLanguageChanged

        'set the notification template ID for the selected template
        m_CommunicationTemplate = CommunicationTemplate.GetCommunicationTemplateByID(NotificationID)
        ' Name and header both start from Subject. Save writes m_NotificationName back into
        ' Subject.
        m_NotificationName = m_CommunicationTemplate.Subject

        ' ChangeSelectedLanguage and AddNewLanguageTemplate search this list by lkLanguageReadID
        ' with FirstOrDefault. If two entries share a language, the first one wins.
        m_CommunicationTemplateContents = CommunicationTemplate.GetCommunicationTemplateContentList(m_CommunicationTemplate.ID)
        RaisePropertyChanged("NotificationHeader")

        ' Loading sets fields directly, so no setter marks the page dirty. This resets any earlier
        ' value so that the freshly loaded template counts as unedited.
        PageIsDirty = False

        'set the page title
        PageTitle = "Communication Template"

        'set the appointment ID for validation
        m_CommunicationTemplate.ID = m_CommunicationTemplate.ID

        m_NotificationHeader = m_CommunicationTemplate.Subject
        ' With no stored contents, the code falls back to a lookup by language ID 1 for this
        ' template. That lookup may return Nothing, which is handled by the language pick further
        ' down.
        If m_CommunicationTemplateContents IsNot Nothing AndAlso m_CommunicationTemplateContents.Count > 0 Then
            m_SelectedCommunicationTemplateContent = m_CommunicationTemplateContents.First
        Else
            m_SelectedCommunicationTemplateContent = CommunicationTemplate.GetCommunicationTemplateContentByLanguageID(1, m_CommunicationTemplate.ID)
        End If

        ' New List copies the configured languages, so replacing or editing TemplateLanguages does
        ' not change the list held by ConfigurationVM.
        m_TemplateLanguages = New List(Of LanguageRead)(ConfigurationVM.LanguagesRead)

        'set the template fields 
        Dim listOfAllTemplateFields As New List(Of CommunicationTemplateFields)
        Dim lCurrentCommunicationType As New Model.CommunicationType
        Dim lCommunicationFunctionalArea As New CommunicationFunctionalArea
        Dim lCommunicationFunctionalAreaToCommunicationTemplateFieldsList As New List(Of CommunicationFunctionalAreaToCommunicationTemplateFields)
        Dim lCommunicationTemplateFieldHeaderList As New List(Of CommunicationTemplateFieldHeader)
        listOfAllTemplateFields = CommunicationTemplateFields.GetCommunicationTemplateFields
        ' The template's communication type gives the functional area. The area's ID then selects
        ' the mapping rows that say which merge fields belong to that area.
        lCurrentCommunicationType = Model.CommunicationType.GetCommunicationTypeByID(m_CommunicationTemplate.CommunicationTypeID)

        ' The lookup by functional-area ID returns a single area. Its ID is used as the filter for
        ' the mapping list on the next line.
        lCommunicationFunctionalArea = CommunicationFunctionalArea.GetAllCommunicationFunctionalAreasByFunctionalAreaID(lCurrentCommunicationType.CommunicationFunctionalAreaID)
        lCommunicationFunctionalAreaToCommunicationTemplateFieldsList = CommunicationFunctionalAreaToCommunicationTemplateFields.GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID(lCommunicationFunctionalArea.ID)

        'Get List of All template field headers
        lCommunicationTemplateFieldHeaderList = (CommunicationTemplate.GetCommunicationTemplateFieldHeaders)

        'Filter template field list by the features for the selected type
        m_TemplateList = New List(Of TemplateField)(From _field In listOfAllTemplateFields
                                                    From _Mod In lCommunicationTemplateFieldHeaderList
                                                    From _CFA2CTF In lCommunicationFunctionalAreaToCommunicationTemplateFieldsList
                                                    Where _Mod.ID = _field.ctNavModuleID And
                                                        _CFA2CTF.CommunicationFunctionalAreaID = lCurrentCommunicationType.CommunicationFunctionalAreaID And
                                                        _field.ID = _CFA2CTF.CommunicationTemplateFieldsID
                                                    Select New TemplateField With {.ID = _field.ID, .Name = _field.Name,
                                                    .NavModuleName = _Mod.Name, .ctNavModuleID = _field.ctNavModuleID})

        ' m_TemplateList is a cross join of all fields, all headers and all mapping rows. It is
        ' filtered so that each field appears once for every mapping row that links it to the
        ' type's functional area, carrying its header's name. A field with no matching header or
        ' mapping is dropped. The same list backs both CommunicationTemplateList and this view.
        m_GroupedCommunicationTemplateFields = New ListCollectionView(m_TemplateList)
        ' Grouping on NavModuleName lets the UI show the fields under their module headings.
        GroupedCommunicationTemplateFields.GroupDescriptions.Add(New PropertyGroupDescription("NavModuleName"))

        ' m_ClipboardText starts as a single space, not Nothing.
        m_IsInsertVisible = True
        m_ClipboardText = " "
        ' No field is selected yet at this point, so this call inserts nothing.
        OnSelectedTemplateItemChanged()


        ' With no content found, the lowest-ID active language is chosen and the switch handler
        ' runs. The page is not dirty, so the handler goes straight to the lookup and offers to
        ' create the missing content. m_PreviousSelectedTemplateLanguage is still Nothing here, so
        ' answering No sets the language back to Nothing.
        If m_SelectedCommunicationTemplateContent Is Nothing Then
            m_SelectedTemplateLanguage = (From _lang In m_TemplateLanguages
                                          Where _lang.IsActive
                                          Order By _lang.ID Ascending).FirstOrDefault
            OnSelectedTemplateLanguageChanged()
        Else
            ' Existing content is shown as stored, without the page-size rewrite that
            ' ChangeSelectedLanguage applies. The language is matched by the content's
            ' lkLanguageReadID.
            m_DocumentXaml = m_SelectedCommunicationTemplateContent.Content
            m_SelectedTemplateLanguage = (From _lang In m_TemplateLanguages
                    Where _lang.ID = m_SelectedCommunicationTemplateContent.lkLanguageReadID).FirstOrDefault
            RaisePropertyChanged("DocumentXaml")
        End If
    End Sub

#End Region

#Region " ISavable "

    ''' <summary>
    ''' Copies the edited XAML into the selected content and the name into Subject, then persists
    ''' both in one call. A positive return counts as success: the dirty flag is cleared and a
    ''' status message is published. Otherwise it returns False without a message. It requires
    ''' m_SelectedCommunicationTemplateContent to be non-Nothing.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        m_SelectedCommunicationTemplateContent.Content = m_DocumentXaml
        m_CommunicationTemplate.Subject = m_NotificationName
        If CommunicationTemplate.AddOrUpdateCommunicationTemplate(m_CommunicationTemplate, m_SelectedCommunicationTemplateContent) > 0 Then
            PageIsDirty = False
            Dim msg As New StatusMessageEventArgs(NotificationName + " Notification Template was saved successfully.", StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(msg)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' ValidateNotificationName clears and rebuilds the validation errors. The result here comes
    ''' from IsValid rather than from the returned count. The summary visibility is recomputed here
    ''' because the name check sets it before the document errors are added.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        Dim lValidationErrorCount As Integer = ValidateNotificationName()
        IsValidationErrorSummaryVisible = (Not IsValid)
        Return IsValid
    End Function

#End Region

#Region " Methods "

    ''' <summary>
    ''' Serializes the document with XamlWriter through an XmlWriter. The inner Using disposes the
    ''' XmlWriter before textWriter is read, which flushes its buffered output into the string.
    ''' </summary>
    Private Function ConvertFlowDocumentToSubStringFormat(ByVal fdoc As FlowDocument) As String
        Using textWriter As New StringWriter()
            Using docWriter As XmlWriter = XmlWriter.Create(textWriter)
                XamlWriter.Save(fdoc, docWriter)
            End Using
            Return textWriter.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Walks the top-level blocks and casts each one to Paragraph, so every top-level block must be
    ''' a Paragraph or CType throws. For each InlineUIContainer that holds an Image, it builds a
    ''' one-image document and stores that document's base64 text in the original Image's Tag. It
    ''' returns the same document instance, changed in place.
    ''' </summary>
    Private Function TransformImagesTo64(ByVal fdoc As FlowDocument) As FlowDocument
        Dim fdocImage As FlowDocument
        Dim fdocImage_ICParent As Paragraph
        Dim fdocImage_Image As InlineUIContainer
        Dim fdocImage_ICImage As Image
        Dim iType As Type
        Dim fdocIC As InlineUIContainer
        Dim fdocICImage As Image

        'Iterate over the flow document
        For Each block As Block In fdoc.Blocks
            For Each inline As Inline In CType(block, Paragraph).Inlines
                iType = inline.GetType
                If TypeOf inline Is InlineUIContainer Then
                    fdocIC = CType(inline, InlineUIContainer)
                    If TypeOf fdocIC.Child Is Image Then
                        fdocICImage = CType(fdocIC.Child, Image)
                        ' A new Image sharing the same Source is built because a WPF element can
                        ' have only one parent, so the original Image cannot be moved into the
                        ' temporary document.
                        fdocImage_ICImage = New Image
                        fdocImage_ICImage.Source = fdocICImage.Source
                        fdocImage_Image = New InlineUIContainer(fdocImage_ICImage)
                        fdocImage_ICParent = New Paragraph(fdocImage_Image)
                        fdocImage = New FlowDocument(fdocImage_ICParent)
                        fdocICImage.Tag = TransformImageTo64String(fdocImage)
                    End If
                End If
            Next
        Next
        Return fdoc
    End Function

    ''' <summary>
    ''' Saves the whole content range in the XamlPackage format, a package that carries image data
    ''' along with the XAML. The bytes are then encoded as base64 text.
    ''' </summary>
    Private Function TransformImageTo64String(ByVal fdoc As FlowDocument) As String
        Dim tr As New TextRange(fdoc.ContentStart, fdoc.ContentEnd)
        Using memstream As New MemoryStream()
            tr.Save(memstream, DataFormats.XamlPackage)
            memstream.Position = 0
            Dim bytes As Byte() = memstream.ToArray()
            Return Convert.ToBase64String(bytes)
        End Using
    End Function

    ''' <summary>
    ''' Replaces every occurrence of the marker text "1infield" in the XAML with TemplateFieldText,
    ''' then notifies bound views.
    ''' </summary>
    Private Sub ReplacePastedField()
        m_DocumentXaml = Replace(m_DocumentXaml, "1infield", m_TemplateFieldText)
        RaisePropertyChanged("DocumentXaml")
    End Sub

    ''' <summary>
    ''' Do processing when a MenuList item is selected.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event SelectedTemplateItemChanged()
    ''' <summary>
    ''' Runs when a field is picked in the list (through the event raised by its setter) and when
    ''' any menu trigger property is set. It inserts the selected field's name in angle brackets at
    ''' the caret. With no selection it does nothing.
    ''' </summary>
    Private Sub OnSelectedTemplateItemChanged()
        If m_SelectedCommunicationTemplateField IsNot Nothing Then
            InsertTemplateField(m_SelectedCommunicationTemplateField.Name.ToString)
            RaisePropertyChanged("SelectedCommunicationTemplateField")
        End If
    End Sub

    ''' <summary>
    ''' Change the selected template language.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event SelectedTemplateLanguageChanged()

    ''' <summary>
    ''' A dirty page prompts first. Yes switches only when validation passes and the save
    ''' succeeds. No drops the edits by clearing the dirty flag, then switches.
    ''' m_SelectedTemplateLanguage already holds the new choice when this runs.
    ''' </summary>
    Private Sub OnSelectedTemplateLanguageChanged()
        If PageIsDirty Then
            ShowMessageBox(StringTable.Vendor.Communication.SaveTemplateApplyConfirmation1 + vbCrLf +
                            StringTable.Vendor.Communication.SaveTemplateApplyConfirmation2,
                            "Save Template?",
                            MessageBoxButton.YesNo,
                            MessageBoxImage.Question,
                            Sub(Args As MessageBoxButtonPressedEventArgs)
                                ' Validate and Save short-circuit, so a failed validation never
                                ' reaches Save. If either fails, ChangeSelectedLanguage does not
                                ' run and the editor keeps the previous language's content.
                                If Args.Result = MessageBoxResult.Yes Then
                                    If Validate() AndAlso Save() Then
                                        'Change the language
                                        ChangeSelectedLanguage()
                                    End If
                                Else 'do not save
                                    ' The dirty flag is cleared before switching.
                                    ' ChangeSelectedLanguage writes m_DocumentXaml directly, so
                                    ' the switch itself does not mark the page dirty again.
                                    PageIsDirty = False
                                    'Change the language
                                    ChangeSelectedLanguage()
                                End If
                            End Sub, False)
        Else
            'Change the language when page is not dirty
            ChangeSelectedLanguage()
        End If
    End Sub

    ''' <summary>
    ''' Looks up the content for m_SelectedTemplateLanguage, which must be non-Nothing. If found, it
    ''' loads and normalizes that content. Otherwise it offers to create it.
    ''' </summary>
    Private Sub ChangeSelectedLanguage()

        'Find the correct language
        Dim contentTemplate As CommunicationTemplateContent = (From _contents In m_CommunicationTemplateContents
                                                     Where _contents.lkLanguageReadID = m_SelectedTemplateLanguage.ID).FirstOrDefault

        If contentTemplate IsNot Nothing Then
            m_SelectedCommunicationTemplateContent = contentTemplate 'find the language template content
            m_DocumentXaml = m_SelectedCommunicationTemplateContent.Content
            ' Normalizes the FlowDocument root. When PagePadding is the root's first attribute,
            ' the font, column and page-size attributes are added in front of it. For example,
            ' "<FlowDocument PagePadding=" becomes "<FlowDocument FontFamily=... ColumnWidth="672"
            ' ... PageHeight="1056" PagePadding=". A root that starts with any other attribute is
            ' left unchanged by this step.
            m_DocumentXaml = Replace(m_DocumentXaml, "<FlowDocument PagePadding=", "<FlowDocument FontFamily=""arial, courier, times"" ColumnWidth=""672"" ColumnGap=""0"" ColumnRuleWidth=""0"" PageWidth=""720"" PageHeight=""1056"" PagePadding=")
            ' Runs after the insert above, so the ColumnWidth="672" just added is untouched. Any
            ' ColumnWidth="720" anywhere in the XAML becomes 672.
            m_DocumentXaml = Replace(m_DocumentXaml, "ColumnWidth=""720""", "ColumnWidth=""672""")
            ' Because the field is written directly, loading another language does not mark the
            ' page dirty and does not run validation.
            RaisePropertyChanged("DocumentXaml")
        Else

            ' Yes creates a starter content for the language. No restores the previous language by
            ' writing the field directly, so the setter, its event and this prompt do not run a
            ' second time. RaisePropertyChanged then moves the bound selector back.
            ShowMessageBox("A template for " + m_SelectedTemplateLanguage.Name + " does not exist. Do you want to create one?",
                           "Add New Language Template",
                           MessageBoxButton.YesNo,
                           MessageBoxImage.Question,
                           Sub(Args As MessageBoxButtonPressedEventArgs)
                               If Args.Result = MessageBoxResult.Yes Then
                                   AddNewLanguageTemplate(m_SelectedTemplateLanguage)
                               Else
                                   'reset the language to the `previous`
                                   m_SelectedTemplateLanguage = m_PreviousSelectedTemplateLanguage
                                   RaisePropertyChanged("SelectedTemplateLanguage")
                               End If
                           End Sub, True)
        End If

    End Sub

    ''' <summary>
    ''' Wraps the name in angle brackets, so "Clinic Name" becomes "&lt;Clinic Name&gt;". It inserts
    ''' the text at the TextPointer, which changes the document that the pointer belongs to.
    ''' m_DocumentXaml itself is not rewritten here. With no caret known, nothing is inserted.
    ''' </summary>
    Private Sub InsertTemplateField(ByVal _Field As String)

        Dim FieldToInsert As String = "<" + _Field + ">"

        If m_caretPos IsNot Nothing Then
            m_caretPos.InsertTextInRun(FieldToInsert)
        End If

        RaisePropertyChanged("DocumentXaml")
    End Sub

    ''' <summary>
    ''' Builds a starter document with a centred bold line "Enter &lt;language&gt; template
    ''' information here." followed by two empty bold paragraphs, and persists it with the template.
    ''' After the reload, the content is picked by m_SelectedTemplateLanguage, not by _language, so
    ''' callers pass the currently selected language.
    ''' </summary>
    Public Sub AddNewLanguageTemplate(_language As LanguageRead)
        Dim newTemplate As New CommunicationTemplateContent
        newTemplate.lkLanguageReadID = _language.ID
        newTemplate.CommunicationTemplateID = m_CommunicationTemplate.ID
        ' The root already carries the font and page attributes, with PagePadding not first. The
        ' normalizing Replace calls after the reload therefore leave this root as it is.
        newTemplate.Content = ("<FlowDocument FontFamily=""arial, courier, times"" ColumnWidth=""672"" ColumnGap=""0"" ColumnRuleWidth=""0"" PageWidth=""720"" PageHeight=""1056"" PagePadding=""48,24,48,48"" " +
                               "AllowDrop=""False"" " +
                               "xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation"">" +
                               "<Paragraph TextAlignment=""Center""><Run FontWeight=""Bold"" FontSize=""14.25"">")
        newTemplate.Content += ("Enter " + _language.Name + " template information here. </Run></Paragraph>" +
                                "<Paragraph TextAlignment=""Center""><Run FontWeight=""Bold"" FontSize=""14.25"" xml:space=""preserve"" /></Paragraph>" +
                                "<Paragraph TextAlignment=""Center""><Run FontWeight=""Bold"" FontSize=""14.25"" xml:space=""preserve"" /></Paragraph>" +
                                "</FlowDocument>")
        CommunicationTemplate.AddOrUpdateCommunicationTemplate(m_CommunicationTemplate, newTemplate)
        ' Reloading from storage gives the list the stored copy of the new entry, so later
        ' language switches find it.
        m_CommunicationTemplateContents = CommunicationTemplate.GetCommunicationTemplateContentList(m_CommunicationTemplate.ID)
        m_SelectedCommunicationTemplateContent = (From _contents In m_CommunicationTemplateContents
                                                  Where _contents.lkLanguageReadID = m_SelectedTemplateLanguage.ID).FirstOrDefault

        m_DocumentXaml = m_SelectedCommunicationTemplateContent.Content
        m_DocumentXaml = Replace(m_DocumentXaml, "<FlowDocument PagePadding=", "<FlowDocument FontFamily=""arial, courier, times"" ColumnWidth=""672"" ColumnGap=""0"" ColumnRuleWidth=""0"" PageWidth=""720"" PageHeight=""1056"" PagePadding=")
        m_DocumentXaml = Replace(m_DocumentXaml, "ColumnWidth=""720""", "ColumnWidth=""672""")
        RaisePropertyChanged("DocumentXaml")
    End Sub
    ''' <summary>
    ''' Puts ClipboardText on the system clipboard. The menu setters prepare that text, either as
    ''' "&lt;Name&gt;" for the selected field or as a fixed "&lt;&lt;...&gt;&gt;" string.
    ''' </summary>
    Private Sub myClipboard()

        System.Windows.Clipboard.SetText(ClipboardText)
    End Sub

    ''' <summary>
    ''' Validation runs first. Only a dirty page is saved. A successful save navigates back, a clean
    ''' page gets an informational message, and a failed save stays on the page without a message
    ''' from here.
    ''' </summary>
    Private Sub OnSave(ByVal Param As Object)
        If Validate() Then
            If PageIsDirty Then
                If Save() Then
                    DoPostSaveProcess()
                End If
            Else
                Dim msg As New StatusMessageEventArgs("There is nothing new to save.", StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent).Publish(msg)

            End If
        End If
    End Sub

    ''' <summary>
    ''' After a save, the code reuses the cancel path to navigate back.
    ''' </summary>
    Private Sub DoPostSaveProcess()
        OnCancel(Nothing)
    End Sub

    ''' <summary>
    ''' Publishes the navigate-back event without checking PageIsDirty, so any unsaved edits are
    ''' left behind.
    ''' </summary>
    Private Sub OnCancel(ByVal Param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Clears all validation errors, then checks the name and the document. Spaces are removed
    ''' before the length test, so a name of "   " becomes empty and gets an error.
    ''' m_NotificationName must not be Nothing, since Replace is called on it.
    ''' </summary>
    Private Function ValidateNotificationName() As Integer
        ClearAllValidationErrors()

        Dim lValidationErrorCount As Integer = 0

        'Notification Name
        Dim myNotificationName As String = Trim(m_NotificationName.Replace(" ", String.Empty)).ToLower
        If myNotificationName.Length <= 0 Then
            AddValidationError("Notification Name", StringTable.Appointment.Templates.AppoinementNotificationTemplate.ValidationErrorMessages.SubjectRequired, MessageType.Erratum)
            lValidationErrorCount += 1
        End If
        ' The summary visibility is set here from the name check alone. Document errors added
        ' below only show in it after a later recomputation, such as the one in Validate.
        IsValidationErrorSummaryVisible = (Not Me.IsValid)
        'Notification Template
        If DocumentXaml IsNot Nothing Then
            ' The check works on the raw XAML, so a document that holds only empty paragraphs
            ' still passes. Only a Nothing or blank string fails.
            Dim myDocumentXaml As String = Trim(DocumentXaml.Replace(" ", String.Empty)).ToLower
            If myDocumentXaml.Length <= 0 Then
                AddValidationError("DocumentXaml", StringTable.Appointment.Templates.AppoinementNotificationTemplate.ValidationErrorMessages.TemplateTextRequired, MessageType.Erratum)
                lValidationErrorCount += 1
            End If
        Else
            AddValidationError("DocumentXaml", StringTable.Appointment.Templates.AppoinementNotificationTemplate.ValidationErrorMessages.TemplateTextRequired, MessageType.Erratum)
            lValidationErrorCount += 1
        End If

        Return lValidationErrorCount
    End Function


    ''' <summary>
    ''' Runs on every DocumentXaml assignment. It clears all errors first, so an earlier name error
    ''' disappears from the list until the name is validated again.
    ''' </summary>
    Private Function ValidateDocumentXaml() As Integer
        ClearAllValidationErrors()

        Dim lValidationErrorCount As Integer = 0

        If DocumentXaml IsNot Nothing Then
            Dim myDocumentXaml As String = Trim(DocumentXaml.Replace(" ", String.Empty)).ToLower
            If myDocumentXaml.Length <= 0 Then
                AddValidationError("DocumentXaml", StringTable.Appointment.Templates.AppoinementNotificationTemplate.ValidationErrorMessages.TemplateTextRequired, MessageType.Erratum)
                lValidationErrorCount += 1
            End If
        Else
            AddValidationError("DocumentXaml", StringTable.Appointment.Templates.AppoinementNotificationTemplate.ValidationErrorMessages.TemplateTextRequired, MessageType.Erratum)
            lValidationErrorCount += 1
        End If
        IsValidationErrorSummaryVisible = (Not Me.IsValid)
        RaisePropertyChanged("DocumentXaml")
        Return lValidationErrorCount
    End Function

    ''' <summary>
    ''' Requires a selected field, since its Name is read at once. It stores "&lt;Name&gt;" as
    ''' clipboard text and inserts the same text at the caret.
    ''' </summary>
    Private Sub OnMenuPasteCommand(ByVal param As Object)
        m_ClipboardText = "<" + m_SelectedCommunicationTemplateField.Name + ">"

        OnSelectedTemplateItemChanged()


    End Sub

    ''' <summary>
    ''' Parses the current XAML with XamlReader and shows it in a new preview popup. TryCast gives
    ''' Nothing when the root element is not a FlowDocument, and XamlReader throws on malformed
    ''' markup.
    ''' </summary>
    Private Sub OnPrintPreviewTemplate(ByVal param As Object)
        Dim TemplateString As String = m_DocumentXaml
        Dim lCurrentCommunicationType As New Model.CommunicationType
        lCurrentCommunicationType = Model.CommunicationType.GetCommunicationTypeByID(m_CommunicationTemplate.CommunicationTypeID)
        Dim lCommunicationFunctionalArea As New CommunicationFunctionalArea
        lCommunicationFunctionalArea = CommunicationFunctionalArea.GetAllCommunicationFunctionalAreasByFunctionalAreaID(lCurrentCommunicationType.CommunicationFunctionalAreaID)
        Dim templateReader As New StringReader(TemplateString)
        Dim templateXmlReader As XmlReader = XmlReader.Create(templateReader)
        Dim MyFlowDoc As FlowDocument = TryCast(XamlReader.Load(templateXmlReader), FlowDocument)

        GetPrintPreviewTemplates = New PrintPreviewTemplate(MyFlowDoc)

        GetPrintPreviewTemplates.ShowPopup = True

    End Sub

    Private Sub OnInsertImage(ByVal param As Object)
        Dim pointer = m_caretPos
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.FileName = "Image" ' Default file name
        dlg.DefaultExt = ".jpg" ' Default file extension
        dlg.Filter = ("Image files (.jpg, .jpeg, .bmp, .gif, .png)|*.jpg;*.jpeg;*.bmp;*.gif;*.png") ' Filter files by extension

        Dim result = dlg.ShowDialog()

        ' Process open file dialog box results
        If (result = True) Then
            Dim imagePath As String = dlg.FileName
            ' The upload folder comes from the UploadedDirectory app setting and is created if it
            ' is missing.
            Dim destinationDir As String = ConfigurationManager.AppSettings("UploadedDirectory")
            If (Not System.IO.Directory.Exists(destinationDir)) Then
                System.IO.Directory.CreateDirectory(destinationDir)
            End If

            Dim imageWidth As Integer
            ' The image is opened only to read its pixel width. The Using block releases the file
            ' before it is copied. That width becomes the Width attribute of the inserted Image.
            Using i As System.Drawing.Image = System.Drawing.Image.FromFile(imagePath, True)
                imageWidth = i.Width
            End Using

            ' Copies the original file to specified location, under a distinct name when the
            ' file name is already taken.
            Dim destFileName As String = Path.GetFileName(imagePath)
            If (File.Exists(destinationDir + "\" + destFileName)) Then
                ' A taken name gets a 32-digit hex GUID suffix, so "logo.png" becomes
                ' "logo_<guid>.png". The copy therefore never overwrites an earlier upload.
                destFileName = Path.GetFileNameWithoutExtension(imagePath) + "_" + Guid.NewGuid().ToString("N") + Path.GetExtension(imagePath)
            End If
            File.Copy(imagePath, destinationDir + "\" + destFileName, True)
            Dim DocImagePath As String = "pack://siteoforigin:,,,/" + destinationDir + "\" _
             + destFileName
            DocImagePath = Replace(DocImagePath, "\", "/")

            Dim Separators() As String = {"<", ">"}
            Dim Text_Array() As String
            ' With no document yet, an empty one is created and then normalized the same way as
            ' loaded content.
            If (m_DocumentXaml Is Nothing) Then
                m_DocumentXaml = "<FlowDocument PagePadding=""5,0,5,0"" AllowDrop=""True"" xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""></FlowDocument>"
                m_DocumentXaml = Replace(m_DocumentXaml, "<FlowDocument PagePadding=", "<FlowDocument FontFamily=""arial, courier, times"" ColumnWidth=""672"" ColumnGap=""0"" ColumnRuleWidth=""0"" PageWidth=""720"" PageHeight=""1056"" PagePadding=")
                m_DocumentXaml = Replace(m_DocumentXaml, "ColumnWidth=""720""", "ColumnWidth=""672""")
            End If
            ' Splitting "<A><B>x</B></A>" on both brackets gives "", "A", "", "B", "x", "/B", "",
            ' "/A", "". Even positions are text and odd positions are tags. The scheme needs the
            ' XAML to hold no raw angle brackets inside text or attribute values.
            Text_Array = m_DocumentXaml.Split(Separators, System.StringSplitOptions.None)
            ' The image is wrapped in its own Paragraph, so it is spliced in between paragraphs
            ' rather than inside one.
            Dim strImg As String = "<Paragraph><InlineUIContainer>" &
                                    "<Image Source=""" & DocImagePath &
                                    """ Width=""" & imageWidth & """ ></Image></InlineUIContainer></Paragraph>"
            Dim previous As String = String.Empty
            Dim txt_length As Integer = 0
            Dim gotImage As Boolean = False
            ' With empty entries kept, tokens alternate between text and tag, starting with
            ' the text before the first tag.
            Dim isTag As Boolean = True
            For Each element As String In Text_Array
                isTag = Not isTag
                If (element.Length > 0) Then
                    ' Tag tokens get their brackets back. Any other token goes to the text
                    ' branch below: it is copied without brackets and its length is added to
                    ' txt_length.
                    If (isTag) Then
                        If (Not gotImage) Then
                            If (Left(element, 13) = "/FlowDocument") Then
                                previous = previous & strImg
                                gotImage = True
                            End If
                        End If
                        previous = previous & "<" & element & ">"
                        If (Not gotImage) Then
                            ' The image goes after the first closing Paragraph reached once
                            ' the text seen so far is longer than the caret offset. Example:
                            ' with caret offset 10 and paragraphs "Hello" and "World!!", the
                            ' count reaches 12 after the second paragraph, so the image
                            ' follows it. If the text never passes the offset, the image goes
                            ' just before the closing FlowDocument tag.
                            If (txt_length > m_caretOffSet) Then
                                If (Left(element, 10) = "/Paragraph") Then
                                    previous = previous & strImg
                                    gotImage = True
                                End If
                            End If
                        End If
                    Else
                        ' txt_length counts raw XAML text between tags, so an escaped "&amp;"
                        ' counts as five characters toward the caret comparison.
                        txt_length = txt_length + element.Length
                        previous = previous & element
                    End If
                Else
                End If
            Next
            ' Dropping the empty tokens is lossless, because they only sit between adjacent tags.
            ' The rebuilt string is written straight to the field, so this insert does not mark
            ' the page dirty and does not run validation.
            m_DocumentXaml = previous
            RaisePropertyChanged("DocumentXaml")

        End If
    End Sub


    Private Sub OnAddLanguageCommand(ByVal param As Object)

    End Sub

    ''' <summary>
    ''' Builds Table markup from the InsertTable popup's selections and splices it into the XAML,
    ''' using the same token walk as image insertion. m_GetInsertTable and its selected items must
    ''' be set.
    ''' </summary>
    Private Sub OnPopupClosed()
        Dim _Top As Integer
        Dim _Bottom As Integer
        Dim _Left As Integer
        Dim _Right As Integer

        ' Border ID 0 sets no sides, 1 sets all four, 2 right, 3 left, 4 top and 5 bottom, each to
        ' the selected size. Any other ID leaves all four sides at 0.
        Select Case m_GetInsertTable.SelectedBorder.ID
            Case 0
                _Top = 0
                _Bottom = 0
                _Left = 0
                _Right = 0
            Case 1
                _Top = m_GetInsertTable.SelectedSize.ID
                _Bottom = m_GetInsertTable.SelectedSize.ID
                _Left = m_GetInsertTable.SelectedSize.ID
                _Right = m_GetInsertTable.SelectedSize.ID
            Case 2
                _Top = 0
                _Bottom = 0
                _Left = 0
                _Right = m_GetInsertTable.SelectedSize.ID
            Case 3
                _Top = 0
                _Bottom = 0
                _Left = m_GetInsertTable.SelectedSize.ID
                _Right = 0
            Case 4
                _Top = m_GetInsertTable.SelectedSize.ID
                _Bottom = 0
                _Left = 0
                _Right = 0
            Case 5
                _Top = 0
                _Bottom = m_GetInsertTable.SelectedSize.ID
                _Left = 0
                _Right = 0
        End Select

        Dim sTable As String = String.Empty
        ' Cell spacing, the column and row counts and the cell padding all come from the popup.
        ' For example, 2 rows and 3 columns give 6 cells, each holding an empty Paragraph. A count
        ' of 0 produces no columns or rows.
        sTable = "<Table CellSpacing=""" & m_GetInsertTable.SelectedSpacing.ID & """>"
        sTable = sTable & "<Table.Columns>"
        For j As Integer = 1 To m_GetInsertTable.SelectedNumberOfColumns Step 1
            sTable = sTable & "<TableColumn />"
        Next
        sTable = sTable & "</Table.Columns>"
        sTable = sTable & "<TableRowGroup>"
        For i As Integer = 1 To m_GetInsertTable.SelectedNumberOfRows Step 1
            sTable = sTable & "<TableRow>"
            For j As Integer = 1 To m_GetInsertTable.SelectedNumberOfColumns Step 1
                sTable = sTable + "<TableCell Padding=""" & m_GetInsertTable.SelectedPadding.ID & """ BorderBrush=""Black"""
                ' Each side is half the selected size, written in the order Left, Top, Right,
                ' Bottom. A size of 3 gives 1.5 on each chosen side.
                sTable += " BorderThickness = """ & _Left / 2 & "," & _Top / 2 & "," & _Right / 2 & "," & _Bottom / 2 & """ > "
                sTable = sTable & "<Paragraph />"
                sTable = sTable & "</TableCell>"
            Next
            sTable = sTable & "</TableRow>"
        Next
        sTable = sTable & "</TableRowGroup>"
        sTable = sTable & "</Table>"

        Dim Separators() As String = {"<", ">"}
        Dim Text_Array() As String
        ' With no document yet, an empty one is created and normalized as in image insertion.
        If (m_DocumentXaml Is Nothing) Then
            m_DocumentXaml = "<FlowDocument PagePadding=""5,0,5,0"" AllowDrop=""True"" xmlns=""http://schemas.microsoft.com/winfx/2006/xaml/presentation""></FlowDocument>"
            m_DocumentXaml = Replace(m_DocumentXaml, "<FlowDocument PagePadding=", "<FlowDocument FontFamily=""arial, courier, times"" ColumnWidth=""672"" ColumnGap=""0"" ColumnRuleWidth=""0"" PageWidth=""720"" PageHeight=""1056"" PagePadding=")
            m_DocumentXaml = Replace(m_DocumentXaml, "ColumnWidth=""720""", "ColumnWidth=""672""")
        End If
        ' Uses the same bracket split as image insertion: empty tokens sit between adjacent tags
        ' and are dropped in the rebuild.
        Text_Array = m_DocumentXaml.Split(Separators, System.StringSplitOptions.None)
        Dim previous As String = String.Empty
        Dim txt_length As Integer = 0
        Dim gotTable As Boolean = False
        Dim isTag As Boolean = True
        For Each element As String In Text_Array
            isTag = Not isTag
            If (element.Length > 0) Then
                ' Tokens alternate between text and tag, so every existing tag, including
                ' Table, TableRow, TableCell and InlineUIContainer, keeps its brackets.
                If (isTag) Then
                    If (Not gotTable) Then
                        ' Checked before the tag is appended. A table not yet placed when the
                        ' closing FlowDocument tag is reached goes just before that tag, at the
                        ' end of the document.
                        If (Left(element, 13) = "/FlowDocument") Then
                            previous = previous & sTable
                            gotTable = True
                        End If
                    End If
                    previous = previous & "<" & element & ">"
                    If (Not gotTable) Then
                        ' A caret offset below 5 puts the table straight after the opening
                        ' FlowDocument tag, at the very top. The tag token includes its
                        ' attributes, so only its first 12 characters are compared.
                        If (m_caretOffSet < 5) Then
                            If (Left(element, 12) = "FlowDocument") Then
                                previous = previous & sTable
                                gotTable = True
                            End If
                        End If
                    End If
                    If (Not gotTable) Then
                        ' The threshold is 10 characters before the caret. For example, with
                        ' offset 30 and paragraphs "Dear family," (12) and "See you soon." (13),
                        ' the count is 25 after the second paragraph, which passes 20, so the
                        ' table follows it. For offsets 5 to 9 the threshold is negative, so the
                        ' first closing Paragraph is used.
                        If (txt_length > (m_caretOffSet - 10)) Then
                            If (Left(element, 10) = "/Paragraph") Then
                                previous = previous & sTable
                                gotTable = True
                            End If
                        End If
                    End If
                Else
                    txt_length = txt_length + element.Length
                    previous = previous & element
                End If
            Else
            End If
        Next
        ' Written to the field directly, so inserting a table does not mark the page dirty and
        ' does not run validation.
        m_DocumentXaml = previous
        RaisePropertyChanged("DocumentXaml")
    End Sub


#End Region

#Region " Properties "

    Private m_NotificationName As String
    ''' <summary>
    ''' Bound to the subject text. Save copies it into the template's Subject.
    ''' </summary>
    Public Property NotificationName As String
        Get
            Return m_NotificationName
        End Get
        Set(value As String)
            ' Calls Equals on the current value, so m_NotificationName must already be
            ' non-Nothing. A real change marks the page dirty, revalidates and notifies.
            If Not NotificationName.Equals(value) Then
                m_NotificationName = value
                PageIsDirty = True
                ValidateNotificationName()
                RaisePropertyChanged("NotificationName")
            End If
            ' Runs on every assignment, changed or not, and substitutes any "1infield" marker in
            ' the XAML.
            ReplacePastedField()
        End Set
    End Property

    Private m_NotificationHeader As String
    ''' <summary>
    ''' Display-only heading. Setting it does not mark the page dirty, and Save does not read it.
    ''' </summary>
    Public Property NotificationHeader As String
        Get
            Return m_NotificationHeader
        End Get
        Set(value As String)
            m_NotificationHeader = value
            RaisePropertyChanged("NotificationHeader")
        End Set
    End Property

    Private m_DocumentXaml As String
    ''' <summary>
    ''' Bound to the editor's XAML. Code inside the class that writes m_DocumentXaml directly
    ''' bypasses everything this setter does.
    ''' </summary>
    Public Property DocumentXaml As String
        Get
            Return m_DocumentXaml
        End Get
        Set(value As String)
            m_DocumentXaml = value
            ' The marker is substituted before the change is announced, so bound views receive the
            ' substituted text.
            ReplacePastedField()
            PageIsDirty = True
            RaisePropertyChanged("DocumentXaml")
            ValidateDocumentXaml()
        End Set
    End Property

    Private m_NotificationDescription As String
    Public Property NotificationDescription As String
        Get
            Return m_NotificationDescription
        End Get
        Set(value As String)
            m_NotificationDescription = value
        End Set
    End Property

    Private m_TemplateFieldText As String
    ''' <summary>
    ''' Replacement text for the "1infield" marker. Setting it rewrites nothing by itself. The next
    ''' DocumentXaml or NotificationName assignment applies it.
    ''' </summary>
    Public Property TemplateFieldText As String
        Get
            Return m_TemplateFieldText
        End Get
        Set(value As String)
            m_TemplateFieldText = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as an empty instance and is replaced in the constructor by the template that was
    ''' looked up.
    ''' </summary>
    Private m_CommunicationTemplate As New CommunicationTemplate

    ''' <summary>
    ''' Gets or sets the current CommunicationTemplate model
    ''' </summary>
    ''' <value>The CommunicationTemplate model object</value>
    ''' <returns>The CommunicationTemplate model object</returns>
    Public Property CommunicationTemplate As CommunicationTemplate
        Get
            Return m_CommunicationTemplate
        End Get
        Set(value As CommunicationTemplate)
            m_CommunicationTemplate = value
        End Set
    End Property

    Private m_TemplateList As List(Of TemplateField)
    ''' <summary>
    ''' The same list instance backs GroupedCommunicationTemplateFields and is built once in the
    ''' constructor.
    ''' </summary>
    Public ReadOnly Property CommunicationTemplateList As List(Of TemplateField)
        Get
            Return m_TemplateList
        End Get
    End Property

    Private m_ClinicTemplateList As ObservableCollection(Of CommunicationTemplateFields)
    Public ReadOnly Property ClinicTemplateList As ObservableCollection(Of CommunicationTemplateFields)
        Get
            Return m_ClinicTemplateList
        End Get
    End Property

    Private m_ParticipantTemplateList As ObservableCollection(Of CommunicationTemplateFields)
    Public ReadOnly Property ParticipantTemplateList As ObservableCollection(Of CommunicationTemplateFields)
        Get
            Return m_ParticipantTemplateList
        End Get
    End Property

    Private m_SelectedTemplate As CommunicationTemplateFields
    Public Property SelectedTemplate As CommunicationTemplateFields
        Get
            Return m_SelectedTemplate
        End Get
        Set(ByVal value As CommunicationTemplateFields)
            m_SelectedTemplate = value
            RaisePropertyChanged("SelectedTemplate")
        End Set
    End Property

    Private m_ClipboardText As String
    Public Property ClipboardText As String
        Get
            Return m_ClipboardText
        End Get
        Set(ByVal value As String)
            m_ClipboardText = value
        End Set
    End Property


    Private m_SelectedCommunicationTemplateField As TemplateField
    ''' <summary>
    ''' Every assignment raises the event that inserts "&lt;Name&gt;" at the caret, even when the
    ''' same field is chosen again, because there is no equality check.
    ''' </summary>
    Public Property SelectedCommunicationTemplateField As TemplateField
        Get
            Return m_SelectedCommunicationTemplateField
        End Get
        Set(value As TemplateField)
            m_SelectedCommunicationTemplateField = value
            RaisePropertyChanged("SelectedCommunicationTemplateField")
            RaiseEvent SelectedTemplateItemChanged()
        End Set
    End Property
    Private m_GroupedCommunicationTemplateFields As ListCollectionView
    Public Property GroupedCommunicationTemplateFields As ListCollectionView
        Get
            Return m_GroupedCommunicationTemplateFields
        End Get
        Set(value As ListCollectionView)
            m_GroupedCommunicationTemplateFields = value
            RaisePropertyChanged("GroupedCommunicationTemplateFields")
        End Set
    End Property

    Private m_GetPrintPreviewTemplates As PrintPreviewTemplate
    ''' <summary>
    ''' A new preview object is assigned on each preview command, replacing the one before.
    ''' </summary>
    Public Property GetPrintPreviewTemplates As PrintPreviewTemplate
        Get
            Return m_GetPrintPreviewTemplates
        End Get
        Set(value As PrintPreviewTemplate)
            m_GetPrintPreviewTemplates = value
            RaisePropertyChanged("GetPrintPreviewTemplates")
        End Set
    End Property

    Private m_GetMonthPickerPopup As ManageCommunicationTemplates
    Public Property GetMonthPickerPopup As ManageCommunicationTemplates
        Get
            Return m_GetMonthPickerPopup
        End Get
        Set(ByVal value As ManageCommunicationTemplates)
            m_GetMonthPickerPopup = value
            RaisePropertyChanged("GetMonthPickerPopup")
        End Set
    End Property


    Private m_EditorFocus As Boolean
    Public Property EditorFocus As Boolean
        Get
            Return m_EditorFocus
        End Get
        Set(ByVal value As Boolean)
            m_EditorFocus = value
            RaisePropertyChanged("EditorFocus")
        End Set
    End Property

    Private m_IsInsertVisible As Boolean
    Public Property IsInsertVisible As Boolean
        Get
            Return m_IsInsertVisible
        End Get
        Set(ByVal value As Boolean)
            m_IsInsertVisible = value
            RaisePropertyChanged("IsInsertVisible")
        End Set
    End Property

    Private m_caretPos As TextPointer

    ''' <summary>
    ''' Position in the editor's live FlowDocument where merge fields are inserted. Nothing is
    ''' inserted while it is Nothing.
    ''' </summary>
    Public Property caretPos() As TextPointer
        Get
            Return m_caretPos
        End Get
        Set(value As TextPointer)
            m_caretPos = value
            Me.RaisePropertyChanged("caretpos")
        End Set
    End Property

    Public Property SelectionStart As Integer

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_FlowDoc As FlowDocument
    Public Property FlowDoc As FlowDocument
        Get
            Return m_FlowDoc
        End Get
        Set(value As FlowDocument)
            m_FlowDoc = value
            Me.RaisePropertyChanged("FlowDoc")
        End Set
    End Property
    Private m_caretOffSet As Integer
    ''' <summary>
    ''' Character offset of the caret. Image and table insertion compare it with counts of raw XAML
    ''' text characters.
    ''' </summary>
    Public Property caretOffSet As Integer
        Get
            Return m_caretOffSet
        End Get
        Set(value As Integer)
            m_caretOffSet = value
            Me.RaisePropertyChanged("caretOffSet")
        End Set
    End Property


#End Region

#Region "Popup Methods"

    Private m_GetInsertTable As InsertTable
    ''' <summary>
    ''' Holds the table popup's selections. OnPopupClosed reads its border, size, spacing, padding
    ''' and row and column counts.
    ''' </summary>
    Public Property GetInsertTable As InsertTable
        Get
            Return m_GetInsertTable
        End Get
        Set(value As InsertTable)
            m_GetInsertTable = value
            Me.RaisePropertyChanged("GetInsertTable")
        End Set
    End Property
#End Region

#Region "Language Templates"

    Private m_TemplateLanguages As New List(Of LanguageRead)
    ''' <summary>
    ''' Filled in the constructor with a copy of the configured languages. The constructor's default
    ''' pick takes only active ones.
    ''' </summary>
    Public Property TemplateLanguages As List(Of LanguageRead)
        Get
            Return m_TemplateLanguages
        End Get
        Set(value As List(Of LanguageRead))
            m_TemplateLanguages = value
            Me.RaisePropertyChanged("TemplateLanguages")
        End Set
    End Property

    Private m_SelectedTemplateLanguage As LanguageRead
    ''' <summary>
    ''' Remembers the old value before overwriting it, so that answering No in the create prompt can
    ''' restore it. The event then runs the dirty check and the language switch. Setting the same
    ''' language again runs that path again.
    ''' </summary>
    Public Property SelectedTemplateLanguage As LanguageRead
        Get
            Return m_SelectedTemplateLanguage
        End Get
        Set(value As LanguageRead)
            m_PreviousSelectedTemplateLanguage = m_SelectedTemplateLanguage
            m_SelectedTemplateLanguage = value
            Me.RaisePropertyChanged("SelectedTemplateLanguage")
            'Change the language
            RaiseEvent SelectedTemplateLanguageChanged()
        End Set
    End Property

    Private m_CommunicationTemplateContents As New List(Of CommunicationTemplateContent)
    ''' <summary>
    ''' Reloaded from storage after a new language content is added, so it matches what was
    ''' persisted.
    ''' </summary>
    Public Property CommunicationTemplateContents As List(Of CommunicationTemplateContent)
        Get
            Return m_CommunicationTemplateContents
        End Get
        Set(value As List(Of CommunicationTemplateContent))
            m_CommunicationTemplateContents = value
            Me.RaisePropertyChanged("CommunicationTemplateContents")
        End Set
    End Property

    Private m_SelectedCommunicationTemplateContent As CommunicationTemplateContent
    ''' <summary>
    ''' The content entry that Save writes m_DocumentXaml into.
    ''' </summary>
    Public Property SelectedCommunicationTemplateContent As CommunicationTemplateContent
        Get
            Return m_SelectedCommunicationTemplateContent
        End Get
        Set(value As CommunicationTemplateContent)
            m_SelectedCommunicationTemplateContent = value
            Me.RaisePropertyChanged("SelectedCommunicationTemplateContent")
        End Set
    End Property

    Private m_PreviousSelectedTemplateLanguage As LanguageRead
    ''' <summary>
    ''' Written by the SelectedTemplateLanguage setter. The create prompt reads it back when the
    ''' user declines.
    ''' </summary>
    Public Property PreviousSelectedTemplateLanguage As LanguageRead
        Get
            Return m_PreviousSelectedTemplateLanguage
        End Get
        Set(value As LanguageRead)
            m_PreviousSelectedTemplateLanguage = value
            Me.RaisePropertyChanged("PreviousSelectedTemplateLanguage")
        End Set
    End Property

#End Region

#Region "Menu Pressed"

    Private m_MenuPressed As Boolean
    ''' <summary>
    ''' Acts as a trigger: the assigned value is ignored and the stored flag stays False. Each set
    ''' stores "&lt;Name&gt;" of the selected field as clipboard text and inserts that field at the
    ''' caret, so a field must be selected.
    ''' </summary>
    Public Property MenuPressed As Boolean
        Get
            Return m_MenuPressed
        End Get
        Set(ByVal value As Boolean)
            m_MenuPressed = False

            RaisePropertyChanged("SelectedCommunicationTemplateField")
            m_ClipboardText = "<" + m_SelectedCommunicationTemplateField.Name + ">"

            OnSelectedTemplateItemChanged()
        End Set
    End Property

    ''' <summary>
    ''' If the menu is pressed text insets can inherit the fields. 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_MenuAppointmentDate As Boolean
    ''' <summary>
    ''' Same trigger pattern as MenuPressed. A selected field is required, because its Name is read.
    ''' </summary>
    Public Property MenuAppointmentDate As Boolean
        Get
            Return m_MenuAppointmentDate
        End Get
        Set(ByVal value As Boolean)
            m_MenuAppointmentDate = False
            m_ClipboardText = "<" + m_SelectedCommunicationTemplateField.Name + ">"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuAppointmentStaff As Boolean
    ''' <summary>
    ''' Trigger property: the flag stays False and the clipboard text becomes a fixed double-bracket
    ''' string. The insertion that follows still uses the selected field's name, not this fixed
    ''' text. The menu properties below repeat this pattern with other fixed strings.
    ''' </summary>
    Public Property MenuAppointmentStaff As Boolean
        Get
            Return m_MenuAppointmentStaff
        End Get
        Set(value As Boolean)
            m_MenuAppointmentStaff = False
            m_ClipboardText = "<<Appointment Staff>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuAppointmentTime As Boolean
    Public Property MenuAppointmentTime As Boolean
        Get
            Return m_MenuAppointmentTime
        End Get
        Set(value As Boolean)
            m_MenuAppointmentTime = False
            m_ClipboardText = "<<Appointment Time>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuAppointmentType As Boolean
    Public Property MenuAppointmentType As Boolean
        Get
            Return m_MenuAppointmentType
        End Get
        Set(value As Boolean)
            m_MenuAppointmentType = False
            m_ClipboardText = "<<Appointment Type>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuClinicCity As Boolean
    Public Property MenuClinicCity As Boolean
        Get
            Return m_MenuClinicCity
        End Get
        Set(value As Boolean)
            m_MenuClinicCity = False
            m_ClipboardText = "<<Clinic City>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuClinicEmail As Boolean
    Public Property MenuClinicEmail As Boolean
        Get
            Return m_MenuClinicEmail
        End Get
        Set(value As Boolean)
            m_MenuClinicEmail = False
            m_ClipboardText = "<<Clinic Email Address>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuClinicAddress As Boolean
    Public Property MenuClinicAddress As Boolean
        Get
            Return m_MenuClinicAddress
        End Get
        Set(value As Boolean)
            m_MenuClinicAddress = False
            m_ClipboardText = "<<Clinic Mailing Address>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    ''' <summary>
    ''' Same trigger pattern: the clipboard text is fixed, and the insertion uses the selected
    ''' field.
    ''' </summary>
    Private m_MenuClinicName As Boolean
    Public Property MenuClinicName As Boolean
        Get
            Return m_MenuClinicName
        End Get
        Set(value As Boolean)
            m_MenuClinicName = False
            m_ClipboardText = "<<Clinic Name>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuClinicPhone As Boolean
    Public Property MenuClinicPhone As Boolean
        Get
            Return m_MenuClinicPhone
        End Get
        Set(value As Boolean)
            m_MenuClinicPhone = False
            m_ClipboardText = "<<Clinic Phone Number>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuClinicState As Boolean
    Public Property MenuClinicState As Boolean
        Get
            Return m_MenuClinicState
        End Get
        Set(value As Boolean)
            m_MenuClinicState = False
            m_ClipboardText = "<<Clinic State>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuClinicZip As Boolean
    Public Property MenuClinicZip As Boolean
        Get
            Return m_MenuClinicZip
        End Get
        Set(value As Boolean)
            m_MenuClinicZip = False
            m_ClipboardText = "<<Clinic Zip Code>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuClinicWeb As Boolean
    Public Property MenuClinicWeb As Boolean
        Get
            Return m_MenuClinicWeb
        End Get
        Set(value As Boolean)
            m_MenuClinicWeb = False
            m_ClipboardText = "<<WIC Web Site Address>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuFamilyCity As Boolean
    Public Property MenuFamilyCity As Boolean
        Get
            Return m_MenuFamilyCity
        End Get
        Set(value As Boolean)
            m_MenuFamilyCity = False
            m_ClipboardText = "<<Family City>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuFamilyEmail As Boolean
    Public Property MenuFamilyEmail As Boolean
        Get
            Return m_MenuFamilyEmail
        End Get
        Set(value As Boolean)
            m_MenuFamilyEmail = False
            m_ClipboardText = "<<Family Email Address>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    ''' <summary>
    ''' Same trigger pattern: the clipboard text is fixed, and the insertion uses the selected
    ''' field.
    ''' </summary>
    Private m_MenuFamilyFirstName As Boolean
    Public Property MenuFamilyFirstName As Boolean
        Get
            Return m_MenuFamilyFirstName
        End Get
        Set(value As Boolean)
            m_MenuFamilyFirstName = False
            m_ClipboardText = "<<Family First Name>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuFamilyLastName As Boolean
    Public Property MenuFamilyLastName As Boolean
        Get
            Return m_MenuFamilyLastName
        End Get
        Set(value As Boolean)
            m_MenuFamilyLastName = False
            m_ClipboardText = "<<Family Last Name>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuFamilyAddress As Boolean
    Public Property MenuFamilyAddress As Boolean
        Get
            Return m_MenuFamilyAddress
        End Get
        Set(value As Boolean)
            m_MenuFamilyAddress = False
            m_ClipboardText = "<<Family Mailing Address>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuFamilyPhone As Boolean
    Public Property MenuFamilyPhone As Boolean
        Get
            Return m_MenuFamilyPhone
        End Get
        Set(value As Boolean)
            m_MenuFamilyPhone = False
            m_ClipboardText = "<<Family Phone Number>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuFamilyState As Boolean
    Public Property MenuFamilyState As Boolean
        Get
            Return m_MenuFamilyState
        End Get
        Set(value As Boolean)
            m_MenuFamilyState = False
            m_ClipboardText = "<<Family State>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    Private m_MenuFamilyZip As Boolean
    Public Property MenuFamilyZip As Boolean
        Get
            Return m_MenuFamilyZip
        End Get
        Set(value As Boolean)
            m_MenuFamilyZip = False
            m_ClipboardText = "<<Family Zip Code>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

    ''' <summary>
    ''' Same trigger pattern: the clipboard text is fixed, and the insertion uses the selected
    ''' field.
    ''' </summary>
    Private m_MenuTodaysDate As Boolean
    Public Property MenuTodaysDate As Boolean
        Get
            Return m_MenuTodaysDate
        End Get
        Set(value As Boolean)
            m_MenuTodaysDate = False
            m_ClipboardText = "<<Todays Date>>"
            OnSelectedTemplateItemChanged()
        End Set
    End Property

#End Region

#Region " Commands "

    ''' <summary>
    ''' Each read builds a new RelayCommand around the handler, so bindings that read the property
    ''' again get a fresh command object.
    ''' </summary>
    Public ReadOnly Property MenuPasteCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnMenuPasteCommand)
        End Get
    End Property


    ''' <summary>
    ''' Routes the save button to OnSave, which validates, saves only a dirty page and navigates
    ''' back on success.
    ''' </summary>
    Public ReadOnly Property SaveTemplateCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' Routes cancel to OnCancel, which navigates back without any save prompt.
    ''' </summary>
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Public ReadOnly Property AddLanguageCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddLanguageCommand)
        End Get
    End Property

#End Region

End Class
