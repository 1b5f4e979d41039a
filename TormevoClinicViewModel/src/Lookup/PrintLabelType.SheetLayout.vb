Namespace Lookup
    ''' <summary>
    ''' The label sheet's layout as the label printing screen reads it, and the sheets to choose from.
    ''' </summary>
    Partial Public Class PrintLabelType

        ''' <summary>
        ''' Each call asks the common data service again and wraps every returned model in a new
        ''' PrintLabelType. Callers get fresh instances in the service's order, never a shared list.
        ''' </summary>
        Public Shared Function GetPrintLabelTypes() As List(Of PrintLabelType)
            Return Model.DataServicesFactory.GetCommonDataService().GetPrintLabelTypes().Select(Function(_T) New PrintLabelType(_T)).ToList()
        End Function

        Public ReadOnly Property LabelType As LabelType
            Get
                ' The model's value is cast straight to the LabelType enum without a check, so a
                ' number outside the enum still comes back as that number.
                Return CType(PrintLabelTypeModel.LabelType, LabelType)
            End Get
        End Property

        Public ReadOnly Property LabelsAcross As Integer
            Get
                Return PrintLabelTypeModel.LabelsAcross
            End Get
        End Property

        Public ReadOnly Property LabelsDown As Integer
            Get
                Return PrintLabelTypeModel.LabelsDown
            End Get
        End Property

        ''' <summary>The columns printing can start at on a partly used sheet: 1 to LabelsAcross.</summary>
        Public ReadOnly Property NextAcrossList As List(Of Integer)
            Get
                ' Math.Max keeps a negative count away from Enumerable.Range, which throws on one.
                ' A count of zero or less gives an empty list, and 3 across gives 1, 2, 3. A new
                ' list is built on every read.
                Return Enumerable.Range(1, Math.Max(LabelsAcross, 0)).ToList()
            End Get
        End Property

        ''' <summary>The rows printing can start at on a partly used sheet: 1 to LabelsDown.</summary>
        Public ReadOnly Property NextTopList As List(Of Integer)
            Get
                ' This works the same way as the across list: 4 labels down gives 1, 2, 3, 4, and
                ' 0 gives an empty list.
                Return Enumerable.Range(1, Math.Max(LabelsDown, 0)).ToList()
            End Get
        End Property

        ''' <summary>
        ''' This and the layout strings below are passed on exactly as the model stores them, with
        ''' no parsing or checking here.
        ''' </summary>
        Public ReadOnly Property LabelWidthHeight As String
            Get
                Return PrintLabelTypeModel.LabelWidthHeight
            End Get
        End Property

        Public ReadOnly Property MarginsTBLR As String
            Get
                Return PrintLabelTypeModel.MarginsTBLR
            End Get
        End Property

        Public ReadOnly Property SpacesHorizVert As String
            Get
                Return PrintLabelTypeModel.SpacesHorizVert
            End Get
        End Property

        Public ReadOnly Property LabelMarginsTopBottom As String
            Get
                Return PrintLabelTypeModel.LabelMarginsTopBottom
            End Get
        End Property

        Public ReadOnly Property LabelMarginsLeftRight As String
            Get
                Return PrintLabelTypeModel.LabelMarginsLeftRight
            End Get
        End Property

    End Class
End Namespace
