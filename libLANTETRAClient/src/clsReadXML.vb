' Builds the client's blocking configuration from an XML file and from registry values, then
' passes it to clsMain.InternalStart. ProcessRun calls GetEXEBlockString, which loads one
' ChilkatXml document and walks it section by section. It fills a clsBeldaZoSettings with
' "^"-joined lists of programs, URLs, titles and per-language word lists, plus report, whitelist
' and notification settings. Some values come instead from ReadData, which reloads the fixed
' iml.xml path on every call, or from QueryValue, which reads a named value under the registry key
' in GlobalSettings.regvalue. GetWindowsSytemBlocking only appends, so it must run once the EXE
' list is otherwise complete.
Imports Microsoft.Win32
Imports CHILKATXMLLib

Public Class clsReadXML
    ''' <summary>
    ''' Entry point: builds the settings and starts clsMain with them. Every exception, whether from
    ''' reading or from InternalStart, is caught and dropped, so a failure here ends quietly with
    ''' nothing reported.
    ''' </summary>
    Public Shared Sub ProcessRun()
        Dim dStart As Date = Date.Now()
        Dim strLanguage As String
        Dim strSettings As String = ReadData("application", "version")
        Dim strmode As String = QueryValue("mode")
        Dim strlan As String = CheckLanguage()

        Dim blockSettings As New clsBeldaZoSettings
        Try
            ' The new instance is replaced by the one GetEXEBlockString returns. If anything in
            ' the Try throws first, InternalStart is not reached.
            blockSettings = GetEXEBlockString()
            clsMain.InternalStart(blockSettings)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Collects every block list from one XML file into a clsBeldaZoSettings. On any exception the
    ''' Catch returns blockSettings with only the fields set so far, and the rest keep their defaults.
    ''' </summary>
    Public Shared Function GetEXEBlockString() As clsBeldaZoSettings
        Dim TitleBlockString As String
        Dim strActive As String
        Dim strValue As String
        Dim xml As New ChilkatXml
        Dim LANTETRABlocks As ChilkatXml = Nothing
        Dim strNodeValue As String
        Dim xmlvalue As String = ""
        ' Raw registry "lan" value, used in the middle of child names such as "g" & strGroup &
        ' "1". With "9" this gives "g91". Unlike CheckLanguage, no default is applied, so a
        ' missing value gives "g1".
        Dim strGroup As String = QueryValue("lan")
        Dim strinfo As String
        Dim c As ChilkatXml
        Dim blockSettings As New clsBeldaZoSettings
        Try
            Dim str, typestr As String
            ' Picks the file to load: GlobalSettings.clientxml only when the version in iml.xml is
            ' "E" and the registry mode is "C", otherwise GlobalSettings.homeloc. And evaluates
            ' both sides, so both lookups always run.
            If ReadData("application", "version") = "E" And QueryValue("mode") = "C" Then
                xml.LoadXmlFile(GlobalSettings.clientxml)
            Else
                xml.LoadXmlFile(GlobalSettings.homeloc)
            End If
            ' Expands any compressed content in the tree so that the GetChildContent calls below
            ' see plain text.
            xml.DecompressSubtree()
            ' Every section is found with a config search followed by a section search, starting
            ' from the node held in LANTETRABlocks. Keep that pair when adding sections.
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "application")
            ' The title list starts from programtitles. The td and cp flags below can add this
            ' group's systemblock entry to it.
            blockSettings.TITLEBlockString = LANTETRABlocks.GetChildContent("programtitles")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "application")
            ' When td is "1", the group's systemblock child is added. If programtitles was empty
            ' it becomes the whole list; otherwise it follows a "^".
            If LANTETRABlocks.GetChildContent("td") = "1" Then
                If blockSettings.TITLEBlockString = "" Then
                    LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                    LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "systemblock")
                    blockSettings.TITLEBlockString = LANTETRABlocks.GetChildContent("g" & strGroup & "1")
                Else
                    LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                    LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "systemblock")
                    blockSettings.TITLEBlockString = blockSettings.TITLEBlockString & "^" & LANTETRABlocks.GetChildContent("g" & strGroup & "1")
                End If
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "application")
            ' Same rule for the cp flag, checked on its own regardless of td.
            If LANTETRABlocks.GetChildContent("cp") = "1" Then
                If blockSettings.TITLEBlockString = "" Then
                    LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                    LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "systemblock")
                    blockSettings.TITLEBlockString = LANTETRABlocks.GetChildContent("g" & strGroup & "1")
                Else
                    LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                    LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "systemblock")
                    blockSettings.TITLEBlockString = blockSettings.TITLEBlockString & "^" & LANTETRABlocks.GetChildContent("g" & strGroup & "1")
                End If
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "definitions")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "blocknodes")
            ' Walks the blockitem children of blocknodes in order. FindChild gives the first one,
            ' NextSibling at the end of the loop gives the next, and Nothing ends the loop.
            c = LANTETRABlocks.FindChild("blockitem")
            Do Until c Is Nothing

                ' c moves down to the type child. A blockitem with no type child leaves c as
                ' Nothing, the next line throws, and the Catch returns the lists built so far.
                c = c.FindChild("type")
                typestr = c.Content
                str = Trim(typestr)
                Select Case str
                    ' exe items: when blocked is "1", ".exe" is appended to the instructions text
                    ' if it does not already contain it, and the text is lowercased and joined
                    ' with "^". Example: "Game" becomes "game.exe", so a list "a.exe" becomes
                    ' "a.exe^game.exe".
                    Case "exe"
                        c = c.GetParent()
                        c = c.FindChild("blocked")
                        xmlvalue = c.Content
                        If xmlvalue = "1" Then
                            c = c.GetParent()
                            c = c.FindChild("instructions")
                            strinfo = c.Content
                            If InStr(strinfo, ".exe") < 1 Then
                                strinfo = strinfo & ".exe"
                            End If
                            If blockSettings.EXEBlockString = "" Then
                                blockSettings.EXEBlockString = LCase(strinfo)
                            Else
                                blockSettings.EXEBlockString = blockSettings.EXEBlockString & "^" & LCase(strinfo)
                            End If
                        End If
                    ' web items go only to the URL list, and their text is kept as written, with
                    ' no lowercasing or suffix.
                    Case "web"
                        c = c.GetParent()
                        c = c.FindChild("blocked")
                        xmlvalue = c.Content
                        If xmlvalue = "1" Then
                            c = c.GetParent()
                            c = c.FindChild("instructions")

                            If blockSettings.URLBlockString = "" Then
                                blockSettings.URLBlockString = c.Content
                            Else
                                blockSettings.URLBlockString = blockSettings.URLBlockString & "^" & c.Content
                            End If
                        End If
                    ' both items add the same instructions text to the URL list and to the title
                    ' list, but not to the EXE list.
                    Case "both"
                        c = c.GetParent()
                        c = c.FindChild("blocked")
                        xmlvalue = c.Content
                        If xmlvalue = "1" Then
                            c = c.GetParent()
                            c = c.FindChild("instructions")
                            If blockSettings.URLBlockString = "" Then
                                blockSettings.URLBlockString = c.Content
                            Else
                                blockSettings.URLBlockString = blockSettings.URLBlockString & "^" & c.Content
                            End If
                            If blockSettings.TITLEBlockString = "" Then
                                blockSettings.TITLEBlockString = c.Content
                            Else
                                blockSettings.TITLEBlockString = blockSettings.TITLEBlockString & "^" & c.Content
                            End If
                        End If
                End Select
                ' Every branch leaves c on a direct child of the blockitem (type, blocked or
                ' instructions), so one GetParent returns to the blockitem before moving to its
                ' sibling.
                c = c.GetParent()
                c = c.NextSibling()
            Loop

            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "application")
            ' PTB adds to the EXE list built from the blockitems above.
            If blockSettings.EXEBlockString = "" Then
                ' With an empty list, PTB becomes the list. An empty PTB adds nothing, so no stray
                ' "^" is written.
                blockSettings.EXEBlockString = LANTETRABlocks.GetChildContent("PTB")
            ElseIf LANTETRABlocks.GetChildContent("PTB") <> "" Then
                blockSettings.EXEBlockString = blockSettings.EXEBlockString & "^" & LANTETRABlocks.GetChildContent("PTB")
            End If
            ' WTB and notify are copied as stored. notify is read again later from the same
            ' section, and that later value is the one kept.
            blockSettings.strAdHocURL = LANTETRABlocks.GetChildContent("WTB")
            blockSettings.strNotify = LANTETRABlocks.GetChildContent("notify")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "wtb")
            ' gPatternMatch comes through ReadData, so from the fixed iml.xml path even when
            ' clientxml was loaded. The wtb node found above is not read.
            blockSettings.gPatternMatch = ReadData("wtb", "patternmatch")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "titleblock")
            blockSettings.gTitlePMatch = LANTETRABlocks.GetChildContent("patternmatch")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "donotblock")
            ' gWhiteListPMatch and gDoNotBlockString both come from the donotblock section of the
            ' loaded file.
            blockSettings.gWhiteListPMatch = LANTETRABlocks.GetChildContent("patternmatch")
            blockSettings.gDoNotBlockString = LANTETRABlocks.GetChildContent("dnbstring")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "reports")
            ' Log directory and report format are copied as stored, with no check that the
            ' directory exists.
            blockSettings.gLogpath = LANTETRABlocks.GetChildContent("directory")
            blockSettings.gReportFormat = LANTETRABlocks.GetChildContent("format")
            ' strload collects the word list of each language whose active flag is "1", in fixed
            ' order, each with a "^" in front. With english and french active the result is "^" &
            ' english & "^" & french, so a non-empty value starts with "^".
            Dim IsActive As String = ""
            Dim strload As String = ""
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            ' The active and porn lookups use "Other" with a capital O here, while GetPornStrings
            ' reads "other".
            IsActive = LANTETRABlocks.GetChildContent("Other")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("Other")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("english")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("english")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("spanish")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("spanish")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("portuguese")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("portuguese")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("italian")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("italian")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("french")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("french")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("greek")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("greek")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("german")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("german")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("chinese")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("chinese")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("japanese")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("japanese")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("turkish")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("turkish")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("korean")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("korean")
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "active")
            IsActive = LANTETRABlocks.GetChildContent("arabic")
            If IsActive = "1" Then

                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
                LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "porn")
                strload = strload & "^" & LANTETRABlocks.GetChildContent("arabic")
            End If

            ' Empty when no language flag is "1".
            blockSettings.strPorn = strload
            ' Must run after EXEBlockString is set from the blockitems and PTB, because it appends to that value.
            GetWindowsSytemBlocking(blockSettings)
            Dim rresult As String = ""
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "reports")
            ' Each report flag is True only for the content "1". Empty or any other text gives
            ' False.
            rresult = LANTETRABlocks.GetChildContent("logblocking")
            If rresult = "1" Then
                blockSettings.gBlockReportEnabled = True
            Else
                blockSettings.gBlockReportEnabled = False
            End If
            rresult = LANTETRABlocks.GetChildContent("logwebtitles")
            If rresult = "1" Then
                blockSettings.gWebReportEnabled = True
            Else
                blockSettings.gWebReportEnabled = False
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "donotblock")
            ' Same "1"-only rule as the report flags.
            rresult = LANTETRABlocks.GetChildContent("blockallother")
            If rresult = "1" Then
                blockSettings.gBlockAllOthers = True
            Else
                blockSettings.gBlockAllOthers = False
            End If
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "application")
            blockSettings.strNotify = LANTETRABlocks.GetChildContent("notify")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "notifications")
            ' Three notification texts for the registry group, from children g<lan>1 to g<lan>3.
            blockSettings.NotificationMsg1 = LANTETRABlocks.GetChildContent("g" & strGroup & "1")
            blockSettings.NotificationMsg2 = LANTETRABlocks.GetChildContent("g" & strGroup & "2")
            blockSettings.NotificationMsg3 = LANTETRABlocks.GetChildContent("g" & strGroup & "3")

            xml = Nothing
            LANTETRABlocks = Nothing

        Catch ex As Exception
            ' On failure, the partly filled blockSettings is still returned below.
            xml = Nothing
            LANTETRABlocks = Nothing
        End Try
        Return blockSettings
    End Function
    ''' <summary>
    ''' Builds the same language word list as GetEXEBlockString, but each lookup goes through
    ''' ReadData and so reloads iml.xml. An active "other" entry is set without a leading "^", so
    ''' the list starts with "^" only when other is inactive. On Error Resume Next skips any failing
    ''' statement and carries on.
    ''' </summary>
    Public Shared Sub GetPornStrings(ByRef oBeldaZoSettings As clsBeldaZoSettings)
        On Error Resume Next
        Dim Pstring As String = ""
        Dim IsActive As String = ReadData("active", "other")
        If IsActive = "1" Then

            Pstring = ReadData("porn", "other")
        End If
        IsActive = ReadData("active", "english")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "english")
        End If
        IsActive = ReadData("active", "spanish")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "spanish")
        End If
        IsActive = ReadData("active", "portuguese")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "portuguese")
        End If
        IsActive = ReadData("active", "italian")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "italian")
        End If
        IsActive = ReadData("active", "french")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "french")
        End If
        IsActive = ReadData("active", "greek")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "greek")
        End If
        IsActive = ReadData("active", "german")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "german")
        End If
        IsActive = ReadData("active", "chinese")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "chinese")
        End If
        IsActive = ReadData("active", "japanese")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "japanese")
        End If
        IsActive = ReadData("active", "turkish")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "turkish")
        End If
        IsActive = ReadData("active", "korean")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "korean")
        End If
        IsActive = ReadData("active", "arabic")
        If IsActive = "1" Then

            Pstring = Pstring & "^" & ReadData("porn", "arabic")
        End If

        oBeldaZoSettings.strPorn = Pstring
    End Sub
    ''' <summary>
    ''' Appends fixed Windows programs to EXEBlockString based on four application flags. They are
    ''' read through ReadData, so from iml.xml whichever file GetEXEBlockString loaded. Each flag
    ''' adds its program only when it is "1".
    ''' </summary>
    Public Shared Sub GetWindowsSytemBlocking(ByRef oBeldaZoSettings As clsBeldaZoSettings)
        Dim windows As String = ReadData("application", "st")
        Dim registry As String = ReadData("application", "rg")
        Dim msconfig As String = ReadData("application", "msc")
        Dim taskmgr As String = ReadData("application", "tm")

        ' An empty list gets the fixed entry "zzzzzzzz" so that every later entry joins after a
        ' "^". With rg and tm at "1", an empty list becomes "zzzzzzzz^regedit.exe^taskmgr.exe".
        ' The entry stays even when no flag is set.
        If oBeldaZoSettings.EXEBlockString = "" Then
            oBeldaZoSettings.EXEBlockString = "zzzzzzzz"
        End If
        If windows = "1" Then
            oBeldaZoSettings.EXEBlockString = oBeldaZoSettings.EXEBlockString & "^sol.exe"
        End If
        If registry = "1" Then
            oBeldaZoSettings.EXEBlockString = oBeldaZoSettings.EXEBlockString & "^regedit.exe"
        End If

        If msconfig = "1" Then

            oBeldaZoSettings.EXEBlockString = oBeldaZoSettings.EXEBlockString & "^msconfig.exe"
        End If
        If taskmgr = "1" Then

            oBeldaZoSettings.EXEBlockString = oBeldaZoSettings.EXEBlockString & "^taskmgr.exe"
        End If

    End Sub
    ''' <summary>
    ''' Returns the text of child strNode in the strNode1 section found after config, reading the
    ''' fixed path fresh on every call. A missing file or section leaves a Nothing node, the lookup
    ''' throws, and "" comes back.
    ''' </summary>
    Public Shared Function ReadData(ByVal strNode1 As String, ByVal strNode As String) As String
        Dim xml As New ChilkatXml
        Dim LANTETRABlocks As ChilkatXml = Nothing
        Dim xmlvalue As String = ""
        Try
            xml.LoadXmlFile("C:\ProgramData\iml\iml.xml")
            xml.DecompressSubtree()
            ' Starting from Nothing makes the search begin at the top of the document.
            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, "config")

            LANTETRABlocks = xml.SearchForTag(LANTETRABlocks, strNode1)


            ' A missing section leaves LANTETRABlocks as Nothing. The call then throws, and the Catch
            ' returns "".
            xmlvalue = LANTETRABlocks.GetChildContent(strNode)
            LANTETRABlocks = Nothing
            xml = Nothing

        Catch ex As Exception
            LANTETRABlocks = Nothing
            xml = Nothing
            Return xmlvalue
        End Try
        Return xmlvalue
    End Function

    ''' <summary>
    ''' Returns the registry lan value, or "9" when it is missing, empty or "0". The comparison with
    ''' 0 converts the string to a number, so "00" also gives "9". A missing value arrives as
    ''' Nothing, which VB compares equal to "".
    ''' </summary>
    Public Shared Function CheckLanguage() As String
        Dim iLanguage As String = 0
        Dim strSubKey As String = QueryValue("lan")
        iLanguage = strSubKey
        If iLanguage = "" OrElse iLanguage = 0 Then iLanguage = "9"
        Return iLanguage
    End Function

    ''' <summary>
    ''' Reads strSetting under the key in GlobalSettings.regvalue. GetValue returns the Nothing
    ''' default when the value is absent, and CStr passes that on as Nothing.
    ''' </summary>
    Public Shared Function QueryValue(ByVal strSetting) As String
        Dim v As Object
        v = My.Computer.Registry.GetValue(GlobalSettings.regvalue, strSetting, Nothing)

        QueryValue = CStr(v)

    End Function

End Class
