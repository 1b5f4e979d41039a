Imports System.Runtime.InteropServices

Namespace Interop.ActiveDs
    ''' <summary>
    ''' The part of the ADSI IADsUser dispatch interface (activeds.dll) read by
    ''' ActiveDirectoryServices, declared here in place of the type library's interop assembly.
    ''' </summary>
    <ComImport(), Guid("3E37E320-17E2-11CF-ABC4-02608C9E7553"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface IADsUser
        <DispId(59)>
        ReadOnly Property PasswordLastChanged As Date
    End Interface
End Namespace
