' Looks up, authenticates and updates Active Directory user accounts through
' System.DirectoryServices. The LDAP path and domain are read once from application settings into
' shared fields that every method uses. AuthenticateUser finds an account by SAM account name and
' inspects its userAccountControl value. Only for two exact account states does it go on to check
' lockout, a pending password change and the password itself. GetDirectoyrObject turns a user ID
' into a DirectoryEntry that GetPasswordExpDate reads and Update modifies. GetProperty and
' SetProperty read and write the first value of an attribute, and EscapeLdapFilterValue protects
' user IDs placed into the filters built here.
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Runtime.InteropServices
Imports System.Configuration

Namespace ActiveDirectory

    Public Class ActiveDirectoryServices

    #Region " Constants "
        ''' <summary>
        ''' A missing setting becomes an empty string instead of Nothing, so the DirectoryEntry and
        ''' PrincipalContext constructors always receive a string.
        ''' </summary>
        Friend Shared ReadOnly LdapPath As String = _
                    If(ConfigurationManager.AppSettings("LdapAuthenticationPath"), String.Empty)
        Friend Shared ReadOnly LdapDomain As String =
                    If(ConfigurationManager.AppSettings("LdapDomain"), String.Empty)
    #End Region

    #Region " Enumerations "
        ''' <summary>
        ''' Values mirror userAccountControl bits: 514 is 512 plus the disable bit 2, and 66048 is
        ''' 512 plus the never-expires bit 65536. The values -1 and 9999999 are result codes that
        ''' AuthenticateUser returns, not directory flags.
        ''' </summary>
        Public Enum ADAccountOptions
            UF_INVALID_USERNAME_OR_PASSWORD = -1
            UF_SCRIPT = 1
            UF_ACCOUNTDISABLE = 2
            UF_HOMEDIR_REQUIRED = 8
            UF_ACCOUNT_LOCKOUT = 16
            UF_PASSWD_NOTREQD = 32
            UF_PASSWD_CANT_CHANGE = 64
            UF_ENCRYPTED_TEXT_PWD_ALLOWED = 128
            UF_TEMP_DUPLICATE_ACCOUNT = 256
            UF_NORMAL_ACCOUNT = 512
            UF_DISABLED_ACCOUNT = 514
            UF_NORMAL_ACCOUNT_PASSWORD_DOES_NOT_EXPIRE = 66048
            UF_INTERDOMAIN_TRUST_ACCOUNT = 2048
            UF_WORKSTATION_TRUST_ACCOUNT = 4096
            UF_SERVER_TRUST_ACCOUNT = 8192
            UF_DONT_EXPIRE_PASSWORD = 65536
            UF_MNS_LOGON_ACCOUNT = 131072
            UF_SMARTCARD_REQUIRED = 262144
            UF_TRUSTED_FOR_DELEGATION = 524288
            UF_NOT_DELEGATED = 1048576
            UF_USE_DES_KEY_ONLY = 2097152
            UF_DONT_REQ_PREAUTH = 4194304
            UF_PASSWORD_EXPIRED = 8388608
            UF_TRUSTED_TO_AUTH_FOR_DELEGATION = 16777216
            UF_PARTIAL_SECRETS_ACCOUNT = 67108864
            UF_PASSWORD_CHANGE_REQUIRED_ON_NEXT_LOGON = 9999999
        End Enum

        Public Enum LoginResult
            LOGIN_OK = 0
            LOGIN_USER_DOESNT_EXIST
            LOGIN_USER_ACCOUNT_INACTIVE
        End Enum

    #End Region

    #Region " Authentication "
        ''' <summary>
        ''' Authenticate the user against the local AD
        ''' </summary>
        ''' <param name="username">The str usr id</param>
        ''' <param name="pwd">The str usr password</param>
        ''' <returns>ADAccountOptions</returns>
        Public Shared Function AuthenticateUser(username As String,
                                                pwd As String) As ADAccountOptions

            ' Check if the user exist
            Using oDE As New DirectoryEntry(LdapPath)

            ' Set up account search
            Using srch As DirectorySearcher = New DirectorySearcher(oDE)

            ' Escaping keeps characters such as * or ( in the user name from widening or breaking
            ' the filter; for example "a*b" is searched as "a\2ab".
            srch.Filter = "(SAMAccountName=" + EscapeLdapFilterValue(username) + ")"
            ' Find the account
            Dim res As SearchResult = srch.FindOne

            ' Check for null result (User doesn't exist)
            If res Is Nothing Then Return ADAccountOptions.UF_INVALID_USERNAME_OR_PASSWORD

            ' Check user account access [enabled / disabled]
            Dim UserAccountControls As String = GetProperty(res, "userAccountControl")
            ' An account without a userAccountControl value is reported the same way as one that
            ' isn't found.
            If String.IsNullOrEmpty(UserAccountControls) Then _
                Return ADAccountOptions.UF_INVALID_USERNAME_OR_PASSWORD

            ' Throws FormatException if the attribute isn't an integer string.
            Dim iFlags As Integer = Int32.Parse(UserAccountControls)

            ' Check the user account access
            Select Case iFlags
                'Allow login if account is enabled
                Case ADAccountOptions.UF_NORMAL_ACCOUNT, ADAccountOptions.UF_NORMAL_ACCOUNT_PASSWORD_DOES_NOT_EXPIRE
                    ' Only the exact values 512 and 66048 reach this block. A combined value such
                    ' as 514, or either value with any extra bit set, skips the lockout,
                    ' password-change and credential checks and falls through to the final return.
                    Using ctx As New PrincipalContext(ContextType.Domain, LdapDomain)
                        'Check if the user account is locked or unlocked
                        Dim adUserCurrentStatus = UserPrincipal.FindByIdentity(ctx, username).IsAccountLockedOut()
                        'If locked
                        If adUserCurrentStatus Then
                            ' Lockout is reported before the password is checked, so a locked
                            ' account gets UF_ACCOUNT_LOCKOUT even when the password is wrong.
                            Return ADAccountOptions.UF_ACCOUNT_LOCKOUT
                        End If
                        ' Check if the password needs to be changed
                        Dim lastPwdSet As String = GetProperty(res, "pwdlastset")
                        ' A missing or zero pwdlastset means a change is required, unless the
                        ' flags are 66048. For example, flags 512 with pwdlastset "0" return the
                        ' change-required code, while 66048 with "0" goes on to credential
                        ' validation.
                        If (String.IsNullOrEmpty(lastPwdSet) OrElse
                            Not String.IsNullOrEmpty(lastPwdSet) AndAlso
                             CLng(lastPwdSet) = CLng(0)) AndAlso
                            Not iFlags = ADAccountOptions.UF_NORMAL_ACCOUNT_PASSWORD_DOES_NOT_EXPIRE Then
                            Return ADAccountOptions.UF_PASSWORD_CHANGE_REQUIRED_ON_NEXT_LOGON
                        End If
                        ' Validate the user's credential
                        If Not ctx.ValidateCredentials(username, pwd) Then _
                            Return ADAccountOptions.UF_INVALID_USERNAME_OR_PASSWORD
                    End Using

            End Select

            ' When every check passes this returns 512 or 66048, which callers read as success.
            ' Any other value is the raw flag set cast to the enum; for example 514 comes back as
            ' UF_DISABLED_ACCOUNT.
            Return CType(iFlags, ADAccountOptions)
            End Using
            End Using

        End Function
    #End Region

    #Region " Search "
        ''' <summary>
        ''' SearchActiveDirectory method will accept a filter, userName and password and return the result
        ''' </summary>
        ''' <param name="filter">The filter to be passed to active directory</param>
        ''' <param name="userName">The user name to be used for querying the active directory</param>
        ''' <param name="password">The password to be used for querying the active directory</param>
        ''' <returns>The search results in an XElement format</returns>
        Public Shared Function SearchActiveDirectory(filter As String, _
                                                     userName As String, _
                                                     password As String) As String
            Try
                Dim oDE As DirectoryEntry
                If Not String.IsNullOrEmpty(userName) Then
                    ' With a user name the bind uses those credentials; an empty or missing name
                    ' binds under the current security context.
                    oDE = New DirectoryEntry(LdapPath, userName, password)
                Else
                    oDE = New DirectoryEntry(LdapPath)
                End If
                Using oDE
                ' The filter is used as given, so escaping any values inside it is the caller's
                ' job.
                Using search As DirectorySearcher = New DirectorySearcher(oDE, filter)
                Using resultCollection As SearchResultCollection = search.FindAll
                Dim xmlData = New XElement("Entries")
                ' No matches returns String.Empty rather than an empty Entries element, so callers
                ' must test for an empty string before parsing XML.
                If resultCollection IsNot Nothing AndAlso resultCollection.Count > 0 Then
                    For Each result As SearchResult In resultCollection
                        Dim xmlEntry = New XElement("Entry")
                        Dim propertyEnumerator As IDictionaryEnumerator = result.Properties.GetEnumerator()
                        While propertyEnumerator.MoveNext()
                            Dim prop As DictionaryEntry = CType(propertyEnumerator.Current, DictionaryEntry)
                            Dim resultPropertyValueCollection As ResultPropertyValueCollection = CType(prop.Value, ResultPropertyValueCollection)
                            If resultPropertyValueCollection IsNot Nothing And resultPropertyValueCollection.Count > 0 Then
                                ' Each directory attribute becomes an XML attribute holding only
                                ' its first value, with both name and value passed through
                                ' RemoveInvalidHexCharacters. Multi-valued attributes lose their
                                ' other values.
                                xmlEntry.SetAttributeValue(prop.Key.ToString().RemoveInvalidHexCharacters(),
                                    resultPropertyValueCollection(0).ToString.RemoveInvalidHexCharacters())
                                ' The first value of objectguid is a byte array whose ToString
                                ' gives only the type name, so a Guid built from those bytes is
                                ' also written as the GUID attribute.
                                If prop.Key.ToString() = "objectguid" Then
                                    Dim objectGuid As Guid = New Guid(CType(resultPropertyValueCollection(0), Byte()))
                                    xmlEntry.SetAttributeValue("GUID", objectGuid)
                                End If
                            End If
                        End While
                        xmlData.Add(xmlEntry)
                    Next
                Else
                    Return String.Empty
                End If
                Return xmlData.ToString.RemoveInvalidHexCharacters()
                End Using
                End Using
                End Using
            Catch ex As Exception
                Throw ex
            End Try
        End Function
    #End Region

    #Region " Password and Lockout "

        ''' <summary>
        ''' Checks when user's password will expire.
        ''' </summary>
        ''' <param name="userId">The user id</param>
        ''' <param name="userName">The user name used to connect to AD.</param>
        ''' <param name="password">The password used to connect to AD.</param>
        ''' <returns>DateTime. DateTime.MaxValue if the password does not have date.</returns>
        ''' <remarks></remarks>
        Public Shared Function GetPasswordExpDate(userId As String, userName As String, password As String) As DateTime
            Try
                Using oDE As DirectoryEntry = GetDirectoyrObject(userId)
                ' Taking .Days drops any fractional day of the maximum password age.
                Dim PasswordExpirationDays As Integer = GetMaxPasswordAge(userName, password).Days
                Dim ControlFlags As Integer = Convert.ToInt32(oDE.Properties("UserAccountControl").Value)

                ' If user's password never expires, return DateTime.MaxValue
                If (ControlFlags And 65536) > 0 Then
                    Return DateTime.MaxValue
                Else
                    Dim PasswordUser As Interop.ActiveDs.IADsUser = CType(oDE.NativeObject, Interop.ActiveDs.IADsUser)
                    ' This will return the last time the password was changed
                    ' set the year to 9999, we know if it has not been changed 
                    ' by checking for 9999 as the year.
                    Dim PasswordChangedForUser As New DateTime(9999, 1, 1)

                    Try
                        ' If reading PasswordLastChanged through the ADSI interface throws, the
                        ' exception is swallowed and the year-9999 sentinel stays, which leads to
                        ' DateTime.MaxValue.
                        PasswordChangedForUser = PasswordUser.PasswordLastChanged
                    Catch ex As Exception

                    End Try
                    If PasswordChangedForUser.Year <> 9999 Then
                        ' For example, a password changed 10 days ago with a 42-day maximum age
                        ' expires 32 days from now.
                        Return PasswordChangedForUser.AddDays(PasswordExpirationDays)
                    Else
                        Return DateTime.MaxValue
                    End If
                End If
                End Using
            Catch oex As Exception
                Throw oex
            End Try
        End Function

        ''' <summary>
        ''' Reads maxPwdAge from the first object that the (objectClass=*) search returns under
        ''' LdapPath, binding with the given credentials.
        ''' </summary>
        Friend Shared Function GetMaxPasswordAge(userName As String, password As String) As TimeSpan
            Dim maxPasswordAge As TimeSpan
            Using oDE As New DirectoryEntry(LdapPath, userName, password)
            Using search As DirectorySearcher = New DirectorySearcher(oDE, "(objectClass=*)")
            Dim result As SearchResult = search.FindOne

            Try
                ' The directory stores maxPwdAge as negative ticks, so Duration makes the value
                ' positive; for example -36288000000000 ticks gives 42 days. When the attribute is
                ' absent, the uninitialised TimeSpan.Zero is returned.
                If result.Properties.Contains("maxPwdAge") Then
                    maxPasswordAge = TimeSpan.FromTicks(CType(result.Properties("maxPwdAge")(0), System.Int64))
                    Return maxPasswordAge.Duration
                End If
            Catch ex As Exception
                ' Any exception, including a search that finds nothing and leaves result as
                ' Nothing, falls back to 20000 days.
                maxPasswordAge = TimeSpan.FromDays(20000)
            End Try
            Return maxPasswordAge.Duration
            End Using
            End Using
        End Function

        ''' <summary>
        ''' Checks if the account is disabled
        ''' </summary>
        ''' <param name="userAccountControl">The Account Control Flags</param>
        ''' <returns>True if the account is active, False if not.</returns>
        ''' <remarks></remarks>
        Friend Shared Function IsAccountActive(userAccountControl As Integer) As Boolean
            Dim ADS_UF_ACCOUNTDISABLE As Integer = ADAccountOptions.UF_ACCOUNTDISABLE
            ' Tests only the disable bit 2: 514 And 2 gives 2, so the result is False, while 512
            ' And 2 gives 0, so the result is True.
            If (userAccountControl And ADS_UF_ACCOUNTDISABLE) > 0 Then
                Return False
            Else
                Return True
            End If
        End Function
    #End Region

    #Region " Get/Set Values "
        ''' <summary>
        ''' Returns only the first value as a string, or String.Empty when the attribute is absent;
        ''' AuthenticateUser relies on that empty string to detect missing attributes.
        ''' </summary>
        Friend Shared Function GetProperty(oDE As DirectoryEntry, _
                                           PropertyName As String) As String
            If oDE.Properties.Contains(PropertyName) Then
                Return oDE.Properties(PropertyName)(0).ToString.RemoveInvalidHexCharacters()
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Reads only the properties that came back with the search result, not the live entry.
        ''' </summary>
        Friend Shared Function GetProperty(oDE As SearchResult, _
                                           PropertyName As String) As String
            If oDE.Properties.Contains(PropertyName) Then
                Return oDE.Properties(PropertyName)(0).ToString.RemoveInvalidHexCharacters()
            Else
                Return String.Empty
            End If
        End Function

        Friend Shared Sub SetProperty(oDE As DirectoryEntry, _
                                      PropertyName As String, _
                                      PropertyValue As String)
            ' In VB, Nothing compares equal to String.Empty, so both leave the attribute
            ' untouched; this method can never clear an attribute.
            If Not PropertyValue = String.Empty Then
                If oDE.Properties.Contains(PropertyName) Then
                    ' Overwrites only the first value, so other values of a multi-valued attribute
                    ' stay. The change stays pending on the entry until CommitChanges.
                    oDE.Properties(PropertyName)(0) = PropertyValue.RemoveInvalidHexCharacters()
                Else
                    oDE.Properties(PropertyName).Add(PropertyValue.RemoveInvalidHexCharacters())
                End If

            End If
        End Sub
    #End Region

    #Region " Update "
        Public Shared Sub Update(UserID As String, FirstName As String, LastName As String, _
                                    MiddleInitial As String, Email As String, Division As String, _
                                    Department As String, Manager As String)

            Try
                Using oDE As DirectoryEntry = GetDirectoyrObject(UserID)

                ' Each empty argument leaves its attribute as it is, and nothing reaches the
                ' directory until CommitChanges writes all staged values in one call.
                SetProperty(oDE, "givenName", FirstName.RemoveInvalidHexCharacters)
                SetProperty(oDE, "initials", MiddleInitial.RemoveInvalidHexCharacters)
                SetProperty(oDE, "sn", LastName.RemoveInvalidHexCharacters)
                SetProperty(oDE, "mail", Email.RemoveInvalidHexCharacters)
                SetProperty(oDE, "manager", Manager.RemoveInvalidHexCharacters)
                SetProperty(oDE, "department", Department.RemoveInvalidHexCharacters)
                SetProperty(oDE, "division", Division.RemoveInvalidHexCharacters)

                ' Save the information to Active Directory.
                oDE.CommitChanges()
                End Using
            Catch oex As Exception
                Throw oex
            End Try
        End Sub

        ''' <summary>
        ''' Searches the whole subtree under LdapPath for a user object with the given SAM account
        ''' name. It returns a new DirectoryEntry bound to the match's path, or Nothing when there
        ''' is no match.
        ''' </summary>
        Private Shared Function GetDirectoyrObject(UserID As String) As DirectoryEntry
            Dim FilterAttribute As String
            ' Build a filter that matches the user account
            FilterAttribute = "(&(objectClass=user)(samaccountname=" & EscapeLdapFilterValue(UserID) & "))"

            ' Create a DirectoryEntry to Active Directory.
            Using oDE As New DirectoryEntry(LdapPath)

            ' Create a search object
            Using Search As New DirectorySearcher(oDE, FilterAttribute)

            ' Set the search root.
            Search.SearchRoot = oDE

            ' Search the whole subtree.
            Search.SearchScope = SearchScope.Subtree

            Dim oSRC As SearchResult = Search.FindOne

            If Not oSRC Is Nothing Then
                ' The root entry and the searcher are disposed when the Using blocks exit, so a
                ' separate entry is built from the result path. The caller owns that entry and
                ' must dispose it, as GetPasswordExpDate and Update do with Using.
                Dim oResultDE As DirectoryEntry = _
                    New DirectoryEntry(oSRC.Path)
                Return oResultDE
            End If

            End Using
            End Using
            Return Nothing
        End Function

        Private Shared Function EscapeLdapFilterValue(value As String) As String
            If String.IsNullOrEmpty(value) Then Return value
            ' The backslash is replaced first so that the backslashes added by later replacements
            ' aren't escaped again; for example "(x)" becomes "\28x\29".
            Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
        End Function
    #End Region

    End Class

End Namespace
