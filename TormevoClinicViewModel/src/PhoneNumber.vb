Imports System.Text

''' <summary>
''' Object that models a North American telephone number string, capable of parsing a raw string, 
''' with or without formatting, into its component parts:
''' </summary>
''' <remarks></remarks>
Public Class PhoneNumber
    ''' <summary>
    ''' Parts are held as digit strings. ToString joins them as [CC][NPA][CO][4Char], for example
    ''' "1" + "555" + "123" + "4567" gives "15551234567".
    ''' </summary>
    Private m_NumberingPlanAreaCode As String '[NPA]
    Private m_CentralOfficeCode As String '[CO]
    Private m_SubscriberNumber As String '[4Char]
    Private m_NumberPrefix As String 'Country Code
    ''' <summary>
    ''' An enum used to track the validation state of the phone address.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum ValidationTypes
        'Note: This is REQUIRED to be entirely contigous starting at 0.
        Valid = 0
        ''' <summary>
        ''' New instances start here, and Clear returns to it.
        ''' </summary>
        UnsetValue = 1
        InvalidLength = 2
    End Enum
    'Flag to record the validation status of the address.
    Private m_ValidationStatus As ValidationTypes = ValidationTypes.UnsetValue
    ''' <summary>
    ''' Gets the ValidationStatus.
    ''' </summary>
    ''' <value>
    ''' The ValidationStatus.
    ''' </value>
    ''' <returns>
    ''' The ValidationStatus.
    ''' </returns>
    ''' <remarks>
    ''' This property is read only.
    ''' </remarks>
    Public ReadOnly Property ValidationStatus() As ValidationTypes
        Get
            Return m_ValidationStatus
        End Get
    End Property
    ''' <summary>
    ''' A boolean flag indicating the validation status of the Phone number.
    ''' </summary>
    ''' <value>
    ''' The boolean value represents the validation state of the Phone number.
    ''' </value>
    ''' <returns>
    ''' Returns True if is valid; else False.
    ''' </returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return m_ValidationStatus = ValidationTypes.Valid
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Country Code.
    ''' </summary>
    ''' <value>
    ''' Usually 1 for North American Numbers.
    ''' </value>
    ''' <returns>
    ''' The Country Code.
    ''' </returns>
    ''' <remarks>
    ''' Country code an be 1-3 digits.
    ''' </remarks>
    Public Property NumberPrefix() As String
        Get
            Return m_NumberPrefix
        End Get
        Set(value As String)
            m_NumberPrefix = value
        End Set
    End Property
    ''' <summary>
    ''' The NumberingPlanAreaCode used to identify a geographic area or other.
    ''' </summary>
    ''' <value>
    ''' String.
    ''' </value>
    ''' <returns>
    ''' NumberingPlanAreoCode.
    ''' </returns>
    ''' <remarks>
    ''' This represents the first three digits of the 7 following the
    ''' Country Code.
    ''' </remarks>
    Public Property NumberingPlanAreaCode() As String
        Get
            Return m_NumberingPlanAreaCode
        End Get
        Set(value As String)
            m_NumberingPlanAreaCode = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the CentralOffice.
    ''' </summary>
    ''' <value>
    ''' Returns a value for the Central Office.
    ''' </value>
    ''' <returns>
    ''' The Central Office CO.
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    Public Property CentralOffice() As String
        Get
            Return m_CentralOfficeCode
        End Get
        Set(value As String)
            m_CentralOfficeCode = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or Sets the last four digits; the SubscriberNumber.
    ''' </summary>
    ''' <value>
    ''' String value of the Subscriber number portion of the phone number.
    ''' </value>
    ''' <returns>
    ''' Subscribernumber portion of the Phone Number.
    ''' </returns>
    ''' <remarks>
    ''' This is the last 4 digits of the telphone number.
    ''' </remarks>
    Public Property SubscriberNumber() As String
        Get
            Return m_SubscriberNumber
        End Get
        Set(value As String)
            m_SubscriberNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Implements the contract to read and write its complete information as an unformatted
    ''' string value.
    ''' </summary>
    ''' <value>
    ''' The telephone number string to parse, with or without formatting characters.
    ''' </value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property StringValue As String
        Get
            Return ToString()
        End Get
    End Property
    ''' <summary>
    ''' Creates and returns an unformatted String that represents the complete phone number, 
    ''' including Country Code, in sequence from left to right: [CC][NPA][CO][4Char].
    ''' </summary>
    ''' <returns>
    ''' String.
    ''' </returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' A part still Nothing (before Clear or SetStringValue) joins as String.Empty.
        Return New String((m_NumberPrefix + m_NumberingPlanAreaCode + m_CentralOfficeCode + m_SubscriberNumber).ToCharArray)
    End Function
    ''' <summary>
    ''' Parses a telephone number string, with or without formatting characters, to populate
    ''' its component parts in sequence from left to right: [CC][NPA][CO][4Char].
    ''' </summary>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Function SetStringValue(value As String) As Boolean
        'Clear the object always to create a scratch object.
        Call Clear()
        'Remove all formatting.
        value = RemoveFormatting(value)
        'Strict length on the Phone Number.
        If value.Count = 10 Then
            ' For example, "(555) 123-4567" strips to "5551234567", giving 555, 123 and 4567.
            ' NumberPrefix stays empty.
            NumberingPlanAreaCode = value.Substring(0, 3)
            CentralOffice = value.Substring(3, 3)
            SubscriberNumber = value.Substring(6, 4)
            m_ValidationStatus = ValidationTypes.Valid
        Else
            ' Input with no digits reaches here as an empty string and returns False with
            ' UnsetValue.
            If ViewModelExtentionMethods.IsNullOrEmpty(value) Then
                m_ValidationStatus = ValidationTypes.UnsetValue
                Return False
            Else
                'If not 10, assume an error in entry and make a best effort
                m_ValidationStatus = PhoneNumber.ValidationTypes.InvalidLength
                ' Parts are taken from the end: SubscriberNumber, then CentralOffice, then
                ' NumberingPlanAreaCode, with the rest as NumberPrefix. Parts not reached keep
                ' String.Empty from Clear. Every path in this branch returns False and keeps
                ' InvalidLength, even when all four parts are filled.
                Dim Temp As String = value
                SubscriberNumber = Temp.Right(4)
                Temp = Temp.TruncateRight(4)
                If Temp.Count = 0 Then
                    Return False
                Else
                    CentralOffice = Temp.Right(3)
                    Temp = Temp.TruncateRight(3)
                    If Temp.Count = 0 Then
                        Return False
                    Else
                        NumberingPlanAreaCode = Temp.Right(3)
                        Temp = Temp.TruncateRight(3)
                        If Temp.Count = 0 Then
                            Return False
                        Else
                            NumberPrefix = Temp
                            Return False
                        End If

                    End If

                End If


            End If
        End If

        ' Only the exact 10-digit case reaches this.
        Return True

    End Function
    ''' <summary>
    ''' Resets all the parts of the phone number and ValidationStatus.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()

        ' Empty strings rather than Nothing let ToString run without throwing on a cleared object.
        NumberPrefix = String.Empty
        NumberingPlanAreaCode = String.Empty
        CentralOffice = String.Empty
        SubscriberNumber = String.Empty
        m_ValidationStatus = ValidationTypes.UnsetValue

    End Sub

    ''' <summary>
    ''' Only an empty StringValue changes the status, to UnsetValue. True leaves the status
    ''' unchanged, so it does not mean IsValid.
    ''' </summary>
    Public Function ValidateNumber() As Boolean
        If ViewModelExtentionMethods.IsNullOrEmpty(StringValue) Then
            m_ValidationStatus = ValidationTypes.UnsetValue
            Return False
        Else
            Return True


        End If

    End Function
    ''' <summary>
    ''' Removes all non-numeric characters from a string that represent phone number formatting.
    ''' </summary>
    ''' <param name="Number">
    ''' The string to remove the formatting characters from.
    ''' </param>
    ''' <returns>
    ''' A string containing only the numeric characters of the Number.
    ''' </returns>  
    ''' <remarks>
    ''' </remarks>
    Public Function RemoveFormatting(Number As String) As String
        ' Nothing yields String.Empty, so callers can take .Count safely. Char.IsNumber also keeps
        ' non-ASCII Unicode digits and number characters such as superscripts, not only 0 to 9.
        If Number Is Nothing Then
            Return String.Empty
        End If
        Dim Builder As StringBuilder = New StringBuilder
        Dim Char1 As Char
        For Each Char1 In Number
            If Char.IsNumber(Char1) Then
                Builder.Append(Char1)
            End If
        Next
        Return Builder.ToString()
    End Function

End Class
