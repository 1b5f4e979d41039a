Namespace Tormevo.Model.His
    ''' <summary>
    ''' statelabtstrslts record, as the view models read it.
    ''' </summary>
    Public Class statelabtstrslts
        Public Property bloodlead As String
        Public Property loodleadcollectiondate As String
    End Class
End Namespace
