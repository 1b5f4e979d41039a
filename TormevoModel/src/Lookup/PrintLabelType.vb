Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' A label sheet: how many labels across and down, and its measures as comma-separated lists
    ''' (width,height; top,bottom,left,right text margins; horizontal,vertical gaps; label margins).
    ''' </summary>
    Public Class PrintLabelType
        Inherits LookupBase

        Public Property LabelType As Integer
        Public Property LabelsAcross As Integer
        Public Property LabelsDown As Integer
        Public Property LabelWidthHeight As String
        Public Property MarginsTBLR As String
        Public Property SpacesHorizVert As String
        Public Property LabelMarginsTopBottom As String
        Public Property LabelMarginsLeftRight As String
    End Class
End Namespace
