''' <summary>
''' Turns a lookup check position into flat print-format settings by copying its text and
''' coordinates and resolving its optional font, font weight and font style IDs to names from the
''' current configuration's lookup lists. Each lookup uses the same fallback: a missing ID and an ID
''' with no match both get the matching PclCommands default string. Unset numeric and flag values
''' get fixed defaults. All properties stay settable after construction.
''' </summary>
Public Class PositionFormatData

    Sub New(ByVal position As Tormevo.Model.Lookup.CheckPosition)

        InstrumentType = position.Type
        FieldName = position.Description
        DefaultText = position.Value
        HorizontalPosition = position.xPosition
        VerticalPosition = position.yPosition
        ' Only the first font whose ID matches is used. A font ID with no matching font gets the
        ' same default proportional font name as a position with no font ID at all.
        If position.ctFontID.HasValue Then
            Dim tempFont As Tormevo.Model.Lookup.Font = _
                Tormevo.Model.Configuration.Current.Fonts.Where(Function(item) item.ID = position.ctFontID.Value).FirstOrDefault
            If tempFont IsNot Nothing Then
                Font = tempFont.Name
            Else
                Font = PclCommands.DefaultProportionalFont.GetStringValue
            End If
        Else
            Font = PclCommands.DefaultProportionalFont.GetStringValue
        End If

        ' For example, a position with no FontSize gets 10, and one with FontSize 12 keeps 12.
        FontSize = If(position.FontSize.HasValue, position.FontSize.Value, 10)
        If position.ctFontWeightID.HasValue Then
            Dim tempValue As Tormevo.Model.Lookup.FontWeight = _
              Tormevo.Model.Configuration.Current.FontWeights.Where(Function(item) item.ID = position.ctFontWeightID.Value).FirstOrDefault
            If tempValue IsNot Nothing Then
                FontWeight = tempValue.Name
            Else
                FontWeight = PclCommands.DefaultFontWeight.GetStringValue
            End If
        Else
            FontWeight = PclCommands.DefaultFontWeight.GetStringValue
        End If

        If position.ctFontStyleID.HasValue Then
            Dim tempValue As Tormevo.Model.Lookup.FontStyle = _
               Tormevo.Model.Configuration.Current.FontStyles.Where(Function(item) item.ID = position.ctFontStyleID.Value).FirstOrDefault
            If tempValue IsNot Nothing Then
                FontStyle = tempValue.Name
            Else
                FontStyle = PclCommands.DefaultFontStyle.GetStringValue
            End If
        Else
            FontStyle = PclCommands.DefaultFontStyle.GetStringValue
        End If

        ' Unset IsFixedWidth becomes False, and unset Pitch and MaxLength become 0, so these
        ' properties never carry a missing state.
        IsFixedWidth = If(position.IsFixedWidth.HasValue, position.IsFixedWidth.Value, False)
        Pitch = If(position.Pitch.HasValue, position.Pitch.Value, 0)
        MaxLength = If(position.MaxLength.HasValue, position.MaxLength.Value, 0)
    End Sub

    Public Property InstrumentType As String
    Public Property FieldName As String
    Public Property DefaultText As String
    Public Property HorizontalPosition As Integer
    Public Property VerticalPosition As Integer
    Public Property Font As String
    Public Property FontSize As Integer
    Public Property FontWeight As String
    Public Property FontStyle As String
    Public Property IsFixedWidth As Boolean
    Public Property Pitch As Integer
    Public Property MaxLength As Integer
End Class
