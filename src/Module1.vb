''' <summary>
''' Adds a folder under the user's application data directory to the current profile of each AutoCAD
''' registry key that Main finds under HKEY_CURRENT_USER, and registers a menu group for it. Main
''' tries four fixed keys in turn. For each key that opens, it calls iAreaSet and prints a result.
''' iAreaSet reads the current profile name from the Profiles key, prepends the folder to that
''' profile's General\ACAD path, then adds a Group value under Menus. Because Main uses On Error
''' Resume Next, an exception inside iAreaSet ends that call early and appears only as a nonzero
''' Err.Number in Main.
''' </summary>
Module Module1

    Sub Main()
        On Error Resume Next
        Dim objReg As Microsoft.Win32.RegistryKey 'レジストリーキークラス
        Dim strKeyName As String
        Dim cuKey As Object
        ' cuKey is typed Object, so OpenSubKey here and in iAreaSet is late bound.
        cuKey = Microsoft.Win32.Registry.CurrentUser

        'AutoCAD 2006EN
        strKeyName = "Software\Autodesk\AutoCAD\R16.0\ACAD-201:411"
        objReg = cuKey.OpenSubKey(strKeyName)
        If objReg IsNot Nothing Then
            objReg.Close()
            ' Clearing the error first makes Err.Number reflect only this call, not a failure from
            ' an earlier key.
            Err.Clear()
            iAreaSet(cuKey, strKeyName)
            ' Prints TRUE on success; otherwise prints a message asking the user to set it up
            ' manually.
            If Err.Number <> 0 Then Console.WriteLine("手動で設定してください。") Else Console.WriteLine("TRUE")
        End If

        'AutoCAD 2006J
        strKeyName = "Software\Autodesk\AutoCAD\R16.0\ACAD-204:411"
        objReg = cuKey.OpenSubKey(strKeyName)
        If objReg IsNot Nothing Then
            objReg.Close()
            Err.Clear()
            iAreaSet(cuKey, strKeyName)
            If Err.Number <> 0 Then Console.WriteLine("手動で設定してください。") Else Console.WriteLine("TRUE")
        End If

        'AutoCAD 2007EN
        strKeyName = "Software\Autodesk\AutoCAD\R16.1\ACAD-301:411"
        objReg = cuKey.OpenSubKey(strKeyName)
        If objReg IsNot Nothing Then
            objReg.Close()
            Err.Clear()
            iAreaSet(cuKey, strKeyName)
            If Err.Number <> 0 Then Console.WriteLine("手動で設定してください。") Else Console.WriteLine("TRUE")
        End If

        'AutoCAD 2007J
        strKeyName = "Software\Autodesk\AutoCAD\R16.1\ACAD-304:411"
        objReg = cuKey.OpenSubKey(strKeyName)
        If objReg IsNot Nothing Then
            objReg.Close()
            Err.Clear()
            iAreaSet(cuKey, strKeyName)
            If Err.Number <> 0 Then Console.WriteLine("手動で設定してください。") Else Console.WriteLine("TRUE")
        End If
    End Sub

    Function iAreaSet(ByVal cUserRegKey, ByVal setupTargetStr)
        Dim appDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim iArea2005Path As String = appDataPath + "\i_Area2005"
        Dim menusKey As String

        'CurrentProfileKeyを取得
        Dim profilesRegKey As Microsoft.Win32.RegistryKey = cUserRegKey.OpenSubKey(setupTargetStr & "\Profiles")
        ' The Profiles key's default value holds the current profile name.
        Dim currentProfileKey As String = profilesRegKey.GetValue("")
        profilesRegKey.Close()

        '　AcadLocationレジストリーを開く（書き込むためTrueにする）
        Dim generalKey As String = setupTargetStr & "\Profiles\" & currentProfileKey & "\General"
        ' Opened writable because SetValue below would fail on a read-only key.
        Dim generalRegKey As Microsoft.Win32.RegistryKey = cUserRegKey.OpenSubKey(generalKey, True)
        Dim supportPath As String = generalRegKey.GetValue("ACAD") 'AcadLocation
        ' With * on both sides, Like is a substring test, so a second run finds the folder already
        ' listed and writes nothing.
        If supportPath Like "*" + iArea2005Path + "*" Then 'すでに i_area2005が追加されているなら終了
            generalRegKey.Close()
        Else
            ' Prepending puts the folder first in the semicolon-separated list.
            supportPath = iArea2005Path + ";" + supportPath ' 先頭に i_area2005を追加
            generalRegKey.SetValue("ACAD", supportPath) ' 書き込み
            generalRegKey.Close()
        End If

        menusKey = setupTargetStr & "\Profiles\" & currentProfileKey & "\Menus"
        Dim groupCount As Integer
        groupCount = 0
        Dim cKeyValueName As String
        Dim menuNamePrefix As Object
        Dim IAREAExist As Boolean

        'メニューフォルダのレジストリーを開く
        Dim menusRegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(menusKey, True) 'HKCU:現在のユーザー

        'レジストリーのメニューグループリストを確認
        For Each cKeyValueName In menusRegKey.GetValueNames
            If cKeyValueName Like "Group*" Then
                menuNamePrefix = Mid(menusRegKey.GetValue(cKeyValueName), 1, 5) 'メニューグループ名の前5文字
                ' Only the first five characters are compared; the value written below starts with
                ' "iArea ", so later runs detect it and skip adding a group.
                If menuNamePrefix = "iArea" Then IAREAExist = True 'iAreaのメニューが既にあれば
                groupCount = groupCount + 1
            End If
        Next cKeyValueName

        'groupCountが0個以上あり、/iAreaがあれば
        If IAREAExist Then
            menusRegKey.Close()
        Else
            ' Numbered after the count of Group values, e.g. Group1 to Group3 gives Group4.
            ' Numbers already in use are passed over, so Group1 and Group3 also give Group4.
            Do While menusRegKey.GetValue("Group" + CStr(groupCount + 1)) IsNot Nothing
                groupCount = groupCount + 1
            Loop
            ' The value is the group name "iArea", a space, then the menu file path without an
            ' extension.
            menusRegKey.SetValue("Group" + CStr(groupCount + 1), "iArea " + iArea2005Path + "\i_area")
            menusRegKey.Close()
        End If
    End Function
End Module
