' Supplies validation texts for entering food instrument details: date ranges, issue and spend
' dates, serial number ranges, booklet number ranges, and family, participant and EBA identifiers.
' Every class on the path StringTable.Food.FoodInstrument.ValidationErrorMessages is Partial, so
' other declarations can add members to the same class, and property names must stay unique across
' all of them. Each member is a Shared ReadOnly property returning a literal. Serial and booklet
' numbers share one pattern of messages: required, numeric, greater than zero, and start not above
' end.
Partial Public Class StringTable
    Partial Public Class Food
        Partial Public Class FoodInstrument
            Partial Public Class ValidationErrorMessages
                ''' <summary>
                ''' The exchange rule is met by a quantity in either field or in both, so the
                ''' message lists all three options.
                ''' </summary>
                Public Shared ReadOnly Property ExchangeMinFromEBT As String
                    Get
                        Return "You are trying to do an exchange formula.  You need to enter a quantity in the Quantity in Hand field, the Quantity from EBT Account field, or BOTH."
                    End Get
                End Property
                ''' <summary>
                ''' Compares the From Date with today's date. A From Date one day in the future gets
                ''' this text, but today itself does not, since only "greater than" is named.
                ''' </summary>
                Public Shared ReadOnly Property InvalidDate As String
                    Get
                        Return "From Date cannot be greater than today's date."
                    End Get
                End Property
                Public Shared ReadOnly Property FromDateEmpty As String
                    Get
                        Return "From Date cannot be empty."
                    End Get
                End Property
                Public Shared ReadOnly Property ToDateEmpty As String
                    Get
                        Return "To Date cannot be empty."
                    End Get
                End Property
                ''' <summary>
                ''' The three empty-date messages cover the issue, first spend and last spend dates
                ''' separately, so each field can report its own error.
                ''' </summary>
                Public Shared ReadOnly Property EmptyIssuedDate As String
                    Get
                        Return "Issued Date Cannot be Emtpy."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyFirstUseDate As String
                    Get
                        Return "First Spend Date Cannot be Emtpy."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyLastUseDate As String
                    Get
                        Return "Last Spend Date Cannot be Emtpy."
                    End Get
                End Property
                ''' <summary>
                ''' InvalidEndingSerialNumber and InvalidStartingSerialNumber word the same ordering
                ''' rule from each end. With start 100 and end 90, either text applies. With start
                ''' 100 and end 100, neither does, since equal values are allowed.
                ''' </summary>
                Public Shared ReadOnly Property InvalidEndingSerialNumber As String
                    Get
                        Return "Ending Serial Number must be greater than or equal to the Starting Serial Number."
                    End Get
                End Property
                ''' <summary>
                ''' Applies when a bound of the serial range is blank, a case where the
                ''' start-versus-end comparison has nothing to compare.
                ''' </summary>
                Public Shared ReadOnly Property SerialNumberRangeCannotbeEmpty As String
                    Get
                        Return "Starting and Ending Serial Numbers must have a value."
                    End Get
                End Property
                Public Shared ReadOnly Property InvalidStartingSerialNumber As String
                    Get
                        Return "Starting Serial # Must be Less than or Equal to the Ending Serial #."
                    End Get
                End Property
                Public Shared ReadOnly Property InvalidSerialNumber As String
                    Get
                        Return "Serial Number Should be Numeric."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyStartingSerialNumber As String
                    Get
                        Return "Starting Serial Number is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyEndingSerialNumber As String
                    Get
                        Return "Ending Serial Number is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptySerialNumber As String
                    Get
                        Return "Serial # is a required field."
                    End Get
                End Property
                ''' <summary>
                ''' A value of 0 gets this text, while 1 passes. SerialNumberZeroEmpty below also
                ''' allows a blank value, for fields where the number is optional.
                ''' </summary>
                Public Shared ReadOnly Property SerialNumberZero As String
                    Get
                        Return "Serial Number must be greater than Zero."
                    End Get
                End Property
                Public Shared ReadOnly Property StartingSerialNumberZero As String
                    Get
                        Return "Starting Serial Number must be greater than Zero."
                    End Get
                End Property
                Public Shared ReadOnly Property EndingSerialNumberZero As String
                    Get
                        Return "Ending Serial Number must be greater than Zero."
                    End Get
                End Property
                Public Shared ReadOnly Property SerialNumberZeroEmpty As String
                    Get
                        Return "Serial Number must be empty or greater than Zero."
                    End Get
                End Property
                Public Shared ReadOnly Property InvalidBookletNumber As String
                    Get
                        Return "Booklet Number Should be Numeric."
                    End Get
                End Property
                ''' <summary>
                ''' The booklet messages mirror the serial number ones: start 5 with end 3 breaks
                ''' the order rule, while start 5 with end 5 is accepted because equality is
                ''' allowed.
                ''' </summary>
                Public Shared ReadOnly Property InvalidEndingBookletNumber As String
                    Get
                        Return "Ending Booklet Number must be greater than or equal to the Starting Booklet Number."
                    End Get
                End Property
                Public Shared ReadOnly Property BookletNumberRangeCannotbeEmpty As String
                    Get
                        Return "Starting and Ending Booklet Numbers must have a value."
                    End Get
                End Property
                Public Shared ReadOnly Property InvalidStartingBookletNumber As String
                    Get
                        Return "Starting Booklet # Must be Less than or Equal to the Ending Booklet #."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyStartingBookletNumber As String
                    Get
                        Return "Starting Booklet Number is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyEndingBookletNumber As String
                    Get
                        Return "Ending Booklet Number is a required field."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyBookletNumber As String
                    Get
                        Return "Booklet # is a required field."
                    End Get
                End Property
                ''' <summary>
                ''' The family, participant and EBA identifier messages each ask only for a value
                ''' and name no format or range.
                ''' </summary>
                Public Shared ReadOnly Property EmptyFamilyID As String
                    Get
                        Return "Family ID must have a value."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyParticipantID As String
                    Get
                        Return "Participant ID must have a value."
                    End Get
                End Property
                Public Shared ReadOnly Property EmptyEBANumber As String
                    Get
                        Return "EBA Number must have a value."
                    End Get
                End Property
                ''' <summary>
                ''' Booklet counterpart of SerialNumberZero: 0 gets this text, and any number from 1
                ''' up does not.
                ''' </summary>
                Public Shared ReadOnly Property BookletNumberZero As String
                    Get
                        Return "Booklet Number must be greater than Zero."
                    End Get
                End Property
                Public Shared ReadOnly Property StartingBookletNumberZero As String
                    Get
                        Return "Starting Booklet Number must be greater than Zero."
                    End Get
                End Property

            End Class
        End Class
    End Class
End Class
