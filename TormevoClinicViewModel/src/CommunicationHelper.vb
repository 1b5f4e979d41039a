' Builds lists of SentByLevel entries describing the sender addresses that can be offered for
' outgoing email, based on the current AppUser selection and the system email address in
' SystemConfiguration. Each function adds its entries in the order State, Local, User. They differ
' in how a missing address is handled. The first substitutes the user's own address, the second
' leaves that level out, and the third substitutes the system address and always ends with a
' System entry. Each call builds a new list from the current state.
Imports crypto = Tormevo.Framework.Utility.Cryptography
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Framework.Enums

Public Class CommunicationHelper

#Region " SentByEmail Default Functions "
    ''' <summary>
    '''   Gets the default list of SentByLevels for SentBy email functionality.
    ''' </summary>
    ''' <remarks>
    '''   Pulls the default list from security access:  Agency Default Email Address
    '''     and SystemManager Default Email Address.  The corresponding access levels
    '''     are 200042 and 200001.
    ''' </remarks>
    Public Shared Function GetSentByEmailLevelsDefault() As List(Of SentByLevel)

        Dim defaultLevels As New List(Of SentByLevel)

        ' The State entry requires both a security access check and a selected state agency;
        ' neither of the other functions checks access for it.
        If SecurityManager.HasAccess(200042, True) AndAlso AppUser.SelectedStateAgency IsNot Nothing Then
            Dim sentByLevel2 As New SentByLevel
            sentByLevel2.ID = CommunicationLevel.State
            sentByLevel2.Name = Framework.Enums.GetDescription(CommunicationLevel.State)
            'The default email address comes from the database store, not from web.config
            If String.IsNullOrEmpty(SystemConfiguration.Current.EMailFromAddress) Then
                ' With no system address configured, the State entry falls back to the user's
                ' address; if the user has no Person, it is still added with EmailAddress Nothing.
                sentByLevel2.EmailAddress = If(AppUser.LoggedInUser.Person IsNot Nothing, AppUser.LoggedInUser.Person.EmailAddress, Nothing)
            Else
                sentByLevel2.EmailAddress = SystemConfiguration.Current.EMailFromAddress
            End If
            defaultLevels.Add(sentByLevel2)
        End If

        If AppUser.SelectedLocalAgency IsNot Nothing Then
            Dim sentByLevel3 As New SentByLevel
            sentByLevel3.ID = CommunicationLevel.Local
            sentByLevel3.Name = Framework.Enums.GetDescription(CommunicationLevel.Local)
            ' An empty local agency address falls back to the user's address in the same way, so
            ' the Local entry is added whenever a local agency is selected.
            If String.IsNullOrEmpty(AppUser.SelectedLocalAgency.EmailAddress) Then
                sentByLevel3.EmailAddress = If(AppUser.LoggedInUser.Person IsNot Nothing, AppUser.LoggedInUser.Person.EmailAddress, Nothing)
            Else
                sentByLevel3.EmailAddress = AppUser.SelectedLocalAgency.EmailAddress
            End If
            defaultLevels.Add(sentByLevel3)
        End If

        ' Only Person is checked, so the User entry is added even when its EmailAddress is Nothing
        ' or empty; AppUser.LoggedInUser itself must not be Nothing.
        If AppUser.LoggedInUser.Person IsNot Nothing Then
            Dim sentByLevel1 As New SentByLevel
            sentByLevel1.ID = CommunicationLevel.User
            sentByLevel1.Name = Framework.Enums.GetDescription(CommunicationLevel.User)
            sentByLevel1.EmailAddress = AppUser.LoggedInUser.Person.EmailAddress
            defaultLevels.Add(sentByLevel1)
        End If

        Return defaultLevels

    End Function

    ''' <summary>
    '''   Gets the 'No State Wide Agency' (EMSA <> 1) list of SentByLevels for SentBy email functionality.
    ''' </summary>
    ''' <remarks>
    '''   Pulls the default list from security access:  Agency Default Email Address
    '''     and SystemManager Default Email Address.  The corresponding access levels
    '''     are 200042 and 200001.
    ''' </remarks>
    Public Shared Function GetSentByEmailLevelsNoStateAgencyDefault() As List(Of SentByLevel)

        Dim defaultLevels As New List(Of SentByLevel)

        ' Here a level is included only when its address is present: the State entry needs a
        ' non-empty system address instead of falling back.
        If AppUser.SelectedStateAgency IsNot Nothing AndAlso Not String.IsNullOrEmpty(SystemConfiguration.Current.EMailFromAddress) Then
            Dim sentByLevel As New SentByLevel
            sentByLevel.ID = CommunicationLevel.State
            sentByLevel.Name = Framework.Enums.GetDescription(CommunicationLevel.State)
            sentByLevel.EmailAddress = SystemConfiguration.Current.EMailFromAddress
            defaultLevels.Add(sentByLevel)            
        End If

        If AppUser.SelectedLocalAgency IsNot Nothing AndAlso Not String.IsNullOrEmpty(AppUser.SelectedLocalAgency.EmailAddress) Then
            Dim sentByLevel As New SentByLevel
            sentByLevel.ID = CommunicationLevel.Local
            sentByLevel.Name = Framework.Enums.GetDescription(CommunicationLevel.Local)
            sentByLevel.EmailAddress = AppUser.SelectedLocalAgency.EmailAddress
            defaultLevels.Add(sentByLevel)
        End If

        ' The IsNot Nothing test lets an empty-string address through, unlike the IsNullOrEmpty
        ' tests used for the other two levels.
        If AppUser.LoggedInUser.Person IsNot Nothing AndAlso AppUser.LoggedInUser.Person.EmailAddress IsNot Nothing Then
            Dim sentByLevel As New SentByLevel
            sentByLevel.ID = CommunicationLevel.User
            sentByLevel.Name = Framework.Enums.GetDescription(CommunicationLevel.User)
            sentByLevel.EmailAddress = AppUser.LoggedInUser.Person.EmailAddress
            defaultLevels.Add(sentByLevel)        
        End If

        Return defaultLevels

    End Function

    ''' <summary>
    '''   Gets the default list of SentByLevels for the initla screen load in SentBy email functionality.
    ''' </summary>
    ''' <remarks>
    '''   Defaults to the SystemManager Default Email Address.
    ''' </remarks>
    Public Shared Function GetSentByEmailLevelsSystemDefault() As List(Of SentByLevel)

        Dim defaultLevels As New List(Of SentByLevel)

        ' Read once so that every fallback and the System entry use the same value.
        Dim sysDefault = SystemConfiguration.Current.EMailFromAddress
        ' Accounting for No State & Local Agency Programs
        If AppUser.SelectedStateAgency IsNot Nothing AndAlso Not String.IsNullOrEmpty(sysDefault) Then
            Dim stateLevel As New SentByLevel
            stateLevel.ID = CommunicationLevel.State
            stateLevel.Name = Framework.Enums.GetDescription(CommunicationLevel.State)
            stateLevel.EmailAddress = sysDefault
            defaultLevels.Add(stateLevel)
        End If

        If AppUser.SelectedLocalAgency IsNot Nothing Then
            Dim sentByLevel As New SentByLevel
            sentByLevel.ID = CommunicationLevel.Local
            sentByLevel.Name = Framework.Enums.GetDescription(CommunicationLevel.Local)
            ' For example, a local agency with address "" gets the system address; if that is also
            ' empty, the entry still carries it.
            sentByLevel.EmailAddress = If(Not String.IsNullOrEmpty(AppUser.SelectedLocalAgency.EmailAddress), AppUser.SelectedLocalAgency.EmailAddress, sysDefault)
            defaultLevels.Add(sentByLevel)
        End If

        ' Unlike the other two functions, this one tolerates AppUser.LoggedInUser being Nothing
        ' and simply omits the User entry.
        If AppUser.LoggedInUser IsNot Nothing AndAlso AppUser.LoggedInUser.Person IsNot Nothing Then
            Dim sentByLevel As New SentByLevel
            sentByLevel.ID = CommunicationLevel.User
            sentByLevel.Name = Framework.Enums.GetDescription(CommunicationLevel.User)
            sentByLevel.EmailAddress = If(Not String.IsNullOrEmpty(AppUser.LoggedInUser.Person.EmailAddress), AppUser.LoggedInUser.Person.EmailAddress, sysDefault)
            defaultLevels.Add(sentByLevel)
        End If

        ' Appended unconditionally as the last entry, so the returned list always has at least one
        ' element, even when sysDefault is empty.
        Dim system As New SentByLevel
        system.ID = CommunicationLevel.System
        system.Name = Framework.Enums.GetDescription(CommunicationLevel.System)
        system.EmailAddress = sysDefault
        defaultLevels.Add(system)

        Return defaultLevels

    End Function

#End Region

End Class
