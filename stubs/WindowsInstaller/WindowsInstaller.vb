' Stands in for the interop assembly of the Windows Installer automation type library (msi.dll):
' the dispatch interfaces, members and enum that 017's UpgradeAgent calls, bound by name through
' IDispatch to the real objects on Windows.
Imports System.Runtime.InteropServices

Public Enum MsiOpenDatabaseMode
    msiOpenDatabaseModeReadOnly = 0
    msiOpenDatabaseModeTransact = 1
    msiOpenDatabaseModeDirect = 2
    msiOpenDatabaseModeCreate = 3
    msiOpenDatabaseModeCreateDirect = 4
    msiOpenDatabaseModePatchFile = 32
End Enum

<ComImport, Guid("000C1090-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface Installer
    Function OpenDatabase(DatabasePath As String, OpenMode As Object) As Database
End Interface

<ComImport, Guid("000C109D-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface Database
    Function OpenView(Sql As String) As View
End Interface

<ComImport, Guid("000C109C-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface View
    Sub Execute(Optional Params As Record = Nothing)
    Function Fetch() As Record
    Sub Close()
End Interface

<ComImport, Guid("000C1093-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
Public Interface Record
    ReadOnly Property StringData(Field As Integer) As String
End Interface
