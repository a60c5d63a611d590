' Stand-in for AutoCAD 2006/2007, a host program that is not rebuilt here. It only lays, under HKCU,
' the keys that a release keeps for its current profile, as iAreaRegE reads them.
' Usage: AcadStub.exe <release key under Software\Autodesk\AutoCAD> <profile> <support path> [menu group]...
Public Module AcadProfile

    Sub Main(ByVal args() As String)
        LayProfile(args(0), args(1), args(2), args.Skip(3).ToArray())
    End Sub

    Public Sub LayProfile(ByVal release As String, ByVal profile As String, ByVal supportPath As String, ByVal ParamArray menuGroups() As String)
        Dim profilesKey As String = "Software\Autodesk\AutoCAD\" & release & "\Profiles"
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(profilesKey)
        key.SetValue("", profile)
        key.Close()
        key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(profilesKey & "\" & profile & "\General")
        key.SetValue("ACAD", supportPath)
        key.Close()
        key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(profilesKey & "\" & profile & "\Menus")
        For i As Integer = 0 To menuGroups.Length - 1
            key.SetValue("Group" & (i + 1), menuGroups(i))
        Next
        key.Close()
    End Sub
End Module
