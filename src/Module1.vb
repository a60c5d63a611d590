Module Module1

    Sub Main()
        ' Any exception thrown inside iAreaSet lands here, sets Err and resumes at the next line,
        ' so it is reported as manual setup.
        On Error Resume Next
        Dim objReg As Microsoft.Win32.RegistryKey 'レジストリーキークラス
        Dim strKeyName As String
        Dim cuKey As Object
        cuKey = Microsoft.Win32.Registry.CurrentUser

        'AutoCAD 2006EN
        strKeyName = "Software\Autodesk\AutoCAD\R16.0\ACAD-201:411"
        objReg = cuKey.OpenSubKey(strKeyName)
        If objReg IsNot Nothing Then
            objReg.Close()
            ' Clears the error left by an earlier release, so each release's result reflects only
            ' its own setup.
            Err.Clear()
            iAreaSet(cuKey, strKeyName)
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
        Dim iAreaAppDataCommonPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        Dim iAreaAppDataCommonPath2005 As String = iAreaAppDataCommonPath + "\i_Area2005"
        Dim cKEY As String

        'CurrentProfileKeyを取得
        Dim regPath As Microsoft.Win32.RegistryKey = cUserRegKey.OpenSubKey(setupTargetStr & "\Profiles")
        ' The unnamed default value of Profiles holds the current profile's name.
        Dim currentProfileKey As String = regPath.GetValue("")
        regPath.Close()

        '　AcadLocationレジストリーを開く（書き込むためTrueにする）
        Dim Conf2Key As String = setupTargetStr & "\Profiles\" & currentProfileKey & "\General"
        Dim Conf2RegKey As Microsoft.Win32.RegistryKey = cUserRegKey.OpenSubKey(Conf2Key, True)
        Dim activeActiveAcDataKey As String = Conf2RegKey.GetValue("ACAD") 'AcadLocation
        ' Skips the write when the folder is already listed, so rerunning never adds it twice.
        If activeActiveAcDataKey Like "*" + iAreaAppDataCommonPath2005 + "*" Then 'すでに i_area2005が追加されているなら終了
            Conf2RegKey.Close()
        Else
            ' Prepends the folder so it is searched first, e.g. "C:\a;C:\b" becomes
            ' "<AppData>\i_Area2005;C:\a;C:\b".
            activeActiveAcDataKey = iAreaAppDataCommonPath2005 + ";" + activeActiveAcDataKey ' 先頭に i_area2005を追加
            Conf2RegKey.SetValue("ACAD", activeActiveAcDataKey) ' 書き込み
            Conf2RegKey.Close()
        End If

        cKEY = setupTargetStr & "\Profiles\" & currentProfileKey & "\Menus"
        Dim cUserCount As Integer
        cUserCount = 0
        Dim cKeyValueName As String
        Dim MenuNameLatter As Object
        Dim IAREAExist As Boolean

        'メニューフォルダのレジストリーを開く
        Dim cRegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cKEY, True) 'HKCU:現在のユーザー

        'レジストリーのメニューグループリストを確認
        For Each cKeyValueName In cRegKey.GetValueNames
            If cKeyValueName Like "Group*" Then
                MenuNameLatter = Mid(cRegKey.GetValue(cKeyValueName), 1, 5) 'メニューグループ名の前5文字
                ' Any group whose name starts with "iArea" counts as already registered.
                If MenuNameLatter = "iArea" Then IAREAExist = True 'iAreaのメニューが既にあれば
                cUserCount = cUserCount + 1
            End If
        Next cKeyValueName

        'cUsersが0個以上あり、/iAreaがあれば
        If IAREAExist Then
            cRegKey.Close()
        Else
            ' Numbered after the count of Group values, e.g. Group1 to Group3 gives Group4.
            ' Numbers already in use are passed over, so Group1 and Group3 also give Group4.
            Do While cRegKey.GetValue("Group" + CStr(cUserCount + 1)) IsNot Nothing
                cUserCount = cUserCount + 1
            Loop
            cRegKey.SetValue("Group" + CStr(cUserCount + 1), "iArea " + iAreaAppDataCommonPath2005 + "\i_area")
            cRegKey.Close()
        End If
    End Function
End Module
