Public Partial Class DalroLor

    Public Event updateProgressBar As updateProgressBarEventHandler
    Public Event ParseComplete As ParseCompleteEventHandler

    Private Const debug As Boolean = False
    Private Const quickParse As Boolean = False
    Public inputFile
    Public profile
    Public useConnectTime As Object = ""
    Private holdFile

    Private callQueue As New Queue
    Private resultsFromRadiusConvert, resultLine, lastTime

    Sub startParse()
        Dim currentLine, inStream, fso, inFile, stamp, errorLog
        Dim purgeEveryXnumberOfRecords As Object = 2000
        Dim writeEveryXnumberOfRecords As Object = 50
        Dim lineCount
        Dim firstWord
        Dim pendingTWC As Object


        errorLog = "processing.txt"

        Me.clearRecords()
        lineCount = 0
        lastTime = ""
        ' get holdfile name; load to array
        holdFile = profile & "_hld.txt"
        backupFile = profile & "_bak.txt"
        holdFileArray = holdFileToArray(holdFile)

        ' check that input file exists
        fso = CreateObject("Scripting.FileSystemObject")
        If fso.FileExists(inputFile) = True Then
            inFile = fso.GetFile(inputFile)
            stamp = vbCrLf & "================" & Now() & "==================" & vbCrLf
            inStream = inFile.OpenAsTextStream(1, -2)
            appendTofile(errorLog, Now())
            ' The loop keeps going after end of file while the queue still holds lines, because
            ' one accounting line can expand into several syslog lines.
            Do While Not inStream.AtEndOfStream Or callQueue.Count > 0  'read a line from the stream
                '####purge old records every XXX records
                If lineCount Mod purgeEveryXnumberOfRecords = 0 Then
                    appendTofile("cmelog.txt", vbCrLf & "PURGE: " & Now() & "    Record# " & lineCount & "   HoldArray Before Purge: " & UBound(holdFileArray) & "  LastTime:" & lastTime)
                    purgeHoldArray(stripSecondsFraction(lastTime), 1)
                    appendTofile("cmelog.txt", "...HoldArray After Purge: " & UBound(holdFileArray))
                ElseIf lineCount Mod writeEveryXnumberOfRecords = 0 Then
                    removeBlanksFromHoldArray()
                End If


                Me.clearRecords()  ' clear any old data

                If callQueue.Count > 0 Then ' read the line, if the queue is not empty
                    currentLine = callQueue.Dequeue()
                Else
                    currentLine = inStream.ReadLine ' read the line, if the queue is empty


                    ' A line with more than 114 fields is treated as an accounting line. It is
                    ' converted to CrLf-separated syslog lines and all of them are queued. The
                    ' first is taken now and the rest on later passes, without reading the stream.
                    If UBound(split(currentLine, ",")) > 113 Then 'if radius grrrrrrrr
                        resultsFromRadiusConvert = Split(radiusToSyslog(currentLine), vbCrLf)

                        For Each resultLine In resultsFromRadiusConvert
                            callQueue.Enqueue(resultLine)
                        Next
                        currentLine = callQueue.Dequeue()
                    End If ' if radiustosyslog
                End If ' if callqueue.count

                If debug Then
                    MsgBox(currentLine, , "CURRENT LINE")
                End If

                '****************   determine which fields to search on  ************
                'determine which command to process
                ' if there is 4 elements in the string, it must be post-dial process
                ' only process complete lines
                If UBound(split(currentLine, ",")) > 3 And Len(currentLine) > 0 Then
                    pendingTWC = ""
                    ' if there is TWC in the string, save and remove it. then process it last
                    If InStr(currentLine, ",FEATURE_VSA=fn:TWC") > 0 Then
                        ' The TWC part is cut off at its leading comma. pendingTWC holds
                        ' everything after that comma, and currentLine keeps only the text before
                        ' it, so the main feature is handled first.
                        pendingTWC = Mid(currentLine, InStr(currentLine, ",FEATURE_VSA=fn:TWC") + 1)
                        currentLine = Left(currentLine, InStr(currentLine, ",FEATURE_VSA=fn:TWC") - 1)
                    End If

                    currentLineArray = Split(currentLine, ",")

                    ' The type is the text after the last colon in field 0, or the whole field if
                    ' it has no colon.
                    firstWord = Mid(currentLineArray(0), InStrRev(currentLineArray(0), ":") + 1)
                    Select Case firstWord
                        Case "CFA"
                            Me.processCFA(pendingTWC)

                        Case "BXFER"
                            Me.processBXFER(pendingTWC)

                        Case "CFNA"
                            Me.processCFNA(pendingTWC)

                        Case "CFBY"
                            Me.processCFBY(pendingTWC)

                        Case "CXFER"
                            Me.processCXFER(pendingTWC)

                        Case "TWC"
                            Me.processTWC()

                        Case Else
                            ' The match includes the leading space, and at least 10 fields are
                            ' required before a plain call is processed.
                            If Left(firstWord, 12) = " CallLegType" And UBound(currentLineArray) >= 9 Then
                                Me.processNormalCall()
                            End If
                    End Select 'firstword

                    ' A split-off TWC part is processed only if it has more than 4 fields.
                    If UBound(split(pendingTWC, ",")) > 3 And Len(pendingTWC) > 0 Then
                        Me.clearRecords()
                        'only process complete lines
                        currentLineArray = Split(pendingTWC, ",")
                        processTWC()
                    End If
                End If         'currentline > 4 and currenline length > 0
                If debug Then
                    showCurrentRecord()
                    showHoldArray()
                End If

                ' Queued lines are counted too, so the purge and blank-removal intervals count
                ' processed lines, not lines read from the file.
                lineCount = lineCount + 1
                RaiseEvent updateProgressBar(lineCount)
            Loop 'doloop until end of file

            'write the remaining done records and clear from the holdarray
            If Not quickParse Then
                Me.writeOutDoneHeldRecords()
            End If

            ' This purge runs after the done records are written, so the hold file keeps only what
            ' is still open.
            Me.purgeHoldArray(stripSecondsFraction(lastTime), 1)
            Me.writeHoldFile(holdFile)

            '*********************** file handling *************
            inStream.Close()

            ' The stamp was built before reading, so it marks the run's start and precedes the
            ' input in the backup.
            appendTofile(backupFile, stamp)
            renameAndAppend(inputFile, backupFile)
            ' processing.txt is left behind if the run stops before this point.
            deleteFile(errorLog)

        End If 'input file exists

        ' This is raised even when the input file does not exist.
        RaiseEvent ParseComplete()

    End Sub

    Sub processCFA(ByVal pendingTWC As Object)
        Dim vsaID As Object
        Dim connectionID As Object

        newAccountCode = Me.getAccountCode(currentLineArray(UBound(currentLineArray)))
        ' Fields missing from a short line are read as empty.
        If UBound(currentLineArray) < 10 Then ReDim Preserve currentLineArray(10)

        vsaID = Mid(currentLineArray(3), InStr(currentLineArray(3), ":") + 1)

        ' Field 4 and field 12 are padded the same way, so either one can match a held connection
        ' ID.
        connectionID = Me.Lpad(Mid(currentLineArray(4), InStr(currentLineArray(4), ":") + 1), "0", 32)

        Dim blackCallID As Object = Me.getBGUIDfromTWC(pendingTWC)

        '*********CREATION BLACK CALL: If TWC is appended and black, parse it
        ' new connectionID is now in blackID.   find the other id that is not in conncetid
        If UBound(currentLineArray) >= 12 And blackCallID = "" Then
            ' processing the twc
            blackCallID = Me.Lpad(Mid(currentLineArray(12), InStr(currentLineArray(12), ":") + 1), "0", 32)
        End If

        'check to see if vsa is found
        If Me.isVSAFound(vsaID) = False Then
            newStartTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            newEndTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            newConnectionIDs = removeDupsInString(connectionID & "," & blackCallID)

            ' Format is startTime#field8value#field10value.
            newFeatureCodes = newStartTime + "#" + Mid(currentLineArray(8), InStr(currentLineArray(8), ":") + 1) + "#" + Mid(currentLineArray(10), InStr(currentLineArray(10), ":") + 1)
            newPendingIDs = vsaID + "," + getTWCID(newConnectionIDs)
            newUsedIDs = Mid(currentLineArray(3), InStr(currentLineArray(3), ":") + 1) + "," + getTWCID(newConnectionIDs)
            lookUpAndMerge(blackCallID)

            addElementToHoldArray(getHoldFileString())

        Else 'else if vsa is found
            If lookUpID(connectionID) Then
                'another leg has arrived at the twc.  add the other leg
                lookUpAndMerge(blackCallID)
                addElementToHoldArray(getHoldFileString())
                ' remove from hold array
                lookUpAndRemoveVSAID(vsaID)
            Else 'try lookup on black id
                If lookUpID(blackCallID) Then
                    ' found black leg
                    lookUpAndMerge(connectionID)
                    addElementToHoldArray(getHoldFileString())
                    ' remove from hold array
                    lookUpAndRemoveVSAID(vsaID)
                Else  'if black id not found
                    'neither connectid nor vsaid was found
                    addElementToHoldArray(getHoldFileString())
                End If
            End If 'endif connectid found
        End If ' end if vsa found
    End Sub

End Class
