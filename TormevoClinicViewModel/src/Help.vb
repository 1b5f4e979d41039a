''' <summary>
''' Holds the file name of every help and training page as a Shared read-only property, so callers
''' read Help.Name and never need an instance. Each value is a bare file name with its .htm
''' extension and no folder, so whatever opens the page has to supply the location. No property
''' returns Nothing or an empty string, and nothing here checks that the file exists.
''' </summary>
Public Class Help
    ''' <summary>
    ''' Private so the class cannot be instantiated. It has no instance members, so an instance
    ''' would serve no purpose.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' These are properties, not Const fields. A Const value is copied into calling assemblies at
    ''' compile time, while a property is read at run time. Changing a literal here therefore
    ''' reaches callers in other assemblies without rebuilding them.
    ''' </summary>
    Public Shared ReadOnly Property FiftyPercent_Vendor_Analysis As String
        Get
            ' A Visual Basic identifier cannot start with a digit, so the property spells out the
            ' number that begins the file name. The literal keeps the digits.
            Return "50_Percent_Vendor_Analysis__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Mirrors Add_New_Assessment_Question_Vendor just below. The two literals are identical except
    ''' for the word inside the parentheses, so any edit to the shared part of the name has to be
    ''' made in both entries to keep the pair matching.
    ''' </summary>
    Public Shared ReadOnly Property Add_New_Assessment_Question_Clinic As String
        Get
            ' The literal is the exact file name, including the parentheses and the
            ' double-underscore __POPUP suffix. Identifiers cannot hold parentheses, hyphens or
            ' dots, so the property drops them. A file name therefore cannot be rebuilt from its
            ' property name and has to be copied from the literal.
            Return "Add_New_Assessment_Question_(Clinic)__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Add_New_Assessment_Question_Vendor As String
        Get
            ' Both assessment-question popups end in __POPUP, while the
            ' Manage_Assessment_Questions pages further down end in __SCREEN. The suffix tells a
            ' caller whether it gets the popup help for adding a question or the screen help for
            ' the list.
            Return "Add_New_Assessment_Question_(Vendor)__POPUP.htm"
        End Get
    End Property

    ''' <summary>
    ''' Follows the Add_Name__POPUP pattern also used by Add_Participant and Add_Role below. Here
    ''' the property name plus the suffix and extension gives the literal exactly.
    ''' </summary>
    Public Shared ReadOnly Property Add_New_Package_Type As String
        Get
            Return "Add_New_Package_Type__POPUP.htm"
        End Get
    End Property

    ''' <summary>
    ''' The property has a Get accessor and no Set, so code such as Help.Add_Participant = "x" does
    ''' not compile. No caller can redirect a page at run time; changing a page means editing this
    ''' literal.
    ''' </summary>
    Public Shared ReadOnly Property Add_Participant As String
        Get
            Return "Add_Participant__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Add_Role As String
        Get
            ' Edit_Role further down also returns a __POPUP page, so adding and editing a role
            ' both open popup help. Role_Maintenance returns a separate __SCREEN page, and
            ' Approve_Roles yet another.
            Return "Add_Role__POPUP.htm"
        End Get
    End Property

    ''' <summary>
    ''' NTE_Approval and NTE_Update further down also return __SCREEN pages and keep the
    ''' abbreviation as written. The three files share no common prefix, so a folder listing does
    ''' not group them.
    ''' </summary>
    Public Shared ReadOnly Property Apply_NTE_Rules As String
        Get
            Return "Apply_NTE_Rules__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Apply_Templates returns a screen page of its own. The appointment-template pages
    ''' (Number-based, Resource-based) and Scheduling_Templates_Training_Video return other files.
    ''' </summary>
    Public Shared ReadOnly Property Apply_Templates As String
        Get
            Return "Apply_Templates__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Clinic_Room_Navigation returns a page with no suffix, while this navigation page carries
    ''' __SCREEN. The suffix cannot be inferred from the word Navigation and has to be read from
    ''' each literal.
    ''' </summary>
    Public Shared ReadOnly Property Appointment_Type_Navigation As String
        Get
            Return "Appointment_Type_Navigation__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Approve_Roles As String
        Get
            ' A separate page from Role_Maintenance and Edit_Role. The three role entries are not
            ' interchangeable, and a caller has to pick the one that matches the screen it shows.
            Return "Approve_Roles__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Asset_Maintenance As String
        Get
            ' Asset_Maintenance and Asset_Templates below both end in __SCREEN and share the
            ' Asset_ prefix in the property and in the file, so the mapping here is direct.
            Return "Asset_Maintenance__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Asset_Templates As String
        Get
            Return "Asset_Templates__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Assigned_Risk_Factors As String
        Get
            ' Returns the screen page for risk factors assigned to a record. Maintain_Risk_Codes
            ' further down returns a different __SCREEN page.
            Return "Assigned_Risk_Factors__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Authorization_Packet As String
        Get
            ' Vendor_Authorization and Define_Authorization_Time_Frame return other files. The
            ' time-frame page is a __POPUP, and this packet page and Vendor_Authorization are
            ' __SCREEN pages.
            Return "Authorization_Packet__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Block_Appointment_Slots As String
        Get
            ' Property and file share the same words, so the literal is the property name with
            ' __SCREEN.htm appended.
            Return "Block_Appointment_Slots__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property BMI_Table As String
        Get
            ' This file has no __SCREEN or __POPUP suffix, unlike most entries. The suffix is part
            ' of each literal and cannot be assumed when adding or matching a page.
            Return "BMI_Table.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Breakdown_of_Total_Award As String
        Get
            ' A __POPUP page. Most entries whose names describe a breakdown or detail view here
            ' end in __POPUP, but Clinic_Detail and Regional_Area_Detail end in __SCREEN, so the
            ' suffix has to be copied from each literal.
            Return "Breakdown_of_Total_Award__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Breast_Pump_Follow_Up As String
        Get
            ' Breast_Pump_Follow_Up, Breast_Pump_Issuance and Breast_Pump_Return form a set of
            ' __SCREEN pages. Manage_Breast_Pump_Issuance_Questions further down is a separate
            ' screen for the issuance questions.
            Return "Breast_Pump_Follow_Up__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Breast_Pump_Issuance As String
        Get
            Return "Breast_Pump_Issuance__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Breast_Pump_Return As String
        Get
            Return "Breast_Pump_Return__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Build_Forecast_Model As String
        Get
            ' Build_Forecast_Model returns its own __SCREEN page. Manage_Forecast_Model returns
            ' Forecast_Model_Listing.htm, so the two forecast entries do not share a file-name
            ' stem.
            Return "Build_Forecast_Model__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Care_Plan_Detail As String
        Get
            ' Care_Plan_Detail, Care_Plan_Overview and Care_Plan_Summary have no suffix.
            ' Care_Plan_Training_Video returns CP__Care_Plan.htm, a fourth file on the same topic.
            Return "Care_Plan_Detail.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Care_Plan_Overview As String
        Get
            Return "Care_Plan_Overview.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Care_Plan_Summary As String
        Get
            Return "Care_Plan_Summary.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Caseload_Allocation As String
        Get
            ' Caseload_and_NSA_Allocation just below is a different __SCREEN page. The two
            ' literals differ by the _and_NSA insertion, so a search for Caseload_Allocation
            ' matches only this one.
            Return "Caseload_Allocation__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Caseload_and_NSA_Allocation As String
        Get
            Return "Caseload_and_NSA_Allocation__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Caseload_Overview As String
        Get
            ' Unlike the neighbouring Caseload_Allocation and Caseload_Restriction_List entries,
            ' this overview page has no __SCREEN suffix.
            Return "Caseload_Overview.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Caseload_Restriction_List As String
        Get
            ' Maintain_Caseload_Restriction_Criteria further down returns a separate page with no
            ' suffix. The two restriction entries split list and criteria help across different
            ' files.
            Return "Caseload_Restriction_List__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Cash_Outlook As String
        Get
            Return "Cash_Outlook__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Certification_Overview As String
        Get
            ' Certification_Overview has no suffix, while Certification_Signature and
            ' Certification_Summary just below both end in __SCREEN. The three do not share one
            ' naming rule.
            Return "Certification_Overview.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Certification_Signature As String
        Get
            Return "Certification_Signature__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Certification_Summary As String
        Get
            ' Subsequent_Certification further down and the Certification_of_ training entries
            ' return other files. This entry is the summary screen help.
            Return "Certification_Summary__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Change_Location As String
        Get
            ' Returns a __SCREEN page, the same kind as Change_Password just below.
            Return "Change_Location__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Change_Password As String
        Get
            Return "Change_Password__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Clinic_Detail As String
        Get
            ' Clinic_Detail and Regional_Area_Detail both end in __SCREEN. Maintain_Clinics
            ' returns a page with no suffix, so the detail help and the maintenance help are
            ' separate files.
            Return "Clinic_Detail__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Clinic_Family_Workflow_Dashboard As String
        Get
            ' Returns the dashboard page without a suffix. State_Family_Workflow_Dashboard near
            ' the end follows the same word pattern with State in place of Clinic and returns its
            ' own file.
            Return "Clinic_Family_Workflow_Dashboard.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Clinic_Master_Calendar As String
        Get
            ' Separate from the CP__Master_Calendar__ training page. This entry returns the
            ' calendar help with no suffix, and its file name begins with Clinic_.
            Return "Clinic_Master_Calendar.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Clinic_Room_Navigation As String
        Get
            ' Maintain_Clinic_Dashboard_Rooms further down returns a different page. This
            ' navigation page and that maintenance page both mention rooms but do not share a
            ' file.
            Return "Clinic_Room_Navigation.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Clinic_Search As String
        Get
            ' Clinic_Search ends in __SCREEN, while Family_Search further down ends in __POPUP.
            ' The same Search word does not imply the same kind of page.
            Return "Clinic_Search__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Close_Monitoring_Task As String
        Get
            ' Close_Monitoring_Task and Complete_Monitoring both return __POPUP pages.
            ' Record_Monitoring_Results and Monitoring_Visit return other files.
            Return "Close_Monitoring_Task__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Communication_Attachment As String
        Get
            ' The literal is the property name with __POPUP.htm appended.
            Return "Communication_Attachment__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Complete_Monitoring As String
        Get
            Return "Complete_Monitoring__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Configure_Initial_Obligation_Percentage As String
        Get
            ' No suffix on this file, although many configuration-style entries here end in
            ' __SCREEN.
            Return "Configure_Initial_Obligation_Percentage.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Confirm_Action_FIs_to_be_Voided As String
        Get
            ' The parentheses in the file name are dropped from the property name.
            Return "Confirm_Action_(FIs_to_be_Voided)__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Corporate_Banking_Information As String
        Get
            ' Vendor_Bank_Information further down has no suffix. This corporate page ends in
            ' __SCREEN, so the two banking entries differ in both wording and page kind.
            Return "Corporate_Banking_Information__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Entries named …_Training_Video return the CP__ page for a topic, not the screen help.
    ''' Several topics have both, such as Clinic_Family_Workflow_Dashboard, Data_Synchronization,
    ''' Quick_Appointments, Issue_Food_Instruments, New_Vendor, Local_Agency_Monitoring and
    ''' Manage_Food_Subcategory. In each pair the two properties return different files. This one
    ''' drops "Training_Video" and is named only Care_Plan in the file.
    ''' </summary>
    Public Shared ReadOnly Property Care_Plan_Training_Video As String
        Get
            Return "CP__Care_Plan.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Certification_of_Foster_Child_Training_Video As String
        Get
            ' A foster child also appears in
            ' CP__Certification_of_Pregnant_Woman-Foster_Child-Proxy.htm. That entry returns a
            ' different file, so neither entry can stand in for the other.
            Return "CP__Certification_of_Foster_Child.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Certification_of_InfantChildGuardianProxy_Training_Video As String
        Get
            ' The file separates the roles with hyphens, which the property name runs together.
            Return "CP__Certification_of_Infant-Child-Guardian-Proxy.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Certification_of_Nonbreastfeeding_ParticipantInfant_Training_Video As String
        Get
            ' Non-breastfeeding and Participant-Infant are hyphenated in the file but run together
            ' in the property.
            Return "CP__Certification_of_Non-breastfeeding_Participant-Infant.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Certification_of_Partially_Breastfeeding_ParticipantInfantProxyCaretaker_Training_Video As String
        Get
            ' Each hyphen in the file name is dropped from the property name.
            Return "CP__Certification_of_Partially_Breastfeeding_Participant-Infant-Proxy-Caretaker.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Certification_of_Pregnant_WomanFoster_ChildProxy_Training_Video As String
        Get
            ' The file name hyphenates Woman-Foster_Child-Proxy; the property joins those parts.
            Return "CP__Certification_of_Pregnant_Woman-Foster_Child-Proxy.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Changing_a_Food_Package_Training_Video As String
        Get
            ' Three food-package training pages exist: Changing_a_Food_Package,
            ' Defining_a_Food_Package and Food_Packages. Each returns its own CP__ file, and
            ' Edit_Default_Food_Packages returns the screen help.
            Return "CP__Changing_a_Food_Package.htm"
        End Get
    End Property

    ''' <summary>
    ''' Not the same page as Clinic_Family_Workflow_Dashboard above. This returns the CP__ training
    ''' page, and that one returns the dashboard help page.
    ''' </summary>
    Public Shared ReadOnly Property Clinic_Family_Workflow_Dashboard_Training_Video As String
        Get
            Return "CP__Clinic_Family_Workflow_Dashboard.htm"
        End Get
    End Property

    ''' <summary>
    ''' The _Training_Video suffix is added to a title that already ends in Training, so the word
    ''' appears twice in the property name but once in the file name.
    ''' </summary>
    Public Shared ReadOnly Property Create_Vendor_Training_Training_Video As String
        Get
            Return "CP__Create_Vendor_Training.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Data_Synchronization_Training_Video As String
        Get
            ' Returns the CP__ training page. Data_Synchronization, without the suffix, returns
            ' Data_Synchronization.htm.
            Return "CP__Data_Synchronization.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Defining_a_Food_Package_Training_Video As String
        Get
            ' The training file names keep small words such as a and of.
            ' CP__Defining_a_Food_Package.htm cannot be shortened to a Define_ form, and
            ' Define_Food returns an unrelated popup.
            Return "CP__Defining_a_Food_Package.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Food_Packages_Training_Video As String
        Get
            ' Plural here, while Changing_a_Food_Package and Defining_a_Food_Package use the
            ' singular. Each literal has to be copied as written.
            Return "CP__Food_Packages.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Generating_Reports_Training_Video As String
        Get
            ' Separate from Reports_Main_Menu and Report_Maintenance, which return __SCREEN help
            ' pages rather than this training page.
            Return "CP__Generating_Reports.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Getting_Started_Training_Video As String
        Get
            ' The training counterpart to the general overview pages.
            ' Tormevo_WIC_Training_Overview returns another file.
            Return "CP__Getting_Started.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Inventory_Training_Video As String
        Get
            ' Inventory_Survey and Search_Product_Inventory return __SCREEN pages. This returns
            ' the CP__ training page for the inventory topic as a whole.
            Return "CP__Inventory.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Issue_Food_Instruments_Training_Video As String
        Get
            ' Pairs with Issue_Food_Instruments, which returns Issue_Food_Instruments__SCREEN.htm.
            ' Both names share the topic, so choosing between them decides screen help versus the
            ' CP__ page.
            Return "CP__Issue_Food_Instruments.htm"
        End Get
    End Property

    ''' <summary>
    ''' This is not a training video and has no CP__ prefix, even though it sits among those
    ''' entries. Members are looked up by name, so their position in the class has no effect.
    ''' </summary>
    Public Shared ReadOnly Property Issue_FMNP_EBT_Card As String
        Get
            Return "Issue_FMNP_EBT_Card.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Issue_Formula_from_Inventory_Formula_Wizard_Training_Video As String
        Get
            ' The file wraps Formula_Wizard in parentheses, which the property name leaves out.
            Return "CP__Issue_Formula_from_Inventory_(Formula_Wizard).htm"
        End Get
    End Property

    Public Shared ReadOnly Property Issue_Prorated_Benefits_Paper_Training_Video As String
        Get
            ' The CP__ file repeats the property's words in the same order, so this mapping is
            ' direct once the prefix is added and the Training_Video suffix dropped.
            Return "CP__Issue_Prorated_Benefits_Paper.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Local_Agency_Monitoring_Training_Video As String
        Get
            ' Pairs with Local_Agency_Monitoring, which returns
            ' Local_Agency_Monitoring__SCREEN.htm. The self-monitoring training entry below is a
            ' third page with its own hyphenated file name.
            Return "CP__Local_Agency_Monitoring.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Local_Agency_Self_Monitoring_Training_Video As String
        Get
            ' The file hyphenates Self-Monitoring. The screen page Selfmonitoring_Results further
            ' down uses a lower-case m.
            Return "CP__Local_Agency_Self-Monitoring.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Customer_Service_Issues_Training_Video As String
        Get
            Return "CP__Maintain_Customer_Service_Issues.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Food_Subcategory_Training_Video As String
        Get
            ' Pairs with Manage_Food_Subcategory further down, which returns the __SCREEN page for
            ' the same topic.
            Return "CP__Manage_Food_Subcategory.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manual_Food_Instruments_Training_Video As String
        Get
            ' Generate_Manual_Food_Instruments and Match_Pending_Manual_FI_to_Participant_Issuance
            ' return __SCREEN pages. This training page is separate from both.
            Return "CP__Manual_Food_Instruments.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Master_Calendar_Scheduling_Rescheduling_and_Canceling_Appointments_Training_Video As String
        Get
            ' The file name drops "and" and puts a double underscore after Master_Calendar, so it
            ' does not follow the property name.
            Return "CP__Master_Calendar__Scheduling_Rescheduling_Canceling_Appointments.htm"
        End Get
    End Property

    Public Shared ReadOnly Property New_Vendor_Training_Video As String
        Get
            ' Pairs with New_Vendor further down, which returns New_Vendor__SCREEN.htm.
            Return "CP__New_Vendor.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Participant_Transfers_Training_Video As String
        Get
            ' The Transfer_ entries near the end of the class return __SCREEN pages for each kind
            ' of transfer. This is a single training page for the topic.
            Return "CP__Participant_Transfers.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Prescribe_Food_and_Issue_Benefits_Includes_Substitutions_Training_Video As String
        Get
            ' Includes_Substitutions is in parentheses in the file name only.
            Return "CP__Prescribe_Food_and_Issue_Benefits_(Includes_Substitutions).htm"
        End Get
    End Property

    Public Shared ReadOnly Property Quick_Appointments_Training_Video As String
        Get
            ' Pairs with Quick_Appointments, which returns Quick_Appointments__SCREEN.htm.
            Return "CP__Quick_Appointments.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Returning_Formula_Training_Video As String
        Get
            Return "CP__Returning_Formula.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Returning_Formula_EBT_Training_Video As String
        Get
            ' EBT is in parentheses in the file name. Returning_Formula_Training_Video above
            ' returns the page without it.
            Return "CP__Returning_Formula_(EBT).htm"
        End Get
    End Property

    Public Shared ReadOnly Property Scheduling_Templates_Training_Video As String
        Get
            ' Scheduling-template help is spread over Number-based and Resource-based
            ' appointment-template pages and Apply_Templates. This training page is separate from
            ' all three.
            Return "CP__Scheduling_Templates.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Subsequent_Certification_from_Infant_to_Child_Training_Video As String
        Get
            ' Subsequent certification has three training pages: Infant to Child, Pregnant to
            ' Breastfeeding, and Previously Expired Breastfeeding Woman. Subsequent_Certification
            ' returns the screen help.
            Return "CP__Subsequent_Certification_from_Infant_to_Child.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Subsequent_Certification_from_Pregnant_to_Breastfeeding_Training_Video As String
        Get
            ' The file name repeats the property's words after CP__, so renaming either side
            ' breaks the correspondence.
            Return "CP__Subsequent_Certification_from_Pregnant_to_Breastfeeding.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Subsequent_Certification_of_Previously_Expired_Breastfeeding_Woman_Training_Video As String
        Get
            ' The longest of the subsequent-certification training names. The file keeps every
            ' word of the property, including Previously_Expired.
            Return "CP__Subsequent_Certification_of_Previously_Expired_Breastfeeding_Woman.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Monitoring_and_Inventory_Surveys_Training_Video As String
        Get
            ' Inventory_Survey and Price_Survey return __SCREEN help pages. This training page
            ' covers monitoring and inventory surveys together.
            Return "CP__Vendor_Monitoring_and_Inventory_Surveys.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Risk_Analysis_and_Open_Investigation_Training_Video As String
        Get
            ' Pairs with Vendor_Risk_Analysis, which returns Vendor_Risk_Analysis__SCREEN.htm.
            ' Investigation returns another screen page.
            Return "CP__Vendor_Risk_Analysis_and_Open_Investigation.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Create_and_Maintain_Inventory_Product As String
        Get
            ' A __SCREEN page, while Search_Product_Inventory returns a separate screen for
            ' finding products.
            Return "Create_and_Maintain_Inventory_Product__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Create_New_Grant As String
        Get
            ' Create_New_Grant has no suffix, while Grant_Search returns a __SCREEN page.
            Return "Create_New_Grant.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Create_Survey_Distribution_List As String
        Get
            ' The literal matches the property name with .htm appended and no suffix.
            Return "Create_Survey_Distribution_List.htm"
        End Get
    End Property

    ''' <summary>
    ''' Inside this class, an unqualified Tormevo binds to this property rather than to the root
    ''' namespace, because type members are found before namespaces. Code added to this class must
    ''' write Global.Tormevo to reach the namespace.
    ''' </summary>
    Public Shared ReadOnly Property Tormevo As String
        Get
            Return "Tormevo.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Tormevo_WIC_Help_Overview As String
        Get
            ' Tormevo_WIC_Training_Overview just below returns a different file. The pair differs
            ' only in Help versus Training.
            Return "Tormevo_WIC_Help_Overview.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Tormevo_WIC_Training_Overview As String
        Get
            ' Overview, Tormevo and Tormevo_WIC_Help_Overview return other files. This is the
            ' entry point for the training pages.
            Return "Tormevo_WIC_Training_Overview.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Data_Synchronization As String
        Get
            Return "Data_Synchronization.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Define_Authorization_Time_Frame As String
        Get
            ' A __POPUP page. Vendor_Authorization and Authorization_Packet return __SCREEN pages.
            Return "Define_Authorization_Time_Frame__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Define_Farmers_Market_Season As String
        Get
            ' Unlike most of the Define_ entries here, this page has no suffix.
            Return "Define_Farmers_Market_Season.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Define_Food As String
        Get
            ' Define_Food and Define_Food_Purchase_Size are popups, while Define_Food_Baskets
            ' between them is a screen. Neighbouring Define_Food entries do not share a page kind.
            Return "Define_Food__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Define_Food_Baskets As String
        Get
            Return "Define_Food_Baskets__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Define_Food_Purchase_Size As String
        Get
            Return "Define_Food_Purchase_Size__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Define_Peer_Groups As String
        Get
            ' Define_Peer_Groups, Determine_Peer_Group and Peer_Group_Evaluation each return their
            ' own __SCREEN page. Define is plural and Determine is singular in both the property
            ' and the file.
            Return "Define_Peer_Groups__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Define_Rebate_Contract As String
        Get
            ' Search_Rebate_Contract returns a separate screen for finding contracts. This page
            ' covers defining one.
            Return "Define_Rebate_Contract__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Delayed_Signatures_for_Food_Instrument_Issuance As String
        Get
            ' No suffix, although the name reads like a screen. The literal matches the property
            ' name plus .htm.
            Return "Delayed_Signatures_for_Food_Instrument_Issuance.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Determine_Peer_Group As String
        Get
            ' Singular Peer_Group, while Define_Peer_Groups above is plural. The two file names
            ' follow their properties.
            Return "Determine_Peer_Group__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Dietary_and_Health As String
        Get
            ' The literal is the property name plus .htm, with no suffix.
            Return "Dietary_and_Health.htm"
        End Get
    End Property

    Public Shared ReadOnly Property EBT_ACH_Payment_Request As String
        Get
            ' Most of the EBT_ entries end in __SCREEN. EBT_Activity_History just below does not,
            ' so the suffix cannot be assumed for the group.
            Return "EBT_ACH_Payment_Request__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property EBT_Activity_History As String
        Get
            ' The one EBT_ entry in this run without __SCREEN.
            Return "EBT_Activity_History.htm"
        End Get
    End Property

    Public Shared ReadOnly Property EBT_Food_Override_Tool As String
        Get
            ' EBT_Food_Override_Tool, EBT_Override_Payment_Review and
            ' EBT_Payment_Override_Confirmation put Override in different positions. Each file
            ' name follows its own property exactly.
            Return "EBT_Food_Override_Tool__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property EBT_Override_Payment_Review As String
        Get
            ' Override comes before Payment here and after it in EBT_Payment_Override_Confirmation
            ' below, in both the property and the file.
            Return "EBT_Override_Payment_Review__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property EBT_Payment_Override_Confirmation As String
        Get
            Return "EBT_Payment_Override_Confirmation__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property EBT_Redemption_Discrepancies As String
        Get
            ' Search_EBT_Benefit_Reconciliation_Exception and the Search_EBT_Transactions_ entries
            ' further down return other EBT screen pages.
            Return "EBT_Redemption_Discrepancies__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property EcoSocial_Assessment As String
        Get
            ' The file name hyphenates Eco-Social and the property joins the two words. Copy the
            ' literal character for character rather than rebuilding it from the property name.
            Return "Eco-Social_Assessmentl.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Edit_Alternating_Food_Quantities As String
        Get
            ' Edit_Alternating_Food_Quantities, Edit_Category_Maximums and
            ' Edit_Default_Food_Packages end in __SCREEN. The Edit_ dashboard and reference-table
            ' entries after them have no suffix.
            Return "Edit_Alternating_Food_Quantities__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Edit_Category_Maximums As String
        Get
            Return "Edit_Category_Maximums__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Edit_Default_Food_Packages As String
        Get
            Return "Edit_Default_Food_Packages__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Edit_Finance_Dashboard As String
        Get
            ' Edit_Finance_Dashboard, Edit_Main_Dashboard and Edit_Vendor_Dashboard share one
            ' pattern: Edit_, an area, then _Dashboard.htm with no suffix.
            Return "Edit_Finance_Dashboard.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Edit_Main_Dashboard As String
        Get
            Return "Edit_Main_Dashboard.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Edit_Reference_Tables As String
        Get
            ' No suffix here, unlike the Edit_ food screens above.
            Return "Edit_Reference_Tables.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Edit_Role As String
        Get
            ' The Edit_ entries end in no suffix, __SCREEN or __POPUP depending on the page. This
            ' one is a popup, as is Add_Role.
            Return "Edit_Role__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Edit_Vendor_Dashboard As String
        Get
            Return "Edit_Vendor_Dashboard.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Educational_Buy As String
        Get
            ' Generate_Compliance_Buy_Instruments and View_Compliance_Buy_Detail return the
            ' compliance-buy screens. This is a separate page with no suffix.
            Return "Educational_Buy.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Event_Logs As String
        Get
            ' The literal is the property name plus .htm.
            Return "Event_Logs.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Exception_Details As String
        Get
            ' A __SCREEN page, while several other detail pages here, such as Expenditure_Details
            ' and Food_Item_Details, are popups.
            Return "Exception_Details__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The property joins ExchangeIncrease, while the file name separates Exchange_Increase.
    ''' </summary>
    Public Shared ReadOnly Property ExchangeIncrease_Formula As String
        Get
            Return "Exchange_Increase_Formula__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Exclude_Outliers As String
        Get
            ' Exclude_Outliers, Existing_Vendors and Expenditure_Details are consecutive __POPUP
            ' entries.
            Return "Exclude_Outliers__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Existing_Vendors As String
        Get
            ' Vendor_Search returns the screen page for finding vendors. This is a separate popup.
            Return "Existing_Vendors__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Expenditure_Details As String
        Get
            Return "Expenditure_Details__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Export_Appointments As String
        Get
            ' No suffix. Family_Appointments returns another page on appointments.
            Return "Export_Appointments.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Family_Alerts As String
        Get
            ' A __SCREEN page. Vendor_Alerts near the end has no suffix, so the two alert pages
            ' differ in kind.
            Return "Family_Alerts__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Entries are mostly ordered by file name, but the telehealth entries here and further down
    ''' break that order. Placement is free, because each member is reached by name.
    ''' </summary>
    Public Shared ReadOnly Property Telehealth_Family_Communications As String
        Get
            Return "Telehealth_Family_Communications.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Telehealth_Comm_Dashboard As String
        Get
            ' Comm is shortened in both the property and the file, while
            ' Telehealth_Family_Communications just above spells Communications in full.
            Return "Telehealth_Comm_Dashboard.htm"
        End Get
    End Property

    Public Shared ReadOnly Property MyMELVAVIA_Communications As String
        Get
            ' The literal keeps the property name's capitalisation exactly and adds only .htm.
            Return "MyMELVAVIA_Communications.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Family_Appointments As String
        Get
            ' Family_Appointments, Family_Assessment and Family_Demographics have no suffix.
            ' Family_Alerts and Family_Services_Analysis end in __SCREEN, and Family_Search ends
            ' in __POPUP.
            Return "Family_Appointments.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Family_Assessment As String
        Get
            Return "Family_Assessment.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Family_Demographics As String
        Get
            ' Participant_Demographics further down returns a __SCREEN page of its own.
            Return "Family_Demographics.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Family_Search As String
        Get
            ' Ends in __POPUP, unlike Clinic_Search, User_Search and Vendor_Search, which end in
            ' __SCREEN.
            Return "Family_Search__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Family_Services_Analysis As String
        Get
            ' Local_Agency_and_Clinic_Analysis returns another analysis page with no suffix.
            Return "Family_Services_Analysis__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Farmers_Market_Food_Instrument_Details_Panel As String
        Get
            ' View_Farmers_and_Markets and Void_Farmers_Market_Food_Instruments return __SCREEN
            ' pages. This details panel is a popup.
            Return "Farmers_Market_Food_Instrument_Details_Panel__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Food_Basket_Details As String
        Get
            ' A popup for a single basket. Define_Food_Baskets returns the screen for defining
            ' baskets.
            Return "Food_Basket_Details__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Food_Instrument_Details As String
        Get
            ' Food_Instrument_Details, Food_Instrument_Investigation_Tool and Food_Instrument_List
            ' all end in __SCREEN. Food_Item_Details below is a popup.
            Return "Food_Instrument_Details__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Food_Instrument_Investigation_Tool As String
        Get
            ' Investigation further down returns a separate screen page. This tool page is
            ' specific to food instruments.
            Return "Food_Instrument_Investigation_Tool__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Food_Instrument_List As String
        Get
            Return "Food_Instrument_List__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Food_Item_Details As String
        Get
            ' Item rather than Instrument. This is a popup and not part of the Food_Instrument_
            ' screen set above.
            Return "Food_Item_Details__POPUP.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name has a hyphen (Check-In), which the property drops.
    ''' </summary>
    Public Shared ReadOnly Property Force_Clinic_CheckIn As String
        Get
            Return "Force_Clinic_Check-In.htm"
        End Get
    End Property

    ''' <summary>
    ''' The property says Manage_Forecast_Model but the file is Forecast_Model_Listing.htm. A search
    ''' for the property name will not match the page.
    ''' </summary>
    Public Shared ReadOnly Property Manage_Forecast_Model As String
        Get
            Return "Forecast_Model_Listing.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Formula_Supplier As String
        Get
            ' Formula_Supplier and Grocery_Supplier both end in __POPUP.
            ' Infant_Formula_Supplier_Verified returns a __SCREEN page.
            Return "Formula_Supplier__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Formula_Wizard_Issue_from_Formula_Warehouse As String
        Get
            ' The property drops the parentheses around Issue_from_Formula_Warehouse. The
            ' Local_Inventory entry below differs only in that part.
            Return "Formula_Wizard_(Issue_from_Formula_Warehouse)__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Formula_Wizard_Issue_from_Local_Inventory As String
        Get
            ' Formula_Wizard_Issue_from_Formula_Warehouse just above returns the warehouse
            ' variant.
            Return "Formula_Wizard_(Issue_from_Local_Inventory)__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Fund_Management As String
        Get
            ' No suffix. Fund_Management is not part of the Manage_ group, although several
            ' Manage_ entries cover funds.
            Return "Fund_Management.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Generate_Compliance_Buy_Instruments As String
        Get
            ' View_Compliance_Buy_Detail returns the detail screen. This page covers generating
            ' the buy instruments.
            Return "Generate_Compliance_Buy_Instruments__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name has a hyphen in FNS-798, which the identifier cannot hold.
    ''' </summary>
    Public Shared ReadOnly Property Generate_FNS798_Report As String
        Get
            Return "Generate_FNS-798_Report__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Generate_Manual_Food_Instruments As String
        Get
            ' Manual_Food_Instruments_Training_Video returns the CP__ training page on the same
            ' subject.
            Return "Generate_Manual_Food_Instruments__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Returns Generate_Rebate_Invoice.htm, singular and with a different verb than the property
    ''' name.
    ''' </summary>
    Public Shared ReadOnly Property Manage_Rebate_Invoices As String
        Get
            Return "Generate_Rebate_Invoice.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name has a hyphen in SF-425, which the property drops.
    ''' </summary>
    Public Shared ReadOnly Property Generate_SF425_Report As String
        Get
            Return "Generate_SF-425_Report.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Geographic_Areas As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Geographic_Areas__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Glossary_of_Terms_and_Acronyms As String
        Get
            ' No suffix. The small words of and and stay in the file name as they are in the
            ' property.
            Return "Glossary_of_Terms_and_Acronyms.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Grant_Search As String
        Get
            ' Create_New_Grant returns the page for adding a grant. This screen covers finding
            ' one.
            Return "Grant_Search__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Grocery_Supplier As String
        Get
            ' Pairs with Formula_Supplier. Both supplier pages are popups.
            Return "Grocery_Supplier__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Growth_Grids As String
        Get
            ' BMI_Table returns another measurement-related page with no suffix.
            Return "Growth_Grids__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Health_Information As String
        Get
            ' No suffix here, while Income_Information and Participant_Demographics end in
            ' __SCREEN.
            Return "Health_Information.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Hours_of_Operation_Templates As String
        Get
            ' The Templates entries differ in kind: this and Import_Templates are __SCREEN pages,
            ' while Number-based and Resource-based appointment templates have no suffix.
            Return "Hours_of_Operation_Templates__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Identification_Document As String
        Get
            ' Scan_Document and Scanned_Documents return other document pages.
            Return "Identification_Document__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Import_File As String
        Get
            ' Import_File is a popup and Import_Templates just below is a screen, although both
            ' concern importing.
            Return "Import_File__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Import_Templates As String
        Get
            Return "Import_Templates__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Income_Information As String
        Get
            ' Income_Information and Income_Screening_Calculator both end in __SCREEN.
            Return "Income_Information__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Income_Screening_Calculator As String
        Get
            Return "Income_Screening_Calculator__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Index.htm has no suffix. Help.Index is a Shared property, so it never conflicts with an
    ''' indexer, since this class declares none.
    ''' </summary>
    Public Shared ReadOnly Property Index As String
        Get
            Return "Index.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Infant_Formula_Supplier_Verified As String
        Get
            ' A __SCREEN page. The supplier popups Formula_Supplier and Grocery_Supplier return
            ' other files.
            Return "Infant_Formula_Supplier_Verified__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Inventory_Survey As String
        Get
            ' Price_Survey returns another __SCREEN page, and Search_Price_Surveys another still.
            ' The survey entries are not interchangeable.
            Return "Inventory_Survey__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Investigation As String
        Get
            ' A single-word property whose literal adds __SCREEN.
            ' Food_Instrument_Investigation_Tool returns a separate screen.
            Return "Investigation__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Issue_EBT_Card As String
        Get
            ' Issue_FMNP_EBT_Card returns a different file. The two card pages differ by the FMNP
            ' part in both property and file.
            Return "Issue_EBT_Card.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Issue_FM_Food_Instruments As String
        Get
            ' FM is abbreviated in both the property and the file, while Issue_Food_Instruments
            ' just below has no such part.
            Return "Issue_FM_Food_Instruments__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Issue_Food_Instruments As String
        Get
            Return "Issue_Food_Instruments__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Issue_Stamp As String
        Get
            ' Like Issue_EBT_Card and Issue_FMNP_EBT_Card, this has no __SCREEN suffix, unlike
            ' Issue_Food_Instruments and Issue_FM_Food_Instruments.
            Return "Issue_Stamp.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Issued_Formula_Items As String
        Get
            ' No suffix. Returning_Formula_Training_Video returns the training page on formula
            ' returns.
            Return "Issued_Formula_Items.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Journal_of_Transactions As String
        Get
            ' The literal is the property name plus .htm.
            Return "Journal_of_Transactions.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Lab As String
        Get
            ' Returns a string literal, which the runtime interns, so repeated reads give the same
            ' String instance without allocating a new one.
            Return "Lab.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Local_Agency_and_Clinic_Analysis As String
        Get
            ' No suffix. Family_Services_Analysis ends in __SCREEN.
            Return "Local_Agency_and_Clinic_Analysis.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Local_Agency_Monitoring As String
        Get
            ' Pairs with Local_Agency_Monitoring_Training_Video, which returns the CP__ page.
            ' Local_Agency_Monitoring_S_W_O_T_Analysis just below returns a popup.
            Return "Local_Agency_Monitoring__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name spells S.W.O.T. with dots; the property uses underscores because dots would
    ''' split the identifier.
    ''' </summary>
    Public Shared ReadOnly Property Local_Agency_Monitoring_S_W_O_T_Analysis As String
        Get
            Return "Local_Agency_Monitoring_S.W.O.T._Analysis__POPUP.htm"
        End Get
    End Property

    ''' <summary>
    ''' Returns Logging-in.htm, which shares no words with the property name apart from the verb
    ''' stem.
    ''' </summary>
    Public Shared ReadOnly Property Logging_into_Tormevo_WIC As String
        Get
            Return "Logging-in.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Appointment_Types As String
        Get
            ' Appointment_Type_Navigation returns a separate __SCREEN page on appointment types.
            Return "Maintain_Appointment_Types.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Approved_Food_Products As String
        Get
            ' In the Maintain_ group some pages carry __SCREEN, as here, and others have no
            ' suffix. The suffix has to be read from each literal.
            Return "Maintain_Approved_Food_Products__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Case_Files As String
        Get
            Return "Maintain_Case_Files.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Caseload_Restriction_Criteria As String
        Get
            ' Caseload_Restriction_List returns the list screen. This criteria page has no suffix.
            Return "Maintain_Caseload_Restriction_Criteria.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Chart_of_Accounts As String
        Get
            ' The literal is the property name plus .htm.
            Return "Maintain_Chart_of_Accounts.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Clinic_Dashboard_Rooms As String
        Get
            ' Clinic_Room_Navigation returns the room navigation page. This maintenance page is
            ' separate.
            Return "Maintain_Clinic_Dashboard_Rooms.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Clinics As String
        Get
            ' Plural Clinics. Clinic_Detail and Clinic_Search return the single-clinic screens.
            Return "Maintain_Clinics.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Communication_Types As String
        Get
            ' Types rather than Templates. Manage_Communication_Templates returns a different
            ' page.
            Return "Maintain_Communication_Types.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name is singular (Issue) while the property is plural. The CP__ training page for
    ''' this topic uses the plural.
    ''' </summary>
    Public Shared ReadOnly Property Maintain_Customer_Service_Issues As String
        Get
            Return "Maintain_Customer_Service_Issue.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Functional_Areas As String
        Get
            ' The literal is the property name plus .htm.
            Return "Maintain_Functional_Areas.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Goals As String
        Get
            ' One of the Maintain_ entries that end in __SCREEN.
            Return "Maintain_Goals__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Inventory_Types As String
        Get
            Return "Maintain_Inventory_Types.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Local_Agencies As String
        Get
            ' No suffix. Local_Agency_and_Clinic_Analysis and the Local_Agency_Monitoring entries
            ' return other pages.
            Return "Maintain_Local_Agencies.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Manufacturer As String
        Get
            ' Singular Manufacturer in both the property and the file, unlike the plural names of
            ' its Maintain_ neighbours.
            Return "Maintain_Manufacturer.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_News_Items As String
        Get
            ' The literal is the property name plus .htm.
            Return "Maintain_News_Items.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Nutrition_Education_Topics As String
        Get
            ' Nutrition_Education and Nutrition_Education_Classes return __SCREEN pages. This
            ' topics page has no suffix.
            Return "Maintain_Nutrition_Education_Topics.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Outreach_Organizations As String
        Get
            ' Outreach_Campaign_Management returns a separate __SCREEN page.
            Return "Maintain_Outreach_Organizations.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Referral_Organizations As String
        Get
            ' Referral_Program returns a __SCREEN page of its own.
            Return "Maintain_Referral_Organizations.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Regional_Areas As String
        Get
            ' Regional_Area_Detail returns the detail screen for a single area. This plural page
            ' covers maintaining the list.
            Return "Maintain_Regional_Areas__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Risk_Codes As String
        Get
            ' Assigned_Risk_Factors returns a separate screen. Codes and factors are different
            ' pages.
            Return "Maintain_Risk_Codes__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Tasks As String
        Get
            Return "Maintain_Tasks__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Training_Types As String
        Get
            ' Manage_Staff_Training and Register_Vendor_for_Training return other training-related
            ' pages.
            Return "Maintain_Training_Types__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_UPC As String
        Get
            ' National_UPC_File_Upload returns a separate page with no suffix.
            Return "Maintain_UPC__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Maintain_Wait_List_Criteria As String
        Get
            ' Wait_List here and Waiting_List near the end are spelt differently in both property
            ' and file, and return different pages.
            Return "Maintain_Wait_List_Criteria__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' A digit is allowed here because it is not the first character of the identifier, so the
    ''' number stays in the property name.
    ''' </summary>
    Public Shared ReadOnly Property Manage_3rd_Party_Billing_Details As String
        Get
            Return "Manage_3rd_Party_Billing_Details.htm"
        End Get
    End Property

    ''' <summary>
    ''' This file marks the area as (C), while the matching Add_New popup above uses (Clinic). Keep
    ''' each literal as written; the two pages do not share a naming rule.
    ''' </summary>
    Public Shared ReadOnly Property Manage_Assessment_Questions_Clinic As String
        Get
            Return "Manage_Assessment_Questions_(C)__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Uses (V) where the Add_New popup uses (Vendor); see the Clinic pair above.
    ''' </summary>
    Public Shared ReadOnly Property Manage_Assessment_Questions_Vendor As String
        Get
            Return "Manage_Assessment_Questions_(V)__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Background_Processes As String
        Get
            ' One of the Manage_ entries that end in __SCREEN. Manage_Process_Schedule has no
            ' suffix.
            Return "Manage_Background_Processes__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Bank_Draw_Down_Funds As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Manage_Bank_Draw_Down_Funds__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Breast_Pump_Issuance_Questions As String
        Get
            ' Breast_Pump_Issuance returns the issuance screen itself. This page covers the
            ' questions asked during issuance.
            Return "Manage_Breast_Pump_Issuance_Questions__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Calculations As String
        Get
            ' No suffix. The literal is the property name plus .htm.
            Return "Manage_Calculations.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name has Caseload in it, which the property name leaves out.
    ''' </summary>
    Public Shared ReadOnly Property Manage_Eligibility_Data As String
        Get
            Return "Manage_Caseload_Eligibility_Data.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Communication_Templates As String
        Get
            ' Maintain_Communication_Types returns a different page. Templates and types are kept
            ' apart.
            Return "Manage_Communication_Templates.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name ends at Manage_EBCI; the word Billing exists only in the property name.
    ''' </summary>
    Public Shared ReadOnly Property Manage_EBCI_Billing As String
        Get
            Return "Manage_EBCI.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Education As String
        Get
            ' Nutrition_Education returns a separate __SCREEN page. Manage_Education and
            ' Nutrition_Education are not the same file.
            Return "Manage_Education__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The property joins EncumbrancesReserves, while the file name has Encumbrances_Reserves.
    ''' </summary>
    Public Shared ReadOnly Property Manage_EncumbrancesReserves As String
        Get
            Return "Manage_Encumbrances_Reserves__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Food_Subcategory As String
        Get
            ' Pairs with Manage_Food_Subcategory_Training_Video, which returns the CP__ page.
            Return "Manage_Food_Subcategory__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The property reads Allocate_Funds, but the file is Manage_Fund_Allocation.htm.
    ''' </summary>
    Public Shared ReadOnly Property Allocate_Funds As String
        Get
            Return "Manage_Fund_Allocation.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_High_Risk As String
        Get
            ' Remove_High_Risk returns a separate __SCREEN page. This manage page has no suffix.
            Return "Manage_High_Risk.htm"
        End Get
    End Property

    ''' <summary>
    ''' The property reads Close_a_Month_Year_WIC, but the file is
    ''' Manage_Month_End_Year_End_Closing.htm. Look the page up by the literal.
    ''' </summary>
    Public Shared ReadOnly Property Close_a_Month_Year_WIC As String
        Get
            Return "Manage_Month_End_Year_End_Closing.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Nutrition_Assessment_Questions As String
        Get
            ' Manage_Assessment_Questions_Clinic and _Vendor return other pages. This nutrition
            ' page has no area marker or suffix.
            Return "Manage_Nutrition_Assessment_Questions.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Other_Program_Income As String
        Get
            ' View_Other_Program_Income returns the read-only view screen. Both income pages end
            ' in __SCREEN.
            Return "Manage_Other_Program_Income__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Participant_Collections As String
        Get
            ' The literal is the property name plus .htm.
            Return "Manage_Participant_Collections.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Process_Schedule As String
        Get
            ' No suffix, while Manage_Background_Processes ends in __SCREEN.
            Return "Manage_Process_Schedule.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Security_Configuration As String
        Get
            ' One of the Manage_ entries with the __SCREEN suffix.
            Return "Manage_Security_Configuration__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Staff_Training As String
        Get
            ' Maintain_Training_Types and Training_Completed return other training pages.
            Return "Manage_Staff_Training.htm"
        End Get
    End Property

    ''' <summary>
    ''' The system settings help is split into one general screen page (Manage_System_Settings) and
    ''' six area pages that share the prefix Manage_System_Settings__. The area properties are named
    ''' Area_System_Settings rather than with that prefix.
    ''' </summary>
    Public Shared ReadOnly Property Administration_System_Settings As String
        Get
            Return "Manage_System_Settings__Administration_Settings.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Clinic_System_Settings As String
        Get
            ' Clinic_, Finance_, Operations_ and Scheduling_System_Settings follow the same
            ' Manage_System_Settings__Area_Settings.htm form as Administration_System_Settings.
            Return "Manage_System_Settings__Clinic_Settings.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Finance_System_Settings As String
        Get
            Return "Manage_System_Settings__Finance_Settings.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Operations_System_Settings As String
        Get
            Return "Manage_System_Settings__Operations_Settings.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Scheduling_System_Settings As String
        Get
            ' The area word from the property goes between Manage_System_Settings__ and
            ' _Settings.htm.
            Return "Manage_System_Settings__Scheduling_Settings.htm"
        End Get
    End Property

    ''' <summary>
    ''' This is the general settings screen. The per-area pages are the Administration, Clinic,
    ''' Finance, Operations, Scheduling and Vendor entries around it.
    ''' </summary>
    Public Shared ReadOnly Property Manage_System_Settings As String
        Get
            ' The general page's __SCREEN suffix begins with the same double underscore as the
            ' area pages. A search for files beginning Manage_System_Settings__ therefore returns
            ' this page along with the six area pages.
            Return "Manage_System_Settings__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_System_Settings As String
        Get
            ' Placed after the general settings entry, unlike the other area entries, but it uses
            ' the same Area_Settings file-name form.
            Return "Manage_System_Settings__Vendor_Settings.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Unallocated_Transactions As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Manage_Unallocated_Transactions__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Vendor_Forms As String
        Get
            ' Vendor_Form_Details returns the popup for a single form. This screen covers managing
            ' forms.
            Return "Manage_Vendor_Forms__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Manage_Vendor_Portal_Users As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Manage_Vendor_Portal_Users__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Returns Manage_Year_End_Closing_other_Fund.htm. This name cannot be built from the property,
    ''' so search by this literal.
    ''' </summary>
    Public Shared ReadOnly Property Manage_Year_End_Closing_Other_Funds As String
        Get
            Return "Manage_Year_End_Closing_other_Fund.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Match_Pending_Manual_FI_to_Participant_Issuance As String
        Get
            ' FI is abbreviated in both the property and the file, while
            ' Manual_Food_Instruments_Training_Video spells Food_Instruments in full.
            Return "Match_Pending_Manual_FI_to_Participant_Issuance__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property MCH_Product_Inventory As String
        Get
            ' Search_Product_Inventory returns another product-inventory page. This one keeps MCH
            ' at the start of both names.
            Return "MCH_Product_Inventory.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Medicaid_Billing_File_Details As String
        Get
            ' No suffix. The literal is the property name plus .htm.
            Return "Medicaid_Billing_File_Details.htm"
        End Get
    End Property

    ''' <summary>
    ''' A one-word page name. The file has no __SCREEN or __POPUP suffix.
    ''' </summary>
    Public Shared ReadOnly Property Metric As String
        Get
            Return "Metric.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Minimum_Inventory_and_Price_Survey_Definitions As String
        Get
            ' Price_Survey and Inventory_Survey return the survey screens. This page covers the
            ' definitions.
            Return "Minimum_Inventory_and_Price_Survey_Definitions__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Miscellaneous As String
        Get
            ' A single generic word, like Standard and Metric, with no suffix.
            Return "Miscellaneous.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Monitor_Caseload As String
        Get
            ' Caseload_Overview and Caseload_Allocation return other caseload pages.
            Return "Monitor_Caseload.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Monitoring_Task_Followup_Corrective_Action_Status As String
        Get
            ' Follow-up is hyphenated in the file name and joined in the property.
            Return "Monitoring_Task_Follow-up_Corrective_Action_Status__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Monitoring_Visit As String
        Get
            ' Record_Monitoring_Results returns a __SCREEN page. This visit page has no suffix.
            Return "Monitoring_Visit.htm"
        End Get
    End Property

    Public Shared ReadOnly Property National_UPC_File_Upload As String
        Get
            ' Maintain_UPC returns the UPC screen. This upload page has no suffix.
            Return "National_UPC_File_Upload.htm"
        End Get
    End Property

    Public Shared ReadOnly Property New_Family As String
        Get
            ' The New_ entries differ in kind: New_Family and New_Vendor end in __SCREEN, and
            ' Perform_a_Fund_Conversion returns New_Fund_Conversion.htm with no suffix.
            Return "New_Family__SCREEN.htm"
        End Get
    End Property
    ''' <summary>
    ''' The property says Perform_a_Fund_Conversion, but the file is New_Fund_Conversion.htm.
    ''' View_Fund_Conversion further down is a separate screen page.
    ''' </summary>
    Public Shared ReadOnly Property Perform_a_Fund_Conversion As String
        Get
            Return "New_Fund_Conversion.htm"
        End Get
    End Property

    Public Shared ReadOnly Property New_Vendor As String
        Get
            ' Pairs with New_Vendor_Training_Video, which returns CP__New_Vendor.htm.
            Return "New_Vendor__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Notes As String
        Get
            ' Single-word name with no suffix, like Lab and Metric.
            Return "Notes.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Notifications As String
        Get
            ' Vendor_Notifications returns a separate __SCREEN page for vendors.
            Return "Notifications__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Returns NSA_Component_Budgeting.htm. The part of the property name after Budgeting does not
    ''' appear in the file name.
    ''' </summary>
    Public Shared ReadOnly Property NSA_Component_Budgeting_PelriRen As String
        Get
            Return "NSA_Component_Budgeting.htm"
        End Get
    End Property

    Public Shared ReadOnly Property NTE_Approval As String
        Get
            ' NTE_Approval and NTE_Update just below both end in __SCREEN.
            Return "NTE_Approval__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property NTE_Update As String
        Get
            Return "NTE_Update__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file has Number-based with a hyphen. Resource-based at
    ''' Resourcebased_Appointment_Templates follows the same pattern.
    ''' </summary>
    Public Shared ReadOnly Property Numberbased_Appointment_Templates As String
        Get
            Return "Number-based_Appointment_Templates.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Nutrition_Education As String
        Get
            ' Nutrition_Education and Nutrition_Education_Classes just below are both __SCREEN
            ' pages. The classes page adds _Classes to the same stem.
            Return "Nutrition_Education__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Nutrition_Education_Classes As String
        Get
            Return "Nutrition_Education_Classes__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Open_Vendor_Training_Schedule As String
        Get
            Return "Open_Vendor_Training_Schedule__SCREEEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Outreach_Campaign_Management As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Outreach_Campaign_Management__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Outsourced_Agency_Expense_Reports As String
        Get
            ' Outsourced_Agency_Expense_Reports and Outsourced_Agency_Expense_Submittal just below
            ' differ only in the last word of both names.
            Return "Outsourced_Agency_Expense_Reports__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Outsourced_Agency_Expense_Submittal As String
        Get
            Return "Outsourced_Agency_Expense_Submittal__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Override_Transaction_Details As String
        Get
            ' EBT_Override_Payment_Review and EBT_Food_Override_Tool return other override pages.
            Return "Override_Transaction_Details__POPUP.htm"
        End Get
    End Property

    ''' <summary>
    ''' Visual Basic identifiers are case-insensitive, so a new property that differs from an
    ''' existing one only in letter case will not compile. File names that differ only in case need
    ''' property names that differ in more than case.
    ''' </summary>
    Public Shared ReadOnly Property Overview As String
        Get
            ' Overview.htm is generic. Vendor_Overview, Caseload_Overview, Care_Plan_Overview and
            ' Tormevo_WIC_Help_Overview each return their own file.
            Return "Overview.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Participant_Demographics As String
        Get
            ' Family_Demographics returns a separate page with no suffix. This participant page
            ' ends in __SCREEN.
            Return "Participant_Demographics__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Peer_Group_Evaluation As String
        Get
            ' Define_Peer_Groups and Determine_Peer_Group return the other peer-group screens.
            Return "Peer_Group_Evaluation__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Pending_List As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Pending_List__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file drops the a that the property name carries. The same holds for
    ''' Perform_a_Forward_Spend below.
    ''' </summary>
    Public Shared ReadOnly Property Perform_a_Back_Spend As String
        Get
            Return "Perform_Back_Spend.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Perform_a_Forward_Spend As String
        Get
            Return "Perform_Forward_Spend.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Prescribe_Food As String
        Get
            ' Prescribe_Food_and_Issue_Benefits_Includes_Substitutions_Training_Video returns the
            ' CP__ training page. This is the screen help.
            Return "Prescribe_Food__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Price_Survey As String
        Get
            Return "Price_Survey__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Price_Survey_Overpayment_Communication As String
        Get
            ' Price_Survey just above returns the survey screen itself. This page adds the
            ' overpayment communication.
            Return "Price_Survey_Overpayment_Communication__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property PrintExport_Labels As String
        Get
            ' Here the file name keeps PrintExport joined exactly as the property does, unlike the
            ' many entries whose literals add hyphens or underscores.
            Return "PrintExport_Labels__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Quick_Appointments As String
        Get
            ' Pairs with Quick_Appointments_Training_Video, which returns the CP__ page.
            Return "Quick_Appointments__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Record_Monitoring_Results As String
        Get
            ' Monitoring_Visit returns a separate page with no suffix.
            Return "Record_Monitoring_Results__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Referral_Program As String
        Get
            ' Maintain_Referral_Organizations returns another referral page with no suffix.
            Return "Referral_Program__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Regional_Area_Detail As String
        Get
            ' Maintain_Regional_Areas returns the list screen for regional areas.
            Return "Regional_Area_Detail__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Register_Vendor_for_Training As String
        Get
            ' Vendor_Training_Calendar and the Vendor_Training_ entries near the end return the
            ' other vendor-training screens.
            Return "Register_Vendor_for_Training__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Remove_High_Risk As String
        Get
            ' Manage_High_Risk returns a separate page with no suffix.
            Return "Remove_High_Risk__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Replace_Current_Benefits As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Replace_Current_Benefits__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Report_Maintenance As String
        Get
            ' Reports_Main_Menu and Generating_Reports_Training_Video return other report pages.
            Return "Report_Maintenance__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Reporting_Death_in_Family As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Reporting_Death_in_Family__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Reports_Main_Menu As String
        Get
            ' Report_Maintenance returns a separate __SCREEN page.
            Return "Reports_Main_Menu__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' Another telehealth page. The others are Telehealth_Family_Communications and
    ''' Telehealth_Comm_Dashboard near the Family entries.
    ''' </summary>
    Public Shared ReadOnly Property Clinic_Telehealth_Dashboard As String
        Get
            Return "Clinic_Telehealth_Dashboard.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Telehealth_User_Maintenance As String
        Get
            ' No suffix, like the other telehealth entries.
            Return "Telehealth_User_Maintenance.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file says Benefit, singular, while the property says Benefits. Automated_Benefits_Help
    ''' at the end of the class returns a different file.
    ''' </summary>
    Public Shared ReadOnly Property Automated_Benefits_Issuance As String
        Get
            Return "Automated_Benefit_Issuance.htm"
        End Get
    End Property

    Public Shared ReadOnly Property TelvaRix_Communications_Search As String
        Get
            ' TelvaRix_Communications_Search and TelvaRix_Communications differ only by _Search in
            ' both the property and the file.
            Return "TelvaRix_Communications_Search.htm"
        End Get
    End Property

    Public Shared ReadOnly Property TelvaRix_Communications As String
        Get
            Return "TelvaRix_Communications.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Resourcebased_Appointment_Templates As String
        Get
            Return "Resource-based_Appointment_Templates.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Role_Maintenance As String
        Get
            ' Edit_Role and Add_Role return popups. This is the screen page for roles.
            Return "Role_Maintenance__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Scan_Document As String
        Get
            ' Scan_Document and Scan_Document_Type are popups, Scanned_Documents is a screen, and
            ' Scanned_Documents_List is a popup again. Scan and Scanned do not decide the page
            ' kind.
            Return "Scan_Document__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Scan_Document_Type As String
        Get
            Return "Scan_Document_Type__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Scanned_Documents As String
        Get
            ' Scanned_Documents_List just below returns a popup. The two differ by _List.
            Return "Scanned_Documents__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Scanned_Documents_List As String
        Get
            Return "Scanned_Documents_List__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_Dual_Participation As String
        Get
            ' No suffix, while the other Search_ entries here end in __SCREEN.
            Return "Search_Dual_Participation.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_EBT_Benefit_Reconciliation_Exception As String
        Get
            ' Search_EBT_Transactions_by_Clinic and by_Vendor return other EBT search screens.
            Return "Search_EBT_Benefit_Reconciliation_Exception__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_EBT_Transactions_by_Clinic As String
        Get
            ' Search_EBT_Transactions_by_Clinic and Search_EBT_Transactions_by_Vendor differ only
            ' in the last word of both names.
            Return "Search_EBT_Transactions_by_Clinic__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_EBT_Transactions_by_Vendor As String
        Get
            Return "Search_EBT_Transactions_by_Vendor__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_Fund_Allocation As String
        Get
            ' Allocate_Funds returns Manage_Fund_Allocation.htm. This search page is separate.
            Return "Search_Fund_Allocation__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_Orders_and_Transfer_Requests As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Search_Orders_and_Transfer_Requests__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_Price_Surveys As String
        Get
            ' Price_Survey returns the survey screen. This page covers searching surveys.
            Return "Search_Price_Surveys__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_Product_Inventory As String
        Get
            ' MCH_Product_Inventory returns another product-inventory page with no suffix.
            Return "Search_Product_Inventory__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Search_Rebate_Contract As String
        Get
            ' Define_Rebate_Contract returns the screen for defining a contract.
            Return "Search_Rebate_Contract__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file has Self-monitoring with a hyphen and a lower-case m.
    ''' </summary>
    Public Shared ReadOnly Property Selfmonitoring_Results As String
        Get
            Return "Self-monitoring_Results__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Settlement_of_Rejected_Food_Instruments As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Settlement_of_Rejected_Food_Instruments__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name follows the property name exactly, with no suffix.
    ''' </summary>
    Public Shared ReadOnly Property Show_only_on_Mouse_Hover As String
        Get
            Return "Show_only_on_Mouse_Hover.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Show_When_Field_is_in_Focus As String
        Get
            ' The literal keeps the property's mixed case, with When upper-case here and only
            ' lower-case in Show_only_on_Mouse_Hover above.
            Return "Show_When_Field_is_in_Focus.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Signed_Agreement As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Signed_Agreement__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' The file name is one generic word, so any other page with the same name would collide with
    ''' this one.
    ''' </summary>
    Public Shared ReadOnly Property Standard As String
        Get
            Return "Standard.htm"
        End Get
    End Property

    Public Shared ReadOnly Property State_Family_Workflow_Dashboard As String
        Get
            ' Clinic_Family_Workflow_Dashboard returns the clinic dashboard. The two differ by the
            ' first word in both names.
            Return "State_Family_Workflow_Dashboard.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Subsequent_Certification As String
        Get
            ' The Subsequent_Certification_ training entries return CP__ pages for specific cases.
            ' This is the general screen help.
            Return "Subsequent_Certification__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Training_Completed As String
        Get
            ' Vendor_Training_Compliance and Vendor_Training_History return other training
            ' screens.
            Return "Training_Completed__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Transfer_Between_Agency_or_Clinic As String
        Get
            ' Transfer_Between_Agency_or_Clinic, Transfer_Between_Families, Transfer_Into_State
            ' and Transfer_Out_of_State all end in __SCREEN.
            Return "Transfer_Between_Agency_or_Clinic__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Transfer_Between_Families As String
        Get
            Return "Transfer_Between_Families__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Transfer_Into_State As String
        Get
            ' Into and Out_of make the two state-transfer names differ by more than one word. Each
            ' file follows its property exactly.
            Return "Transfer_Into_State__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Transfer_Out_of_State As String
        Get
            Return "Transfer_Out_of_State__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Update_All_Types As String
        Get
            ' A popup, while Update_Data_Items near the end has no suffix.
            Return "Update_All_Types__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property User_Manuals As String
        Get
            ' No suffix. The literal is the property name plus .htm.
            Return "User_Manuals.htm"
        End Get
    End Property

    Public Shared ReadOnly Property User_Profile As String
        Get
            ' User_Profile and User_Search just below are both __SCREEN pages.
            Return "User_Profile__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property User_Search As String
        Get
            Return "User_Search__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Alerts As String
        Get
            ' Family_Alerts ends in __SCREEN, but this vendor page has none.
            Return "Vendor_Alerts.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Appeal As String
        Get
            ' Vendor_Appeal is a screen. Vendor_Appeal_Outcome and Vendor_Appeal_Representative
            ' just below are popups.
            Return "Vendor_Appeal__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Appeal_Outcome As String
        Get
            Return "Vendor_Appeal_Outcome__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Appeal_Representative As String
        Get
            Return "Vendor_Appeal_Representative__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Application As String
        Get
            ' Vendor_Application and Vendor_Authorization are consecutive __SCREEN entries.
            Return "Vendor_Application__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Authorization As String
        Get
            Return "Vendor_Authorization__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Bank_Information As String
        Get
            ' No suffix, while Corporate_Banking_Information ends in __SCREEN.
            Return "Vendor_Bank_Information.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Contact As String
        Get
            ' Vendor_Contact and Vendor_Owner are popups, as are Vendor_Parent_Contact and
            ' Vendor_Parent_Owner. Vendor_Parent itself is a screen.
            Return "Vendor_Contact__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Disqualification As String
        Get
            ' Vendor_Termination returns another vendor-status screen.
            Return "Vendor_Disqualification__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Folder As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Vendor_Folder__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Form_Details As String
        Get
            ' Manage_Vendor_Forms returns the screen for managing forms. This popup covers one
            ' form's details.
            Return "Vendor_Form_Details__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Hearing_Information As String
        Get
            ' Vendor_Appeal returns the appeal screen. This hearing page is a popup.
            Return "Vendor_Hearing_Information__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Notifications As String
        Get
            ' Notifications returns a separate general __SCREEN page.
            Return "Vendor_Notifications__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Overview As String
        Get
            ' Overview and Vendor_Quick_Links_Pane_Overview return other overview pages with no
            ' suffix.
            Return "Vendor_Overview.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Owner As String
        Get
            ' Vendor_Parent_Owner further down is the parent-level popup with the same word
            ' pattern.
            Return "Vendor_Owner__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Parent As String
        Get
            ' Vendor_Parent_Contact and Vendor_Parent_Owner just below add the same words as
            ' Vendor_Contact and Vendor_Owner and are popups.
            Return "Vendor_Parent__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Parent_Contact As String
        Get
            Return "Vendor_Parent_Contact__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Parent_Owner As String
        Get
            Return "Vendor_Parent_Owner__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Quick_Links_Pane_Overview As String
        Get
            ' No suffix. The literal is the property name plus .htm.
            Return "Vendor_Quick_Links_Pane_Overview.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Risk_Analysis As String
        Get
            ' Pairs with Vendor_Risk_Analysis_and_Open_Investigation_Training_Video, which returns
            ' the CP__ page.
            Return "Vendor_Risk_Analysis__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Search As String
        Get
            ' Family_Search ends in __POPUP. This vendor search ends in __SCREEN.
            Return "Vendor_Search__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Selection As String
        Get
            ' Existing_Vendors returns another vendor-picking popup.
            Return "Vendor_Selection__POPUP.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Termination As String
        Get
            ' Vendor_Disqualification returns the other vendor-status screen.
            Return "Vendor_Termination__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Tip_Report As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Vendor_Tip_Report__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Training_Calendar As String
        Get
            ' The Vendor_Training_ entries, Calendar through History, all end in __SCREEN.
            Return "Vendor_Training_Calendar__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Training_Compliance As String
        Get
            Return "Vendor_Training_Compliance__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Training_Event_Details As String
        Get
            ' Vendor_Training_Events just below returns the list screen. The two differ by
            ' _Event_Details versus _Events.
            Return "Vendor_Training_Event_Details__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Training_Events As String
        Get
            Return "Vendor_Training_Events__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Vendor_Training_History As String
        Get
            ' Open_Vendor_Training_Schedule and Register_Vendor_for_Training return other
            ' vendor-training pages.
            Return "Vendor_Training_History__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property View_Compliance_Buy_Detail As String
        Get
            ' Generate_Compliance_Buy_Instruments returns the generation screen.
            Return "View_Compliance_Buy_Detail__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property View_Farmers_and_Markets As String
        Get
            ' Void_Farmers_Market_Food_Instruments and Define_Farmers_Market_Season return other
            ' farmers-market pages.
            Return "View_Farmers_and_Markets__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property View_Fund_Conversion As String
        Get
            ' Perform_a_Fund_Conversion returns New_Fund_Conversion.htm. This is the view screen.
            Return "View_Fund_Conversion__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property View_Other_Program_Income As String
        Get
            ' Manage_Other_Program_Income returns the editing screen.
            Return "View_Other_Program_Income__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Violation_Definitions As String
        Get
            ' The literal is the property name plus __SCREEN.htm.
            Return "Violation_Definitions__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Void_Farmers_Market_Food_Instruments As String
        Get
            ' Farmers_Market_Food_Instrument_Details_Panel returns the details popup.
            Return "Void_Farmers_Market_Food_Instruments__SCREEN.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Waiting_List As String
        Get
            ' Maintain_Wait_List_Criteria returns a differently spelt Wait_List page.
            Return "Waiting_List__SCREEN.htm"
        End Get
    End Property

    ''' <summary>
    ''' This is the only entry with the __CTRL suffix. The property joins Category and Dietary,
    ''' while the file keeps an underscore between them.
    ''' </summary>
    Public Shared ReadOnly Property WIC_CategoryDietary_Age_Group As String
        Get
            Return "WIC_Category_Dietary_Age_Group__CTRL.htm"
        End Get
    End Property

    Public Shared ReadOnly Property WIC_Participant_and_Program_Characteristics_Study As String
        Get
            ' No suffix. The literal keeps every word of the property.
            Return "WIC_Participant_and_Program_Characteristics_Study.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Define_Pricing_Tiers As String
        Get
            ' Placed near the end rather than among the Define_ entries, but each member is
            ' reached by name, so placement has no effect.
            Return "Define_Pricing_Tiers.htm"
        End Get
    End Property

    Public Shared ReadOnly Property Update_Data_Items As String
        Get
            ' Update_All_Types returns a separate popup.
            Return "Update_Data_Items.htm"
        End Get
    End Property

    ''' <summary>
    ''' A separate page from Automated_Benefits_Issuance, which returns
    ''' Automated_Benefit_Issuance.htm.
    ''' </summary>
    Public Shared ReadOnly Property Automated_Benefits_Help As String
        Get
            Return "Automated_Benefits_Help.htm"
        End Get
    End Property

End Class
