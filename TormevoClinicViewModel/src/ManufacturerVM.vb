''' <summary>
''' Wraps a Model.Manufacturer for display and derives read-only text and values from it. The model
''' is set once in the constructor and never replaced. ID and Name check for a missing model, while
''' AddressText and Type read its fields directly. Type looks up the model's type ID in the current
''' configuration's ManufacturerTypes list.
''' </summary>
Public Class ManufacturerVM
    Inherits ViewModelBase


#Region "Fields"

    Private m_ManufacturerModel As Model.Manufacturer

#End Region

#Region "Properties"

    Public ReadOnly Property ManufacturerModel As Model.Manufacturer
        Get
            Return m_ManufacturerModel
        End Get
    End Property


    Public ReadOnly Property ID As Integer?
        Get
            ' With no model, ID gives 0 rather than Nothing, even though the property is nullable.
            Return If(m_ManufacturerModel Is Nothing, 0, m_ManufacturerModel.ID)
        End Get
    End Property


    Public ReadOnly Property Name As String
        Get
            Return If(m_ManufacturerModel Is Nothing, Nothing, m_ManufacturerModel.Name)
        End Get
    End Property


    Public ReadOnly Property AddressText As String
        Get
            Dim _val As New Text.StringBuilder(m_ManufacturerModel.Address1)
            If Not String.IsNullOrWhiteSpace(m_ManufacturerModel.Address2) Then
                ' Address2 is skipped when blank or equal to Address1, so the same street is not
                ' shown twice; for example, "A" and "B" give "A, B, City, ST Zip".
                If m_ManufacturerModel.Address1 <> m_ManufacturerModel.Address2 Then _val.Append(", " & m_ManufacturerModel.Address2)
            End If

            _val.AppendFormat(", {0}, {1} {2}", m_ManufacturerModel.City, m_ManufacturerModel.State, m_ManufacturerModel.Zip)

            Return _val.ToString
        End Get
    End Property


    Public ReadOnly Property Type As String
        Get
            Dim _e = (From _T As Model.Lookup.ManufacturerType In Model.Configuration.Current.ManufacturerTypes
                      Where m_ManufacturerModel.ctManufacturerTypeID = _T.ID).FirstOrDefault
            ' A type ID that has no matching lookup entry yields an empty string, not Nothing.
            If IsNothing(_e) Then Return String.Empty
            Return _e.Name
        End Get
    End Property

#End Region

    Sub New(ByVal manufacturerObj As Model.Manufacturer)
        m_ManufacturerModel = manufacturerObj
    End Sub

End Class
