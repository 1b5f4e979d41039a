Namespace Tormevo.Model.His
    ''' <summary>
    ''' inhouselabtstrslts record, as the view models read it.
    ''' </summary>
    Public Class inhouselabtstrslts
        ''' <summary>
        ''' Each result comes with its own collect-date property, both as plain strings, so a reader
        ''' must parse and pair them itself; either stays Nothing when the answer leaves it out.
        ''' </summary>
        Public Property hemoglobin As String
        Public Property hemoglobincollectdate As String
        Public Property hematocrit As String
        Public Property hematocritcollectdate As String
        Public Property cholesterol As String
        Public Property cholesterolcollectdate As String
        Public Property hbalc As String
        Public Property hbalccollectdate As String
    End Class
End Namespace
