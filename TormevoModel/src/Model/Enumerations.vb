Namespace Tormevo.Model.Enumerations

    ''' <summary>
    ''' Creation statuses (FarmersMarketFoodInstrument.FICreationStatusID) of farmers' market food
    ''' instruments not used yet: a check printed and waiting for its delayed signature has not been
    ''' sent (FoodInstrumentCreationStatus.Created), booklets handed out are Sent.
    ''' </summary>
    Public Enum FINotUsedStatusEnum
        NotTransmitedDelayedSignature = FoodInstrumentCreationStatus.Created
        Sent = FoodInstrumentCreationStatus.Sent
    End Enum

End Namespace
