' Stand-in for the ASCOM platform's Helper.Profile, which no registry serves here. It keeps the
' Chooser's list of drivers in the registry key Software\ASCOM\<DeviceTypeV> Drivers\<id>,
' whose default value is the description (Mono keeps this registry in ~/.mono/registry).
Namespace ASCOM.Helper

    Public Class Profile

        Public Property DeviceTypeV() As String

        Public Sub Register(ByVal DriverID As String, ByVal DescriptiveName As String)
            Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(DriverKey(DriverID))
                Key.SetValue("", DescriptiveName)
            End Using
        End Sub

        Public Sub Unregister(ByVal DriverID As String)
            Registry.CurrentUser.DeleteSubKeyTree(DriverKey(DriverID), False)
        End Sub

        Private Function DriverKey(ByVal DriverID As String) As String
            Return "Software\ASCOM\" & DeviceTypeV & " Drivers\" & DriverID
        End Function

    End Class

End Namespace
