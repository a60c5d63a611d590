' Runs Module1.Main as the program runs it, on profiles laid by the stand-in in stubs/.
Public Class Module1Tests
    Implements IDisposable

    Private Const AutoCad As String = "Software\Autodesk\AutoCAD\"
    ''' <summary>
    ''' The folder that Module1 is expected to put first in the support path and to use as the base
    ''' of the iArea menu group.
    ''' </summary>
    Private ReadOnly Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\i_Area2005"

    Private Shared Function Run() As String()
        Dim output As New IO.StringWriter()
        Console.SetOut(output)
        Module1.Main()
        ' Each printed line becomes one element, and empty lines are dropped, so a run that prints
        ' nothing gives an empty array.
        Return output.ToString().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Shared Function Value(ByVal key As String, ByVal name As String) As Object
        Return Registry.CurrentUser.OpenSubKey(AutoCad & key).GetValue(name)
    End Function

    <Fact>
    Public Sub SupportPathGetsTheFolderFirstOnlyOnce()
        AcadProfile.LayProfile("R16.0\ACAD-201:411", "P", "C:\a;C:\b")
        Run()
        ' The second run checks that the folder is not added again when it already leads the path.
        Run()
        Assert.Equal(Folder & ";C:\a;C:\b", Value("R16.0\ACAD-201:411\Profiles\P\General", "ACAD"))
    End Sub

    <Fact>
    Public Sub MenuGroupIsAddedUnlessAnIAreaGroupExists()
        AcadProfile.LayProfile("R16.0\ACAD-204:411", "P", "", "ACAD acad", "EXPRESS express")
        AcadProfile.LayProfile("R16.1\ACAD-301:411", "Q", "", "iArea old", "ACAD acad")
        Assert.Equal({"TRUE", "TRUE"}, Run())
        ' P already has Group1 and Group2, so the new group lands in Group3.
        Assert.Equal("iArea " & Folder & "\i_area", Value("R16.0\ACAD-204:411\Profiles\P\Menus", "Group3"))
        ' Q already holds a group starting with "iArea", so no group is added.
        Assert.Null(Value("R16.1\ACAD-301:411\Profiles\Q\Menus", "Group3"))
    End Sub

    <Fact>
    Public Sub ReleaseWithoutProfilesIsLeftToTheUser()
        ' A release key with no Profiles subkey gives the message line, yet the later release is
        ' still set.
        Registry.CurrentUser.CreateSubKey(AutoCad & "R16.0\ACAD-201:411").Close()
        AcadProfile.LayProfile("R16.1\ACAD-304:411", "P", "C:\a")
        Assert.Equal({"手動で設定してください。", "TRUE"}, Run())
        Assert.Equal(Folder & ";C:\a", Value("R16.1\ACAD-304:411\Profiles\P\General", "ACAD"))
    End Sub

    <Fact>
    Public Sub NoReleasePrintsNothing()
        Assert.Empty(Run())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing False stops a throw when the key is missing.
        Registry.CurrentUser.DeleteSubKeyTree(AutoCad & "R16.0", False)
        Registry.CurrentUser.DeleteSubKeyTree(AutoCad & "R16.1", False)
    End Sub
End Class
