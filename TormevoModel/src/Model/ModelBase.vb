Namespace Tormevo.Model
    ''' <summary>
    ''' Base of the saved records: the key, the audit stamps that AuditedViewModelBase and
    ''' AuditDetails show, and change notification for the screens bound to a record.
    ''' </summary>
    Public Class ModelBase
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Property ID As Integer
        Public Property CreatedDate As Date
        Public Property CreatedByAppUserID As Integer
        Public Property LastModifiedDate As Date
        Public Property LastModifiedByAppUserID As Integer
        ''' <summary>Display name of the user who created the record.</summary>
        Public Property CreatedBy As String
        ''' <summary>Display name of the user who last changed the record.</summary>
        Public Property LastModifiedBy As String

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace
