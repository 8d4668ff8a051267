''' <summary>
''' Parses "|"-separated lists of file masks and folder masks into two 1-based arrays of rules, then
''' answers whether a file name or folder path is selected. Initialize must run first: it resets all
''' state, validates and normalizes each entry, and collects rejected or duplicate entries into
''' display strings. A leading "-" marks a rule as an exclusion. The Test… and MaskIncludesSubfolder
''' methods compare a lowercased name against every rule with Like, and the last matching rule
''' decides, so list order matters. AddFolder, RemoveFolder and RemoveChildFolders edit the folder
''' rules afterwards and shift the array to keep it contiguous.
''' </summary>
Public Class SPIRuleMasks
    Private Const ModuleName As String = "SPIRuleMasks"
    Public ProcessSubDirs As Boolean
    ''' <summary>
    ''' Growth steps for the rule arrays; each ReDim Preserve adds room for this many more entries
    ''' beyond the current count.
    ''' </summary>
    Private Const MaskChunks As Short = 10
    Private Const DirChunks As Short = 5

    Private Structure TFileMask
        Dim mask As String
        Dim MaskLowercase As String
        Dim Exclude As Boolean
    End Structure

    ''' <summary>
    ''' Used from index 1 to NumMasks; index 0 is never filled. Slots above NumMasks may still hold
    ''' data from rejected entries.
    ''' </summary>
    Private pFileMasks() As TFileMask

    Private NumMasks As Integer

    Private Structure TDirMask
        Dim SubDirMask As String
        Dim DirPath As String
        Dim Exclude As Boolean
    End Structure

    Private pDirMasks() As TDirMask

    Private NumDirMasks As Integer

    ''' <summary>
    ''' Rejected or duplicate file masks joined with " | ", in the order they were met; NumBadMasks
    ''' counts them.
    ''' </summary>
    Private pBadFileMasks As String

    Private NumBadMasks As Integer

    Private pBadDirMasks As String

    Private NumBadDirMasks As Integer

    ''' <summary>
    ''' True when the first kept file mask is "*.*", "*" or "*.", or when FolderForce was passed;
    ''' TestDirMasks then decides folders by the folder rules directly instead of only tracking
    ''' parents.
    ''' </summary>
    Private ApplyToDir As Boolean

    Sub Initialize(ByVal DirList As String, ByVal MaskList As String, Optional ByVal DoSubs As Boolean = False, Optional ByVal Expand As Boolean = False, Optional ByVal AllowEmptyList As Boolean = False, Optional ByVal FolderForce As Boolean = False)

        Dim OldRoutine As Integer
        Dim i As Integer
        ' Any of these characters in a file mask rejects it, so a file mask can never contain a
        ' path part.
        Dim IllegalFileMaskChars() As Char = {"\", "/", ":", Chr(34), "<", ">", "|", Chr(10), Chr(34)}
        Dim IllegalDirMaskChars() As Char = {":", Chr(34), "<", ">", "|", Chr(10), Chr(34)}
        Dim ValDirs As String

        Try

            OldRoutine = cSPI.SPI_RoutinePush("SPIRuleMasks.Initialize", -2)
            ProcessSubDirs = DoSubs

            ' Expansion is only attempted when a "%" is present, so lists without variables reach
            ' the parsers unchanged.
            If Expand Then
                If InStr(MaskList, "%") > 0 Then MaskList = Environment.ExpandEnvironmentVariables(MaskList)
                If InStr(DirList, "%") > 0 Then DirList = Environment.ExpandEnvironmentVariables(DirList)
            End If

            ' Re-dimensioning here discards any rules from an earlier Initialize call, so calling
            ' it again fully replaces the rule set.
            ReDim pFileMasks(MaskChunks)
            ReDim pDirMasks(DirChunks)

            NumMasks = 0
            NumDirMasks = 0
            NumBadDirMasks = 0
            NumBadMasks = 0
            pBadDirMasks = ""
            pBadFileMasks = ""

            ' Each pass takes one entry off the front of MaskList, so the loop ends once the list
            ' has been consumed.
            Do While Len(MaskList)

                NumMasks = NumMasks + 1
                If NumMasks > UBound(pFileMasks) Then
                    ReDim Preserve pFileMasks(NumMasks + MaskChunks)
                End If

                pFileMasks(NumMasks).mask = Trim(cSPI.SPI_ParseDelimitedString(MaskList, "|"))
                pFileMasks(NumMasks).Exclude = False ' the slot of a rejected mask is used again
                If Left(pFileMasks(NumMasks).mask, 1) = "-" Then
                    pFileMasks(NumMasks).Exclude = True
                    pFileMasks(NumMasks).mask = Trim(Mid(pFileMasks(NumMasks).mask, 2))
                End If
                If pFileMasks(NumMasks).mask.IndexOfAny(IllegalFileMaskChars) >= 0 Then
                    NumBadMasks = NumBadMasks + 1
                    If NumBadMasks = 1 Then
                        pBadFileMasks = pFileMasks(NumMasks).mask
                    Else
                        pBadFileMasks = pBadFileMasks & " | " & pFileMasks(NumMasks).mask
                    End If

                    ' Decrementing the count makes the next entry overwrite this slot, which is
                    ' how a rejected mask is dropped.
                    NumMasks = NumMasks - 1
                Else
                    ' A mask that does not end in "*" and has no dot gets a trailing "."; for
                    ' example "readme" becomes "readme.". TestFileMasks adds the same dot to
                    ' dotless file names, so "readme" then matches it.
                    If Right(pFileMasks(NumMasks).mask, 1) <> "*" Then
                        If InStr(pFileMasks(NumMasks).mask, ".") = 0 Then
                            pFileMasks(NumMasks).mask = pFileMasks(NumMasks).mask & "."
                        End If
                    End If
                    pFileMasks(NumMasks).MaskLowercase = cSPI.SPI_RemoveLikeCharacters(LCase(pFileMasks(NumMasks).mask))
                    ' Duplicates are found by comparing the normalized lowercase forms, so "*.TXT"
                    ' after "*.txt" is rejected; an exclusion and an inclusion with the same text
                    ' also count as duplicates.
                    For i = 1 To NumMasks - 1
                        If pFileMasks(i).MaskLowercase = pFileMasks(NumMasks).MaskLowercase Then
                            NumBadMasks = NumBadMasks + 1
                            If NumBadMasks = 1 Then
                                pBadFileMasks = pFileMasks(NumMasks).mask
                            Else
                                pBadFileMasks = pBadFileMasks & " | " & pFileMasks(NumMasks).mask
                            End If
                            NumMasks = NumMasks - 1
                            Exit For
                        End If
                    Next
                End If
            Loop

            'allow empty dir list - UI will take care of this now
            If Len(DirList) = 0 Then
                If Not AllowEmptyList Then
                    DirList = "\"
                End If
            End If

            Do While Len(DirList)
                NumDirMasks = NumDirMasks + 1
                If NumDirMasks > UBound(pDirMasks) Then
                    ReDim Preserve pDirMasks(NumDirMasks + DirChunks)
                End If

                pDirMasks(NumDirMasks).SubDirMask = Trim(cSPI.SPI_ParseDelimitedString(DirList, "|"))
                pDirMasks(NumDirMasks).Exclude = False ' the slot of a rejected mask is used again
                If Left(pDirMasks(NumDirMasks).SubDirMask, 1) = "-" Then
                    pDirMasks(NumDirMasks).Exclude = True
                    ' Unlike file masks, the text after "-" is not trimmed again here.
                    pDirMasks(NumDirMasks).SubDirMask = Mid(pDirMasks(NumDirMasks).SubDirMask, 2)
                End If

                If pDirMasks(NumDirMasks).SubDirMask.IndexOfAny(IllegalDirMaskChars) >= 0 Then
                    NumBadDirMasks = NumBadDirMasks + 1
                    If NumBadDirMasks = 1 Then
                        pBadDirMasks = pDirMasks(NumDirMasks).SubDirMask
                    Else
                        pBadDirMasks = pBadDirMasks & " | " & pDirMasks(NumDirMasks).SubDirMask
                    End If
                    NumDirMasks = NumDirMasks - 1

                Else
                    ' A drive colon, a doubled backslash or ".." rejects the folder mask, keeping
                    ' every folder rule relative to the root.
                    If InStr(pDirMasks(NumDirMasks).SubDirMask, ":") + InStr(pDirMasks(NumDirMasks).SubDirMask, "\\") + InStr(pDirMasks(NumDirMasks).SubDirMask, "..") <> 0 Then
                        NumBadDirMasks = NumBadDirMasks + 1
                        If NumBadDirMasks = 1 Then
                            pBadDirMasks = pDirMasks(NumDirMasks).SubDirMask
                        Else
                            pBadDirMasks = pBadDirMasks & " | " & pDirMasks(NumDirMasks).SubDirMask
                        End If
                        NumDirMasks = NumDirMasks - 1

                    Else

                        ' Masks that do not already start with "\" or a wildcard are anchored at
                        ' the root; for example "docs" becomes "\docs".
                        Select Case Left(pDirMasks(NumDirMasks).SubDirMask, 1)
                            Case "\"
                            Case "*"
                            Case "?"
                            Case Else
                                pDirMasks(NumDirMasks).SubDirMask = "\" & pDirMasks(NumDirMasks).SubDirMask
                        End Select
                        pDirMasks(NumDirMasks).SubDirMask = cSPI.SPI_BackslashAtEnd(pDirMasks(NumDirMasks).SubDirMask, "\")
                        ' DirPath keeps the original case for display and for the prefix checks in
                        ' TestDirMasks, while SubDirMask becomes the lowercase Like pattern.
                        pDirMasks(NumDirMasks).DirPath = pDirMasks(NumDirMasks).SubDirMask
                        pDirMasks(NumDirMasks).SubDirMask = cSPI.SPI_RemoveLikeCharacters(LCase(pDirMasks(NumDirMasks).SubDirMask))

                        ' With DoSubs the pattern gets a trailing "*", so "\docs\" becomes
                        ' "\docs\*" and also matches "\docs\a\b\".
                        If DoSubs Then
                            pDirMasks(NumDirMasks).SubDirMask = pDirMasks(NumDirMasks).SubDirMask & "*"
                        End If

                        ' Duplicates are judged on the final pattern, including the added "*"; the
                        ' duplicate is reported in that lowercase pattern form.
                        For i = 1 To (NumDirMasks - 1)
                            If pDirMasks(i).SubDirMask = pDirMasks(NumDirMasks).SubDirMask Then
                                NumBadDirMasks = NumBadDirMasks + 1
                                If NumBadDirMasks = 1 Then
                                    pBadDirMasks = pDirMasks(NumDirMasks).SubDirMask
                                Else
                                    pBadDirMasks = pBadDirMasks & " | " & pDirMasks(NumDirMasks).SubDirMask
                                End If
                                NumDirMasks = NumDirMasks - 1
                                Exit For
                            End If
                        Next

                    End If
                End If
            Loop

            ' Reads slot 1 even when no file mask was kept.
            ApplyToDir = pFileMasks(1).mask = "*.*" OrElse pFileMasks(1).mask = "*" OrElse pFileMasks(1).mask = "*." OrElse FolderForce

        Catch ex As Exception
            ' Any exception is reported here instead of being thrown, and the routine is still
            ' popped below, so callers should check the Bad… properties and counts afterwards.
            AssertDebugNotify(ex, SPI_Msg(2442), MsgBoxStyle.Critical)
        End Try

        cSPI.SPI_RoutinePop(OldRoutine)

    End Sub

    ReadOnly Property ApplyRuleToDir() As Boolean
        Get
            ApplyRuleToDir = ApplyToDir
        End Get
    End Property

    ReadOnly Property BadFileMasks() As String
        Get
            BadFileMasks = pBadFileMasks
        End Get
    End Property

    ReadOnly Property BadDirMasks() As String
        Get
            BadDirMasks = pBadDirMasks
        End Get
    End Property

    ReadOnly Property FileMaskCount() As Integer
        Get
            FileMaskCount = NumMasks
        End Get
    End Property

    ReadOnly Property SubDirCount() As Integer
        Get
            SubDirCount = NumDirMasks
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the folder list in the same "|" format that Initialize accepts, with "-" in front
    ''' of exclusions, from DirPath rather than the lowercase patterns.
    ''' </summary>
    ReadOnly Property AllDirMasks() As String

        Get
            Dim MaskString As String
            Dim i As Integer
            MaskString = ""
            For i = 1 To NumDirMasks
                If pDirMasks(i).Exclude Then
                    MaskString = MaskString & " | -" & pDirMasks(i).DirPath
                Else
                    MaskString = MaskString & " | " & pDirMasks(i).DirPath
                End If
                ' Drops one trailing "." from the text built so far after each entry is appended.
                If Right(MaskString, 1) = "." Then MaskString = Left(MaskString, Len(MaskString) - 1)
            Next
            ' Every entry adds a leading " | ", so skipping the first three characters removes the
            ' separator before the first entry; with no rules the result is empty.
            AllDirMasks = Trim(Mid(MaskString, 4))
        End Get
    End Property

    ReadOnly Property AllFileMasks() As String

        Get
            Dim MaskString As String
            Dim i As Integer
            MaskString = ""
            For i = 1 To NumMasks
                If pFileMasks(i).Exclude Then
                    MaskString = MaskString & " | -" & pFileMasks(i).mask
                Else
                    MaskString = MaskString & " | " & pFileMasks(i).mask
                End If
            Next
            AllFileMasks = Trim(Mid(MaskString, 4))
        End Get
    End Property

    ''' <summary>
    ''' Index is 1-based, up to FileMaskCount; exclusions come back with their "-" prefix.
    ''' </summary>
    Default ReadOnly Property FileMask(ByVal Index As Integer) As String
        Get
            If pFileMasks(Index).Exclude Then
                FileMask = "-" & pFileMasks(Index).mask
            Else
                FileMask = pFileMasks(Index).mask
            End If
        End Get
    End Property

    ''' <summary>
    ''' Absolute drops the "-" of an exclusion. StripWildcards returns DirPath alone; otherwise "*"
    ''' is appended when ProcessSubDirs is set, mirroring the stored pattern.
    ''' </summary>
    Function SubDir(ByVal Index As Integer, Optional ByRef Absolute As Boolean = False, Optional ByRef StripWildcards As Boolean = False) As String
        If StripWildcards Then
            If pDirMasks(Index).Exclude AndAlso Not Absolute Then
                SubDir = "-" & pDirMasks(Index).DirPath
            Else
                SubDir = pDirMasks(Index).DirPath
            End If
        Else
            If pDirMasks(Index).Exclude AndAlso Not Absolute Then
                If ProcessSubDirs Then
                    SubDir = "-" & pDirMasks(Index).DirPath & "*"
                Else
                    SubDir = "-" & pDirMasks(Index).DirPath
                End If
            Else
                If ProcessSubDirs Then
                    SubDir = pDirMasks(Index).DirPath & "*"
                Else
                    SubDir = pDirMasks(Index).DirPath
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Every folder rule is tried and the last matching one wins; if none matches the result is
    ''' False. The input is not lowercased here, so callers must pass lowercase text to match the
    ''' lowercase patterns.
    ''' </summary>
    Function MaskIncludesSubfolder(ByVal SubfolderToTest As String) As Boolean
        Dim i As Integer

        Dim test As String = cSPI.SPI_BackslashAtEnd(SubfolderToTest, "\")

        For i = 1 To NumDirMasks
            If test Like pDirMasks(i).SubDirMask Then
                MaskIncludesSubfolder = Not pDirMasks(i).Exclude
            End If
        Next
    End Function

    Sub RemoveChildFolders(ByVal ParentFolder As String)

        'remove the passed folder and all it's children

        Dim i As Integer
        Dim j As Integer
        Dim found As Boolean
        Dim OldRoutine As Integer
        Dim test As String

        OldRoutine = cSPI.SPI_RoutinePush("SPIRuleMasks.RemoveChildFolders", -2)
        ' The trailing "*" makes the pattern match the parent itself and everything below it; for
        ' example "\docs\" becomes "\docs\*", which matches both "\docs\" and "\docs\a\".
        ParentFolder = cSPI.SPI_RemoveLikeCharacters(ParentFolder.ToLower()) & "*"

        Do
            found = False
            For i = 1 To NumDirMasks

                test = pDirMasks(i).DirPath.ToLower
                ' A path whose environment variables would expand to something else is never
                ' removed by this method.
                If test.IndexOf("%") >= 0 Then
                    'skip environment variable test
                    If test <> Environment.ExpandEnvironmentVariables(test) Then GoTo SkipTest
                End If

                If test Like ParentFolder Then
                    For j = i + 1 To NumDirMasks
                        ' Shifting the later rules down keeps the array contiguous and preserves
                        ' rule order, which matters because the last matching rule wins.
                        pDirMasks(j - 1) = pDirMasks(j)
                    Next
                    NumDirMasks = NumDirMasks - 1
                    found = True
                    ' After a removal the indices have shifted, so the scan starts over until a
                    ' full pass removes nothing.
                    Exit For
                End If
SkipTest:
            Next
        Loop While found

        cSPI.SPI_RoutinePop(OldRoutine)

    End Sub

    Sub RemoveFolder(ByVal SubFolder As String)

        Dim i As Integer
        Dim j As Integer
        Dim found As Boolean
        Dim OldRoutine As Integer
        Dim test As String

        OldRoutine = cSPI.SPI_RoutinePush("SPIRuleMasks.RemoveFolder", -2)
        ' Only exact, case-insensitive matches on DirPath are removed, and every copy is removed;
        ' child folders are left in place.
        SubFolder = SubFolder.ToLower()

        Do
            found = False
            For i = 1 To NumDirMasks
                test = pDirMasks(i).DirPath.ToLower
                If SubFolder = test Then
                    For j = i + 1 To NumDirMasks
                        pDirMasks(j - 1) = pDirMasks(j)
                    Next
                    NumDirMasks = NumDirMasks - 1
                    found = True
                    Exit For
                End If
            Next
        Loop While found

        cSPI.SPI_RoutinePop(OldRoutine)

    End Sub

    Sub AddFolder(ByVal SubFolder As String, ByVal Exclude As Boolean)

        Dim OldRoutine As Integer
        Dim idx As Integer

        OldRoutine = cSPI.SPI_RoutinePush("SPIRuleMasks.AddFolder", -2)

        ' Appends the rule last, so it overrides all earlier matching rules. Unlike Initialize,
        ' the path is not validated, anchored, given a trailing backslash or checked for
        ' duplicates.
        NumDirMasks = NumDirMasks + 1
        If NumDirMasks > UBound(pDirMasks) Then
            ' Grows by MaskChunks rather than DirChunks.
            ReDim Preserve pDirMasks(NumDirMasks + MaskChunks)
        End If
        idx = NumDirMasks

        With pDirMasks(idx)
            .DirPath = SubFolder
            .SubDirMask = SubFolder.ToLower()
            .SubDirMask = cSPI.SPI_RemoveLikeCharacters(LCase(.SubDirMask))
            ' Follows the current ProcessSubDirs setting, so the new rule matches subfolders the
            ' same way as the rules built by Initialize.
            If ProcessSubDirs Then .SubDirMask &= "*"
            .Exclude = Exclude
        End With

        cSPI.SPI_RoutinePop(OldRoutine)

    End Sub

    ''' <summary>
    ''' The last matching rule decides; with no match the result is False. The path is lowercased
    ''' but not given a trailing backslash, so it must already end the way the stored patterns
    ''' expect.
    ''' </summary>
    Function TestSubFolder(ByVal NewDirectory As String) As Boolean

        Dim RuleIndex As Integer
        Dim tempLower As String

        Try

            tempLower = LCase(NewDirectory)

            For RuleIndex = 1 To NumDirMasks
                If tempLower Like pDirMasks(RuleIndex).SubDirMask Then
                    TestSubFolder = Not (pDirMasks(RuleIndex).Exclude)
                End If
            Next
        Catch ex As Exception
            SPI_AssertErrAttach(ex, "", "")
            ' The exception is annotated and then rethrown to the caller.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Compares the leading characters of each inclusion pattern with the folder; for example
    ''' folder "\docs\" matches the pattern "\docs\sub\*". Wildcards are compared as plain
    ''' characters here, and the result is False when nothing matches.
    ''' </summary>
    Function AnySubfolderMasks(ByVal Folder As String) As Boolean
        Dim i As Integer
        Dim test, lower, firstPart As String
        Dim wordbreaks() As Char = {"*", "?"}

        lower = LCase(Folder)

        For i = 1 To NumDirMasks
            If Not pDirMasks(i).Exclude Then
                test = Left(pDirMasks(i).SubDirMask, lower.Length)
                If test = lower Then
                    Return True
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' The same prefix test as AnySubfolderMasks, applied only to exclusion rules.
    ''' </summary>
    Function AnySubfolderExclusions(ByVal Folder As String) As Boolean
        Dim i As Integer
        Dim test, lower, firstPart As String
        Dim wordbreaks() As Char = {"*", "?"}

        lower = LCase(Folder)

        For i = 1 To NumDirMasks
            If pDirMasks(i).Exclude Then
                test = Left(pDirMasks(i).SubDirMask, lower.Length)
                If test = lower Then
                    Return True
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' Returns whether the folder is selected and sets IsParentDir when the folder leads towards an
    ''' included rule, so a walker can descend into it. With RuleIsSkip set, IsParentDir is left
    ''' untouched. DirectoryName is not changed. For example, SubdirLower "\docs\" and DirectoryName
    ''' "A" give "\docs\a\".
    ''' </summary>
    Function TestDirMasks(ByRef DirectoryName As String, ByRef IsParentDir As Boolean, ByRef RuleIsSkip As Boolean, ByVal SubdirLower As String) As Boolean

        Dim RuleIndex As Integer
        Dim LikeMask As Boolean
        Dim tempLower As String
        Dim indexWildcard As Integer

        ' Assume that as we check subfolders we always check files inside of it.
        tempLower = SubdirLower & LCase(DirectoryName) & "\"
        LikeMask = Me.MaskIncludesSubfolder(tempLower)

        ' This gives the starting answer; when ApplyToDir is set, the loop below can still
        ' override it with a later matching rule.
        If LikeMask AndAlso (ProcessSubDirs OrElse RuleIsSkip = False) AndAlso ApplyToDir Then
            TestDirMasks = True
        End If

        For RuleIndex = 1 To NumDirMasks

            If ApplyToDir Then

                If tempLower Like pDirMasks(RuleIndex).SubDirMask Then
                    TestDirMasks = Not (pDirMasks(RuleIndex).Exclude)
                End If

            Else

                If tempLower Like pDirMasks(RuleIndex).SubDirMask Then
                    If RuleIsSkip = False Then
                        IsParentDir = Not (pDirMasks(RuleIndex).Exclude)
                        'NOTE: IsParentDir=False in this original logic also resets IsParentDir if never set previously in a loop of many rules.  That's why the subsequent rules
                        'must be checked also.
                    End If
                End If

            End If

            'This block determines whether immediate parent dirs never changed (even on LikeMask match failure, for dirs or for files) because of future changes within only sub or down dirs
            'Not Exclude rules
            If (RuleIsSkip = False) AndAlso (pDirMasks(RuleIndex).Exclude = False) Then
                ' The position of the first wildcard limits how much of the rule path can be
                ' compared as a plain prefix.
                indexWildcard = pDirMasks(RuleIndex).DirPath.IndexOfAny(New Char() {CType("*", Char), CType("?", Char)})
                If indexWildcard = -1 Then 'no wildcard
                    ' The rule path is cut to the folder's length, so a rule "\docs\sub\" is cut
                    ' to "\docs\" when testing "\docs\", which marks "\docs\" as a parent of that
                    ' rule.
                    If tempLower Like LCase(Left$(pDirMasks(RuleIndex).DirPath, Len(tempLower))) Then
                        'This parent is a subpath of an included not exclude rule specifically in this case
                        IsParentDir = True
                    End If
                Else 'wildcard
                    ' Only the characters before the first wildcard are compared. For a rule
                    ' "\data\*log\" the wildcard sits at index 6, so any folder whose first six
                    ' characters are "\data\" counts as a parent.
                    If Left$(tempLower, indexWildcard) Like LCase(Left$(pDirMasks(RuleIndex).DirPath, indexWildcard)) Then
                        'This parent merely includes or overlaps an included not exclude rule
                        IsParentDir = True
                    End If
                End If
            End If

        Next RuleIndex

        ' When subfolders are processed, any folder matched by the rules is also treated as a
        ' parent so that its children are visited.
        If ProcessSubDirs Then
            If LikeMask AndAlso (RuleIsSkip = False) Then
                IsParentDir = True
            End If
        End If

    End Function

    Function TestFileMasks(ByRef FileName As String) As Boolean

        Dim RuleIndex As Integer

        Dim tempLower As String

        ' Dotless names get a trailing "." so they can match the dotted masks that Initialize
        ' builds; for example "Makefile" is tested as "makefile.".
        If InStr(FileName, ".") = 0 Then
            tempLower = LCase(FileName) & "."
        Else
            tempLower = LCase(FileName)
        End If

        ' Every file mask is tried, so the last matching mask decides; for example "*.*" followed
        ' by "-*.tmp" excludes "a.tmp". With no match the result is False.
        For RuleIndex = 1 To NumMasks
            If tempLower Like pFileMasks(RuleIndex).MaskLowercase Then
                TestFileMasks = Not (pFileMasks(RuleIndex).Exclude)
            End If
        Next

    End Function


End Class
