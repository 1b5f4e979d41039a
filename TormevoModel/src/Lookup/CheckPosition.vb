Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Check position lookup item.
    ''' </summary>
    Public Class CheckPosition
        Inherits LookupBase

        Public Property Description As String
        ''' <summary>
        ''' Nullable settings here and below hold Nothing when no value is given.
        ''' </summary>
        Public Property FontSize As Integer?
        Public Property IsFixedWidth As Boolean?
        Public Property MaxLength As Integer?
        Public Property Pitch As Integer?
        ''' <summary>
        ''' Brackets let the reserved word Type name the property.
        ''' </summary>
        Public Property [Type] As String
        Public Property Value As String
        Public Property ctFontID As Integer?
        Public Property ctFontStyleID As Integer?
        Public Property ctFontWeightID As Integer?
        ''' <summary>
        ''' Coordinates are held as text, so layout code must parse them.
        ''' </summary>
        Public Property xPosition As String
        Public Property yPosition As String

    End Class

End Namespace
