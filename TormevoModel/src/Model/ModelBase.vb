Namespace Tormevo.Model
    ''' <summary>
    ''' Base of the saved records: the key and the audit stamps that AuditedViewModelBase and
    ''' AuditDetails show.
    ''' </summary>
    Public Class ModelBase
        Public Property ID As Integer
        Public Property CreatedDate As Date
        Public Property CreatedByAppUserID As Integer
        Public Property LastModifiedDate As Date
        Public Property LastModifiedByAppUserID As Integer
        ''' <summary>Display name of the user who created the record.</summary>
        Public Property CreatedBy As String
        ''' <summary>Display name of the user who last changed the record.</summary>
        Public Property LastModifiedBy As String

        ''' <summary>
        ''' The record of that ID: Current when it already is the one, else the one of that ID among
        ''' Items; Nothing when there is no ID or no such record. The records are models or the
        ''' screens' rows over them, read by their ID property.
        ''' </summary>
        Public Shared Function EnsureModel(Of T As Class)(Current As T, ID As Integer?, Items As IEnumerable) As T
            If Not ID.HasValue Then Return Nothing
            If Current IsNot Nothing AndAlso CObj(Current).ID = ID.Value Then Return Current
            If Items Is Nothing Then Return Nothing
            Return Items.OfType(Of T)().FirstOrDefault(Function(_M) CObj(_M).ID = ID.Value)
        End Function

        ''' <summary>The ID of the record (a model or a row over one); Nothing when there is no record.</summary>
        Public Shared Function EnsureModelID(Of T As Class)(Model As T) As Integer?
            If Model Is Nothing Then Return Nothing
            Return CInt(CObj(Model).ID)
        End Function
    End Class
End Namespace
