Partial Public Class DalroLor
    ''' <summary>
    ''' Shared state: each process routine sets these before building its hold entry, and the else
    ''' branches build one from whatever values they currently hold.
    ''' </summary>
    Dim currentLineArray As Object
#Region "BXFERS"
    'BXFER USETIME
    ''' <summary>
    ''' Processes a BXFER line and adds entry into HoldArray
    ''' </summary>
    ''' <param name="pendingTWC">and array entry from the PendingTWCArray</param>
    Sub processBXFER(pendingTWC)
        Dim BXticketID
        Dim BGticketID
        Dim newPeer As Object
        newPeer = ""

        ' The account code is always read from the last field of the line, whatever the line's
        ' length.
        newAccountCode = getAccountCode(currentLineArray(UBound(currentLineArray))) 'To get the account code
        ' Fields missing from a short line are read as empty.
        If UBound(currentLineArray) < 11 Then ReDim Preserve currentLineArray(11)
        ' Takes the text after the first colon; if there is no colon, InStr gives 0 and the whole
        ' field is kept. For example, "5:ABC" gives "ABC", padded to 32 with "0".
        BXticketID = Lpad(Mid(currentLineArray(5), InStr(currentLineArray(5), ":") + 1), "0", 32)

        'not all BXFERS that fail have the far side BG
        BGticketID = getBGUIDfromTWC(pendingTWC)
        ' The field 12 fallback is used only when the TWC entry yields no BG ID and the line has
        ' at least 13 fields.
        If UBound(currentLineArray) >= 12 And BGticketID = "" Then
            BGticketID = Lpad(Mid(currentLineArray(12), InStr(currentLineArray(12), ":") + 1), "0", 32)
        End If

        newPeer = isBXVSAFound(BXticketID)
        ' If the BX ticket finds no peer, the BG ticket is tried next.
        If Len(newPeer) < 1 Then newPeer = isBXVSAFound(BGticketID)
        If Len(newPeer) < 1 Then
            'add the BXfer to pending 
            newConnectionIDs = removeDupsInString(BXticketID & "," & BGticketID)
            newStartTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            ' The end time is taken from the same field as the start time, so a new entry starts
            ' with zero duration.
            newEndTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))

            ' Layout is start#field9#field11. For example, start T with "x" and "y" gives "T#x#y".
            newFeatureCodes = newStartTime + "#" + Mid(currentLineArray(9), InStr(currentLineArray(9), ":") + 1) + "#" + Mid(currentLineArray(11), InStr(currentLineArray(11), ":") + 1)

            ' The pending key joins both sides, "BX" & BX & "-" & BG, followed by the TWC IDs of
            ' the connection.
            newPendingIDs = "BX" + BXticketID + "-" + BGticketID + "," + getTWCID(newConnectionIDs)

            newUsedIDs = BXticketID + "," + getTWCID(newConnectionIDs)
            lookUpAndMerge(BXticketID)
            lookUpAndMerge(BGticketID)
            addElementToHoldArray(getHoldFileString)
        Else 'it is the usual type of BXFER and assume, but is really linked to the first line

            ' The BG ID is looked up before the merges, and this branch assigns none of the new*
            ' fields itself.
            lookUpID(BGticketID)
            lookUpAndMerge(BXticketID)
            lookUpAndMerge(BGticketID)
            addElementToHoldArray(getHoldFileString)
            lookUpAndRemoveVSAID(newPeer)
        End If
    End Sub
#End Region
#Region "CFBLY"
    'CFBLY USETIME
    'Processes Lines that are barged on a port that does not exist on the switch.. 
    ''' <summary>
    ''' Processes a CFBLY line according to the info in the PendingTWCArray
    ''' </summary>
    ''' <param name="pendingTWC">an array entry from the PendingTWCArray</param>
    Sub processCFBY(ByVal pendingTWC As Object)
        Dim vsaID
        Dim BGTicketID
        Dim BYTicketID

        newAccountCode = getAccountCode(currentLineArray(UBound(currentLineArray)))
        ' Fields missing from a short line are read as empty.
        If UBound(currentLineArray) < 10 Then ReDim Preserve currentLineArray(10)
        ' The BY ID is kept unpadded, unlike the 32-wide VSA and BG IDs.
        BYTicketID = Mid(currentLineArray(3), InStr(currentLineArray(3), ":") + 1)
        VSAID = Lpad(Mid(currentLineArray(4), InStr(currentLineArray(4), ":") + 1), "0", 32)

        'not all BXFERS that fail have the far side BG
        BGTicketID = getBGUIDfromTWC(pendingTWC)
        If UBound(currentLineArray) >= 12 And BGTicketID = "" Then
            BGTicketID = Lpad(Mid(currentLineArray(12), InStr(currentLineArray(12), ":") + 1), "0", 32)
        End If

        If isVSAFound(BYTicketID) = False Then
            newConnectionIDs = removeDupsInString(VSAID & "," & BGTicketID)
            newStartTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            newEndTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            newFeatureCodes = newStartTime + "#" + Mid(currentLineArray(8), InStr(currentLineArray(8), ":") + 1) _
                          + "#" + Mid(currentLineArray(10), InStr(currentLineArray(10), ":") + 1)
            ' CFBLY leaves nothing pending; CFNA instead keeps the far side's TWC ID pending.
            newPendingIDs = ""

            newUsedIDs = BYTicketID + "," + getTWCID(newConnectionIDs)
            lookUpAndMerge(VSAID) 'look for the connection, poorly named-- The VSA ID goes with the near side and the connection ID
            lookUpAndMerge(BGTicketID) 'look for the far side of the call, required

            addElementToHoldArray(getHoldFileString)
        Else 'it is the usual type of BXFER and assume, but is really linked to the first line
            lookUpAndMerge(VSAID)
            lookUpAndMerge(BGTicketID)

            addElementToHoldArray(getHoldFileString)
        End If
    End Sub
#End Region
#Region "CFNA"
    'Checked 4/6/2011
    'CFNA USETIME
    ''' <summary>
    ''' Processes a CFNA line according to the info in an entry in the pendingTWCArray
    ''' </summary>
    ''' <param name="pendingTWC">and array entry from the PendingTWCArray</param>
    Sub processCFNA(ByVal pendingTWC As Object)
        Dim vsaID
        Dim BGTicketID
        Dim BYTicketID

        newAccountCode = getAccountCode(currentLineArray(UBound(currentLineArray)))
        ' Fields missing from a short line are read as empty.
        If UBound(currentLineArray) < 10 Then ReDim Preserve currentLineArray(10)

        BYTicketID = Mid(currentLineArray(3), InStr(currentLineArray(3), ":") + 1)
        VSAID = Lpad(Mid(currentLineArray(4), InStr(currentLineArray(4), ":") + 1), "0", 32)

        'not all BXFERS that fail have the far side BG
        BGTicketID = getBGUIDfromTWC(pendingTWC)
        If UBound(currentLineArray) >= 12 And BGTicketID = "" Then
            BGTicketID = Lpad(Mid(currentLineArray(12), InStr(currentLineArray(12), ":") + 1), "0", 32)
        End If

        If isVSAFound(BYTicketID) = False Then
            newConnectionIDs = removeDupsInString(VSAID & "," & BGTicketID)
            newStartTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            newEndTime = toStandardTime(Mid(currentLineArray(1), InStr(currentLineArray(1), ":") + 1))
            newFeatureCodes = newStartTime + "#" + Mid(currentLineArray(8), InStr(currentLineArray(8), ":") + 1) _
                          + "#" + Mid(currentLineArray(10), InStr(currentLineArray(10), ":") + 1)

            newPendingIDs = getTWCID(BGTicketID)

            newUsedIDs = BYTicketID + "," + getTWCID(newConnectionIDs)

            lookUpAndMerge(VSAID) 'looking for the trunk lines

            'Only merging the far side "BG" ID
            lookUpAndMerge(BGTicketID)

            addElementToHoldArray(getHoldFileString)
        Else 'it is the usual type of BXFER and assume, but is really linked to the first line
            lookUpAndMerge(VSAID)

            lookUpAndMerge(BGTicketID)
            addElementToHoldArray(getHoldFileString)
        End If
    End Sub

#End Region


End Class
