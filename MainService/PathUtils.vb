Module PathUtils

#Region "User path-file convert"
    ''' <summary>
    '''     Resolve ".." and remove empty parts, keep a leading "/"
    '''     /user1/../user2/ = /user2
    '''     return "*" if the path goes up past its start
    ''' </summary>
    ''' <param name="Path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function NormalizePath(Path As String) As String
        ' Backslashes are treated as separators. The "/" check below also sees a leading "\"
        ' as absolute.
        Path = Replace(Path, "\", "/")
        Dim parts As String() = Nothing
        Dim part As String
        Dim normalizedParts As List(Of String)

        parts = Path.Split("/"c)
        normalizedParts = New List(Of String)()
        Dim i = 0
        While i < parts.Length
            part = parts(i)
            ' Empty parts from "//" or a trailing "/" are skipped. "." is kept as an ordinary
            ' part.
            If "" <> part Then
                If ".." <> part Then
                    normalizedParts.Add(part)
                ElseIf normalizedParts.Count = 0 Then
                    '--- can not navigate up
                    Return "*"
                Else
                    normalizedParts.RemoveAt(normalizedParts.Count - 1)
                End If
            End If
            i += 1
        End While

        ' For example, "/a/b/../c/" gives "/a/c" and "a/../.." gives "*". An input of "/"
        ' gives "", because the last character is cut off below.
        Dim result As String
        '--- Absolute path
        If Left(Path, 1) = "/" Then
            result = "/"
        Else
            result = ""
        End If
        For Each Item In normalizedParts
            result &= Item & "/"
        Next
        If result.Length = 0 Then Return result
        Return Left(result, result.Length - 1)
    End Function

    ''' <summary>
    '''     Split off leading options that start with "-" and resolve the path under UserRoot
    '''     a path without "/" and ".." is returned as it is
    '''     if the result is not under UserRoot then return All Star "*"
    ''' </summary>
    Friend Function ResolveUserPath(ClientPath As String, UserRoot As String, subFolderOfUserRoot As String) As String
        Dim PathResultTail As String = ""
        Dim Path As String

        ' With input "-l -a x", the tail is "-l -a " and the path is "x". If nothing follows
        ' the options, the whole input is returned unchanged.
        ClientPath = Trim(ClientPath)
        '--- Options before the path. Eg: -la /folder1
        If ClientPath.StartsWith("-") Then
            Dim iIndex As Integer = 0
            While True
                iIndex = ClientPath.IndexOf(" ", iIndex)
                If iIndex = -1 Then Return ClientPath
                If ClientPath.Length <= iIndex + 1 Then Return ClientPath
                If ClientPath.Substring(iIndex + 1, 1) <> "-" Then Exit While
                iIndex += 1
            End While
            PathResultTail = ClientPath.Substring(0, iIndex + 1)
            ClientPath = ClientPath.Substring(iIndex + 1)
        End If

        ClientPath = Replace(ClientPath, "\", "/")
        ' Each Replace keeps the length only when the text holds no "/" and no "..". Such
        ' plain names are returned without any root check.
        If Replace(ClientPath, "/", "//").Length = ClientPath.Length AndAlso
            Replace(ClientPath, "..", "...").Length = ClientPath.Length Then
            Return ClientPath
        End If

        Dim FirstChar As String = Left(ClientPath, 1)
        If ClientPath = "/" Then Return PathResultTail & UserRoot
        If FirstChar = "/" Then
            Path = NormalizePath(UserRoot & ClientPath)
        Else
            Path = NormalizePath(subFolderOfUserRoot & "/" & ClientPath)
        End If
        ' A "*" from NormalizePath also fails this prefix test and stays "*". The prefix must end
        ' at a "/", so "/home2" is not under "/home".
        If Left(Path, UserRoot.Length) <> UserRoot OrElse (Right(UserRoot, 1) <> "/" AndAlso Mid(Path & "/", UserRoot.Length + 1, 1) <> "/") Then Path = "*"
        Return PathResultTail & Path
    End Function

    ''' <summary>
    '''     Make string start with "/" and not end with "/"
    '''     if dont start with "/" then auto add
    '''     if end with "/" then remove last "/"
    '''     example folder1/folder2/folder3/ = /folder1/folder2/folder3
    ''' </summary>
    ''' <param name="PathView"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function TrimSlashes(PathView As String) As String
        '--- Thêm "/" vào đầu chuỗi
        If Left(PathView, 1) <> "/" And Left(PathView, 1) <> "\" Then
            ' An empty string becomes "/". A leading "\" is accepted and left as it is.
            PathView = "/" & PathView
        End If

        '--- xóa slash cuối chuỗi
        If Len(PathView) <> 1 Then
            ' Only one trailing separator is removed, so "a//" becomes "/a/".
            If Right(PathView, 1) = "/" Or Right(PathView, 1) = "\" Then
                PathView = Mid(PathView, 1, PathView.Length - 1)
            End If
        End If
        Return PathView
    End Function

    ''' <summary>
    '''     Remove @RootLength char in string and start the rest with "/". Eg: /folder1/folder2 -> /folder2 @RootLength = 8
    '''     if RootLength bigger than length then return All Star "*"
    ''' </summary>
    Friend Function GetPathSuffix(FullPath As String, RootLength As Integer) As String
        If FullPath.Length < RootLength Then
            Return "*"
        Else
            ' With "/folder1/folder2" and 8, Mid gives "/folder2", and the doubled slash is
            ' collapsed. When RootLength equals the length, the result is "/".
            Dim Suffix = "/" & Mid(FullPath, RootLength + 1)
            Return Replace(Suffix, "//", "/")
        End If
    End Function

#End Region

End Module
