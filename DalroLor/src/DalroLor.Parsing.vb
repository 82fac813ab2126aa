Partial Public Class DalroLor

#Region "Parsing Subroutines"

    Sub processCXFER(pendingTWC)
        newAccountCode = getAccountCode(currentLineArray(UBound(currentLineArray)))
        ' Fields missing from a short line are read as empty.
        If UBound(currentLineArray) < 11 Then ReDim Preserve currentLineArray(11)
        ' If a field has no colon, InStr returns 0 and Mid keeps the whole field.
        Dim pendingTo = Lpad(Mid(currentLineArray(5), InStr(currentLineArray(5), ":") + 1), "0", 32)        'Strip everything to the left of : and pad to 32 digits.
        Dim pendingFrom As Object = Mid(currentLineArray(4), InStr(currentLineArray(4), ":") + 1)        'Strip everything to the left of :
        Dim pendingMark = getBGUIDfromTWC(pendingTWC)
        ' Field 12 is used only when the line has at least 13 fields and no ID came from the TWC.
        If UBound(currentLineArray) >= 12 And pendingMark = "" Then
            pendingMark = Lpad(Mid(currentLineArray(12), InStr(currentLineArray(12), ":") + 1), "0", 32)    'Strip everything to the left of : and pad to 32 digits.
        End If
        ' On the other branch the new* fields, apart from newAccountCode, keep whatever values
        ' they already held when the hold entry is built.
        If isVSAFound(pendingFrom) = False Or Len(pendingFrom) = 0 Then
            newConnectionIDs = removeDupsInString(pendingTo & "," & pendingMark)
            newFeatureCodes = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1)) + "#" + Mid(currentLineArray(9), InStr(currentLineArray(9), ":") + 1) + "#" + Mid(currentLineArray(11), InStr(currentLineArray(11), ":") + 1)
            newPendingIDs = getTWCID(newConnectionIDs)
            ' Start and end come from the same field, so this leg has zero duration.
            newStartTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            newEndTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            newUsedIDs = pendingFrom + "," + getTWCID(newConnectionIDs)

            Call lookUpAndMerge(pendingTo)
            Call lookUpAndMerge(pendingMark)
            Call addElementToHoldArray(getHoldFileString())

        Else

            Call lookUpAndMerge(pendingTo)
            Call lookUpAndMerge(pendingMark)
            Call addElementToHoldArray(getHoldFileString())

        End If

    End Sub

    Sub processTWC()
        'TWC record is an associating process; similar to CONFACK.  This is different from CXFER since it
        'has a dependancy to another setupTime record record; therefore it doesn't go in the hold until
        'the other record has been received.  Since it comes first, it must sit in the pendingIDs section
        '(NOTE: DAP may mislabel this record as CONFREQ and the pendingID's will not show up correctly, 
        ' however the hold and lookup sections are correctly referenced.  If DAP is at fault for returning
        ' a confreq instead of a twc, you'll see a callrecord that never gets a start and end time because
        ' it can't match up the two loopback records)

        Dim conf As Object = ""
        Dim serv As Object

        newAccountCode = getAccountCode(currentLineArray(UBound(currentLineArray)))

        ' Fields missing from a short line leave conf or serv as an empty string.
        If UBound(currentLineArray) >= 6 Then 'Only take data if it exists
            conf = Lpad(Mid(currentLineArray(6), InStr(currentLineArray(6), ":") + 1), "0", 32)  'Strip everything to the left of : and pad to 32 digits.
        End If
        serv = ""
        If UBound(currentLineArray) > 7 Then ' For servicebridge when they come over from the context id
            serv = Lpad(Mid(currentLineArray(8), InStr(currentLineArray(8), ":") + 1), "0", 32)
        End If

        newConnectionIDs = removeDupsInString(conf & "," & serv)
        newPendingIDs = ""
        newStartTime = ""
        newEndTime = ""
        newUsedIDs = removeDupsInString(getTWCID(conf) + "," + getTWCID(serv))

        'If both IDs are in the holdIDs and the new IDs don't show up in the newIDs(ie - ignore if already in the list)

        Call lookUpAndMerge(conf)
        Call lookUpAndMerge(serv)
        Call addElementToHoldArray(getHoldFileString())

        ' The removal branch runs only when the list from idsToAdd splits into more than one
        ' element.
        If UBound(Split(idsToAdd(newUsedIDs, getTWCID(conf) & "," & getTWCID(serv) & ",callRec"), ",")) > 0 Then
            ' The Len checks skip removal when the field was absent and the ID is therefore empty.
            If isVSAPending(getTWCID(serv)) And Len(serv) > 0 Then
                Call lookUpAndRemoveVSAID(getTWCID(serv))
            End If
            If isVSAPending(getTWCID(conf)) And Len(conf) > 0 Then
                Call lookUpAndRemoveVSAID(getTWCID(conf))
            End If
        Else
            Call lookUpID(conf)
            ' Count -1 removes every occurrence, case-sensitively; mergeAndSort then rebuilds the
            ' pending list.
            newPendingIDs = mergeAndSort(Replace(newPendingIDs, getTWCID(conf), "", 1, -1, vbBinaryCompare), "")
            newPendingIDs = mergeAndSort(Replace(newPendingIDs, getTWCID(serv), "", 1, -1, vbBinaryCompare), "")
            Call addElementToHoldArray(getHoldFileString())

        End If
    End Sub


    Sub processNormalCall()
        'NOTE: callOrigin 1 would not be an associate record; callorigin 2 and 0's are so they're put into the common code at the bottom......
        Dim timeincrement As Object = 0
        ' "ConnectionId " is 13 characters, so the offset starts right after the label; the
        ' SetupTime, PeerAddress and DisconnectTime offsets follow the same rule.
        newConnectionIDs = Lpad(Mid(currentLineArray(1), InStr(currentLineArray(1), "ConnectionId ") + 13), "0", 32)
        ' The middle field stays empty, keeping the same three-part layout as the CXFER feature
        ' codes.
        newFeatureCodes = toStandardTime(Mid(currentLineArray(2), InStr(currentLineArray(2), "SetupTime ") + 10)) + "##" + Mid(currentLineArray(3), InStrRev(currentLineArray(3), "PeerAddress ") + 12)
        newPendingIDs = getTWCID(newConnectionIDs)
        ' When field 8 has no DisconnectTime but field 9 does, the line carries one extra field,
        ' so timeincrement shifts the disconnect and CallOrigin indexes by one.
        If InStr(currentLineArray(8), "DisconnectTime") = 0 And InStr(currentLineArray(9), "DisconnectTime") > 0 Then
            'Just making INCOMING OUTGOING calls twice as long as an incoming call with no answer....
            timeincrement = 1
        End If
        newStartTime = toStandardTime(Mid(currentLineArray(2), InStr(currentLineArray(2), "SetupTime ") + 10))
        newEndTime = toStandardTime(Mid(currentLineArray(8 + timeincrement), InStrRev(currentLineArray(8 + timeincrement), "DisconnectTime ") + 15))
        newUsedIDs = stripCommas(getTWCID(newConnectionIDs) & ", callRec")

        If currentLineArray(9 + timeincrement) = " CallOrigin 2" Then 'StartTime = EndTime because the callOrigin was INCOMING OUTGOING(weird on a few cases basically a transfer (TWC/CXFER/LVC)(they call answer the call and syslog might think they don't own the line yet but since DAP is using it to talk to the endpoint to tranfer it... it makes no sense but that's the case.. we ignore it since 10/6/09)
            'But not enough to make a BE_CallMaster reqest
            newStartTime = Left(newStartTime, InStr(newStartTime, ".")) + "000"
            'Therefore, "fake" the startTime for featureCodes and other call processes
            newFeatureCodes = Left(newStartTime, InStr(newFeatureCodes, ".")) + "000" + Mid(newFeatureCodes, InStr(newFeatureCodes, "#"))
        End If

        If lookUpAndMerge(newConnectionIDs) Then 'The associating matches are all the records that need to be merged....
            ' A matched record is written out only when nothing is pending, the feature codes hold
            ' more than one comma-separated entry and validateRecord passes; otherwise it is held.
            If newPendingIDs = "" And UBound(Split(newFeatureCodes, ",")) > 0 And validateRecord() Then 'This is a bit of a hack.  Unfortunately it will skip some of the lost calls but will catch the troublesome callorigins of 2.
                Call writeOutCurrentRecord(outputFile, False)
            Else
                Call addElementToHoldArray(getHoldFileString())
            End If
        Else
            Call addElementToHoldArray(getHoldFileString())
        End If

    End Sub

#End Region

#Region "Movement Functions"

    ''' <summary>
    ''' Both the old and new sets are reset so no field carries over into the next line.
    ''' </summary>
    Sub clearRecords()
        'Clear old and new records
        oldConnectionIDs = ""
        oldFeatureCodes = ""
        oldPendingIDs = ""
        oldStartTime = ""
        oldEndTime = ""
        oldUsedIDs = ""
        oldAccountCode = ""

        newConnectionIDs = ""
        newFeatureCodes = ""
        newPendingIDs = ""
        newStartTime = ""
        newEndTime = ""
        newUsedIDs = ""
        newAccountCode = ""
    End Sub

    Function getAccountCode(ByVal lastElement)
        If InStr(lastElement, "AccountCode:") > 0 Then
            ' Drops the first 12 characters, the length of "AccountCode:", so "AccountCode:4411"
            ' gives "4411".
            getAccountCode = Right(lastElement, Len(lastElement) - 12)
        Else
            getAccountCode = ""
        End If
    End Function

    Function holdFileToArray(ByVal sFilePathAndName)
        'Manipulated from common.vbs
        ' Purpose   : Reads a whole file into a array.
        ' Inputs    : sFilePathAndName - the full path file name.
        ' Outputs   : Array - Lines collection as array or empty if an error.

        Dim oFSO, oFil, File, strContents

        strContents = ""
        oFSO = CreateObject("Scripting.FileSystemObject")

        If (oFSO.FileExists(sFilePathAndName) = True) Then

            File = oFSO.getFile(sFilePathAndName)

            If (File.size > 0) Then
                ' Mode 1 opens the file for reading only.
                oFil = oFSO.OpenTextFile(sFilePathAndName, 1)
                strContents = oFil.ReadAll
                oFil.Close()
                oFil = Nothing
            End If

        End If

        oFSO = Nothing
        ' A missing or empty file gives a one-element array holding an empty string, and a
        ' trailing CRLF adds a final empty element.
        Return Split(strContents, vbCrLf)

    End Function


#End Region

End Class
