' Holds fixed English display text for several popups and screens, grouped as nested classes under
' StringTable so callers reach a string by path, such as
' StringTable.EBTResponseMessagePopup.PageTitle. Every member is a shared read-only property whose
' getter returns a literal, so there is no state, no setup step and no order of calls to respect.
' Each nested class gathers the labels, tool tips, button captions, validation messages and
' notices for one screen, and labels and tool tips come in pairs that share a name stem. Most
' strings are shown as they are, but PageTitleMultiple is a composite format string that needs two
' arguments.
Partial Public Class StringTable

#Region "ComplianceBuyAddItemsPopup"
  Partial Public Class ComplianceBuyAddItemsPopup

#Region "Menu Text"
      ''' <summary>
      ''' Column header for the EBT transaction identifier; the tool tip that follows carries the
      ''' longer explanation, so a change to one wording usually means checking the other.
      ''' </summary>
      Public Shared ReadOnly Property EBTUniqueTransactionIDColumnLabel() As String
          Get
              Return "Transaction ID"
          End Get
      End Property

      Public Shared ReadOnly Property EBTUniqueTransactionIDColumnToolTip() As String
          Get
              Return "The value assigned by the banking provider to identify the EBT Transaction."
          End Get
      End Property
#End Region

#Region "Validation"
      ''' <summary>
      ''' Message for the case where no food instrument is chosen; EBTPurchaseRequired is its EBT
      ''' counterpart, worded in parallel so both item types read alike.
      ''' </summary>
      Public Shared ReadOnly Property FoodInstrumentRequired() As String
          Get
              Return "Please select a food instrument to add to the compliance buy."
          End Get
      End Property

      Public Shared ReadOnly Property EBTPurchaseRequired() As String
          Get
              Return "Please select an EBT Transaction to add to the compliance buy."
          End Get
      End Property

      ''' <summary>
      ''' Both same-day messages state a rule that all selected items share one date; these
      ''' properties only return the wording, and nothing here enforces the rule.
      ''' </summary>
      Public Shared ReadOnly Property MultipleFIDates() As String
          Get
              Return "All food instruments selected must occur on the same day."
          End Get
      End Property

      Public Shared ReadOnly Property MultipleEBTDates() As String
          Get
              Return "All EBT transactions selected must occur on the same day."
          End Get
      End Property

      ''' <summary>
      ''' Column header text for the item code, paired with UpcCodeToolTip; UpcDescription and its
      ''' tool tip follow the same pattern.
      ''' </summary>
      Public Shared ReadOnly Property UpcCode() As String
          Get
              Return "UPC Code"
          End Get
      End Property

      Public Shared ReadOnly Property UpcCodeToolTip() As String
          Get
              Return "The UPC/PLU code for the item associated with the EBT Transaction."
          End Get
      End Property

      Public Shared ReadOnly Property UpcDescription() As String
          Get
              Return "UPC Description"
          End Get
      End Property

      Public Shared ReadOnly Property UpcDescriptionToolTip() As String
          Get
              Return "The UPC/PLU description for the item associated with the EBT Transaction."
          End Get
      End Property

      ''' <summary>
      ''' Phrased as a yes-or-no question, so it suits a prompt with Yes and No or OK and Cancel
      ''' buttons; the double space after the first sentence is part of the literal and appears in
      ''' the displayed text.
      ''' </summary>
      Public Shared ReadOnly Property FIConfirmAdd() As String
          Get
              Return "The selected food instruments will become part of the permanent record for the current compliance buy.  Do you want to continue?"
          End Get
      End Property

      Public Shared ReadOnly Property EBTConfirmAdd() As String
          Get
              Return "The selected EBT transactions will become part of the permanent record for the current compliance buy.  Do you want to continue?"
          End Get
      End Property

      ''' <summary>
      ''' Notices for an empty selection list, when no redeemed food instruments or EBT transactions
      ''' are available to choose.
      ''' </summary>
      Public Shared ReadOnly Property NoFIMockParticipants() As String
          Get
              Return "No available redeemed food instruments."
          End Get
      End Property
      Public Shared ReadOnly Property NoEBTMockParticipants() As String
          Get
              Return "No available redeemed EBT transactions."
          End Get
      End Property 'NoEBTMockParticipants

#End Region

  End Class
#End Region

#Region "VendorAuthorizationPrintoutPopup"
  ''' <summary>
  ''' Text for the print-application popup, where the save action prints rather than saves, so
  ''' SaveButtonLabel returns Print.
  ''' </summary>
  Public Class VendorAuthorizationPrintoutPopup
#Region "Title"
      Public Shared ReadOnly Property Title() As String
          Get
              Return "Print Application"
          End Get
      End Property
#End Region

#Region "Data entry fields"

      Public Shared ReadOnly Property AuthorizationGroupLabel() As String
          Get
              Return "Printout"
          End Get
      End Property

#Region "New, Present, Past Radio Buttons"
      ''' <summary>
      ''' The three radio options map a time frame to an application: Future to the new one, Present
      ''' to the current one and Past to the previous one, each with a tool tip of the same stem.
      ''' </summary>
      Public Shared ReadOnly Property FutureLabel() As String
          Get
              Return "New Authorization Application"
          End Get
      End Property

      Public Shared ReadOnly Property FutureToolTip() As String
          Get
              Return "Select this option to print the vendor's new authorization application."
          End Get
      End Property

      Public Shared ReadOnly Property PresentLabel() As String
          Get
              Return "Current Authorization Application"
          End Get
      End Property

      Public Shared ReadOnly Property PresentToolTip() As String
          Get
              Return "Select this option to print the vendor's current authorization application."
          End Get
      End Property

      Public Shared ReadOnly Property PastLabel() As String
          Get
              Return "Previous Authorization Application"
          End Get
      End Property

      Public Shared ReadOnly Property PastToolTip() As String
          Get
              Return "Select this option to print the vendor's previous authorization application."
          End Get
      End Property
#End Region

#End Region

#Region "Buttons"
      Public Shared ReadOnly Property SaveButtonLabel() As String
          Get
              Return "Print"
          End Get
      End Property

      Public Shared ReadOnly Property SaveButtonToolTip() As String
          Get
              Return "Click this button to print the selected authorization application."
          End Get
      End Property

      Public Shared ReadOnly Property CancelButtonLabel() As String
          Get
              Return "Cancel"
          End Get
      End Property

      Public Shared ReadOnly Property CancelButtonToolTip() As String
          Get
              Return "Discards any changes and closes the screen."
          End Get
      End Property
#End Region

#Region "Validation"
      ''' <summary>
      ''' One validation message covers the case where none of the three radio options is chosen.
      ''' </summary>
      Public Shared ReadOnly Property SelectedAuthorizationRequired() As String
          Get
              Return "A selection is required."
          End Get
      End Property
#End Region
  End Class
#End Region

#Region "EBTResponseMessagePopup"
  Public Class EBTResponseMessagePopup

#Region "Title"
      ''' <summary>
      ''' Title for a single response; PageTitleMultiple below is used when a position within
      ''' several responses has to be shown.
      ''' </summary>
      Public Shared ReadOnly Property PageTitle() As String
          Get
              Return "EBT Response"
          End Get
      End Property

      ''' <summary>
      ''' Composite format string for String.Format with two arguments; for example, the arguments 2
      ''' and 5 give "EBT Response (2 of 5)". Passing fewer than two arguments makes String.Format
      ''' throw a FormatException.
      ''' </summary>
      Public Shared ReadOnly Property PageTitleMultiple() As String
          Get
              Return "EBT Response ({0} of {1})"
          End Get
      End Property
#End Region

#Region "Data"
      Public Shared ReadOnly Property RequestTextLabel() As String
          Get
              Return "Request Summary"
          End Get
      End Property

      Public Shared ReadOnly Property RequestTextToolTip() As String
          Get
              Return "This specifies the basic data that was transmitted while transacting with the EBT System."
          End Get
      End Property

      ''' <summary>
      ''' The visible captions Response Code and Response Summary sit on properties named ErrorCode
      ''' and ErrorMessage; rewording the text is safe, but renaming a property breaks every caller
      ''' that refers to it by name.
      ''' </summary>
      Public Shared ReadOnly Property ActionNameLabel() As String
          Get
              Return "Message Name"
          End Get
      End Property

      Public Shared ReadOnly Property ActionNameToolTip() As String
          Get
              Return "This specifies the type of communication transacted with the EBT System."
          End Get
      End Property

      Public Shared ReadOnly Property ErrorCodeLabel() As String
          Get
              Return "Response Code"
          End Get
      End Property

      Public Shared ReadOnly Property ErrorCodeToolTip() As String
          Get
              Return "This specifies the code received from the EBT System."
          End Get
      End Property

      Public Shared ReadOnly Property ErrorMessageLabel() As String
          Get
              Return "Response Summary"
          End Get
      End Property

      Public Shared ReadOnly Property ErrorMessageToolTip() As String
          Get
              Return "This specifies the meaning of the code received from the EBT System."
          End Get
      End Property
#End Region

#Region "Exception"
      ''' <summary>
      ''' Labels for the exception details shown when a call to the EBT System fails: type name,
      ''' message and stack trace, each with its own tool tip.
      ''' </summary>
      Public Shared ReadOnly Property ExceptionTypeNameLabel() As String
          Get
              Return "Exception Type Name"
          End Get
      End Property

      Public Shared ReadOnly Property ExceptionTypeNameToolTip() As String
          Get
              Return "This specifies the type of exception received while transacting with the EBT System."
          End Get
      End Property

      Public Shared ReadOnly Property ExceptionMessageLabel() As String
          Get
              Return "Exception Message"
          End Get
      End Property

      Public Shared ReadOnly Property ExceptionMessageToolTip() As String
          Get
              Return "This specifies the unhandled exception message received while transacting with the EBT System."
          End Get
      End Property

      Public Shared ReadOnly Property ExceptionStackTraceLabel() As String
          Get
              Return "Stack Trace"
          End Get
      End Property

      Public Shared ReadOnly Property ExceptionStackTraceToolTip() As String
          Get
              Return "This specifies the unhandled exception stack trace received while transacting with the EBT System."
          End Get
      End Property
#End Region

#Region "Buttons"
      ''' <summary>
      ''' Captions for stepping backward and forward through several responses, the same case that
      ''' PageTitleMultiple numbers.
      ''' </summary>
      Public Shared ReadOnly Property MoveLeftButtonLabel() As String
          Get
              Return "Previous Response"
          End Get
      End Property

      Public Shared ReadOnly Property MoveLeftToolTip() As String
          Get
              Return "Click this button to view the previous response."
          End Get
      End Property

      Public Shared ReadOnly Property MoveRightButtonLabel() As String
          Get
              Return "Next Response"
          End Get
      End Property

      Public Shared ReadOnly Property MoveRightToolTip() As String
          Get
              Return "Click this button to view the next response."
          End Get
      End Property

      Public Shared ReadOnly Property CopyToClipboardButtonLabel() As String
          Get
              Return "Copy to Clipboard"
          End Get
      End Property

      Public Shared ReadOnly Property CopyToClipboardToolTip() As String
          Get
              Return "Click this button to save the information received to the clipboard."
          End Get
      End Property

      ''' <summary>
      ''' The caption reads Close even though the property is named CancelButtonLabel; FeedbackPopup
      ''' repeats the same pair.
      ''' </summary>
      Public Shared ReadOnly Property CancelButtonLabel() As String
          Get
              Return "Close"
          End Get
      End Property

      Public Shared ReadOnly Property CancelButtonToolTip() As String
          Get
              Return "Discards any changes and closes the screen."
          End Get
      End Property
#End Region
  End Class
#End Region

#Region "FeedbackPopup"
  ''' <summary>
  ''' Its labels reuse the exception-message property names but describe feedback text, and its copy
  ''' and close strings repeat those of EBTResponseMessagePopup word for word, so a wording change
  ''' has to be made in both classes to stay consistent.
  ''' </summary>
  Public Class FeedbackPopup

#Region "Data"

      Public Shared ReadOnly Property ExceptionMessageLabel() As String
          Get
              Return "Feedback Message"
          End Get
      End Property

      Public Shared ReadOnly Property ExceptionMessageToolTip() As String
          Get
              Return "This specifies the feedback that was received after processing the operation initiated by the user."
          End Get
      End Property
#End Region

#Region "Buttons"

      Public Shared ReadOnly Property CopyToClipboardButtonLabel() As String
          Get
              Return "Copy to Clipboard"
          End Get
      End Property

      Public Shared ReadOnly Property CopyToClipboardToolTip() As String
          Get
              Return "Click this button to save the information received to the clipboard."
          End Get
      End Property

      Public Shared ReadOnly Property CancelButtonLabel() As String
          Get
              Return "Close"
          End Get
      End Property

      Public Shared ReadOnly Property CancelButtonToolTip() As String
          Get
              Return "Discards any changes and closes the screen."
          End Get
      End Property
#End Region
  End Class
#End Region

#Region "TelehealthUserMaintenance"

  ''' <summary>
  ''' Nested two levels deep and reached as
  ''' StringTable.TelehealthUserMaintenance.InformationalMessages.SavedSuccess.
  ''' </summary>
  Public Class TelehealthUserMaintenance
#Region "InformationalMessages"
      Public Class InformationalMessages

          Public Shared ReadOnly Property SavedSuccess() As String
              Get
                  Return "Telehealth user changes saved successfully."
              End Get
          End Property

      End Class
#End Region
  End Class

#End Region

#Region "BenefitIssuances"

  ''' <summary>
  ''' Success and failure notices for sending a shopping list, reached through
  ''' StringTable.BenefitIssuances.InformationalMessages.
  ''' </summary>
  Public Class BenefitIssuances
#Region "InformationalMessages"
      Public Class InformationalMessages
          Public Shared ReadOnly Property SentSuccess() As String
              Get
                  Return "Shopping List sent successfully."
              End Get
          End Property
          Public Shared ReadOnly Property SentFailed() As String
              Get
                  Return "Shopping List sent failed."
              End Get
          End Property
      End Class
#End Region
  End Class

#End Region

End Class
