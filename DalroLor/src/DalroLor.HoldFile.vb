' Keeps a hold list of pipe-delimited call records (connection IDs, feature codes, pending IDs,
' used IDs, start time, end time, account code) and moves one record at a time between that list
' and the class's current-record fields. The lookups scan the list from the last entry back.
' lookUpID and lookUpAndRemoveVSAID clear the matched entry and load its fields, while isVSAFound,
' isBXVSAFound and isVSAPending only read it. getHoldFileString rebuilds a line from the current
' fields so the record can be put back, and writeHoldFile saves the list. Option Strict Off lets
' the Object-typed file and string calls bind late.
Option Strict Off
Option Explicit On

Partial Public Class DalroLor
	
    ''' <summary>
    ''' Destination passed to writeOutCurrentRecord when lookUpAndRemoveVSAID finishes a record.
    ''' </summary>
    Public outputFile As Object
	
    Public Function getHoldFileString() As Object
        ' The field order here is the order the lookups read back by index, 0 for connection IDs
        ' through 6 for account code, so changing it breaks the parsing of saved lines.
        getHoldFileString = newConnectionIDs + "|" + newFeatureCodes + "|" + newPendingIDs + "|" + newUsedIDs + "|" + newStartTime + "|" + newEndTime + "|" + newAccountCode
    End Function

    '' ****** THIS HANDLES ENTERING THE PENDING AND IN-SERVICE FILE ******
    ''==============================================================================================
    Private backupFile As Object, holdFileArray As Object
    '=========================================================
    Public Sub writeHoldFile(ByVal holdfile As Object)
        Dim strData As Object
        Dim ohold As Object
        ' CreateText replaces any existing file, so each call rewrites the whole list.
        ohold = IO.File.CreateText(holdfile)
        ohold.NewLine = vbCrLf
        For Each strData In holdFileArray
            ' Entries with fewer than five fields, including the empty ones left by a removal, are
            ' not written.
            If Len(strData) > 0 And (UBound(Split(strData, "|")) >= 4) Then
                ohold.WriteLine(Trim(strData))
            End If
        Next
        ohold.Close()
        ohold = Nothing
    End Sub
    '========================================================
    '' ****** THIS GETS AROUND MS ‘FILE GREATER THAN 2GB’ ISSUE  ******
    Public Sub appendTofile(ByVal backupFile As Object, ByVal strData As Object)
        Dim FSO, txtstrm
        FSO = CreateObject("Scripting.FileSystemObject")
        ' Mode 8 opens the file for appending, and True creates it if it is missing; Write adds no
        ' line break, so the caller must include any.
        txtstrm = FSO.OpenTextFile(backupFile, 8, True)
        txtstrm.Write(strData)
        txtstrm.Close()
        FSO = Nothing
        txtstrm = Nothing
    End Sub
    Public Sub deleteFile(ByVal filename As Object)
        Dim oFSO As Object
        oFSO = CreateObject("Scripting.FileSystemObject")
        ' A missing file is skipped instead of raising an error.
        If oFSO.FileExists(filename) Then
            oFSO.DeleteFile(filename)
        End If
        oFSO = Nothing
    End Sub

    Public Function lookUpID(ByVal id As Object) As Object
        Dim foundit As Object = False
        Dim iCounter As Object, currentRecordArray As Object
        'loop thru the array and look for connection id
        iCounter = UBound(holdFileArray)
        ' The scan stops at the first match from the end, so the newest matching record wins; the
        ' match is a substring test on the connection-ID field, and an empty id never matches.
        Do While iCounter >= 0 And foundit = False
            currentRecordArray = Split(holdFileArray(iCounter), "|")
            If UBound(currentRecordArray) > 0 Then 'only check in the 1st element of the array
                If InStr(currentRecordArray(0), id) And Len(id) > 0 Then
                    holdFileArray(iCounter) = ""
                    newConnectionIDs = currentRecordArray(0)
                    newFeatureCodes = currentRecordArray(1)
                    newPendingIDs = currentRecordArray(2)
                    newUsedIDs = currentRecordArray(3)
                    newStartTime = currentRecordArray(4)
                    newEndTime = currentRecordArray(5)
                    ' Without a seventh field, newAccountCode keeps whatever value it held before.
                    If UBound(currentRecordArray) >= 6 Then
                        newAccountCode = currentRecordArray(6)
                    End If
                    foundit = True
                    lookUpID = True '' Map is found becuse it exists in the array already
                End If
            Else
                lookUpID = False '' Map is NOT found
            End If
            iCounter = iCounter - 1
        Loop
        ' foundit alone decides the result here, so the assignments inside the loop do not.
        If foundit = True Then
            lookUpID = True
        Else
            lookUpID = False
        End If
    End Function

    Public Function isVSAFound(ByVal id As Object) As Object 'BX, VSA ids only
        Dim foundit As Object = False
        Dim iCounter As Object, currentRecordArray As Object
        'loop thru the array and look for connection id
        iCounter = UBound(holdFileArray)
        Do While iCounter >= 0 And foundit = False
            If Len(holdFileArray(iCounter)) > 0 Then
                currentRecordArray = Split(holdFileArray(iCounter), "|")
                ' Substring match on field 3, the used IDs; nothing in the list is changed.
                If Len(currentRecordArray(3)) > 0 And InStr(currentRecordArray(3), id) Then
                    foundit = True
                End If
            End If
            iCounter = iCounter - 1
        Loop
        Return foundit
    End Function


    Public Function isBXVSAFound(ByVal id As Object) As Object 'BX, VSA ids only
        Dim foundit As Object = False
        Dim iCounter As Object, currentRecordArray As Object, currentIDArray As Object, foundID As Object
        'loop thru the array and look for connection id
        iCounter = UBound(holdFileArray)
        ' The result stays an empty string unless a BX ID containing id is found, in which case it
        ' is that ID's text.
        isBXVSAFound = ""
        Do While iCounter >= 0 And foundit = False
            currentRecordArray = Split(holdFileArray(iCounter), "|")
            If Len(holdFileArray(iCounter)) > 0 And UBound(currentRecordArray) >= 2 Then
                If Len(currentRecordArray(2)) > 0 And InStr(currentRecordArray(2), id) Then
                    currentIDArray = Split(currentRecordArray(2), ",")
                    ' Every ID in the record is checked, so the last matching BX ID is returned; a
                    ' record that holds id without a BX ID leaves foundit False, and the scan
                    ' moves on.
                    For Each foundID In currentIDArray
                        If InStr(foundID, id) > 0 And Left(foundID, 2) = "BX" Then
                            isBXVSAFound = foundID
                            foundit = True
                        End If
                    Next
                End If
            End If
            iCounter = iCounter - 1
        Loop
    End Function

    Public Function isVSAPending(ByVal id As Object) As Object
        Dim foundit As Object = False
        Dim iCounter As Object, currentRecordArray As Object
        'loop thru the array and look for connection id
        iCounter = UBound(holdFileArray)
        Do While iCounter >= 0 And foundit = False
            If Len(holdFileArray(iCounter)) > 0 Then
                currentRecordArray = Split(holdFileArray(iCounter), "|")
                ' This is the same read-only scan as isVSAFound, but it runs on field 2, the
                ' pending IDs.
                If Len(currentRecordArray(2)) > 0 And InStr(currentRecordArray(2), id) Then
                    foundit = True
                End If
            End If
            iCounter = iCounter - 1
        Loop
        Return foundit
    End Function

    '' ****** THIS LOOKS UP CONNECT ID IN THE PENDING ARRAY LIST ******
    Public Function lookUpAndRemoveVSAID(ByVal id As Object) As Object 'BX, VSA ids only
        Dim foundit As Object = False
        Dim iCounter As Object, currentRecordArray As Object
        'loop thru the array and look for connection id
        iCounter = UBound(holdFileArray)
        ' The scan runs from the end of the list and stops at the first entry whose pending field
        ' holds the ID. That entry is cleared and its fields are kept.
        Do While iCounter >= 0 And foundit = False
            If Len(holdFileArray(iCounter)) > 0 Then
                currentRecordArray = Split(holdFileArray(iCounter), "|")
                ' Only a whole ID equal to the argument matches, so "F1" does not take "F12".
                If Len(currentRecordArray(2)) > 0 And InStr("," & currentRecordArray(2) & ",", "," & id & ",") Then
                    holdFileArray(iCounter) = ""
                    newConnectionIDs = currentRecordArray(0)
                    newFeatureCodes = currentRecordArray(1)
                    Dim idID As Object
                    newPendingIDs = ""
                    ' The pending list is rebuilt without id. For example, if the deduplicated
                    ' list is A1,A2 and id is A2, the loop builds ",A1" and sets foundit when it
                    ' reaches A2.
                    For Each idID In Split(removeDupsInString(currentRecordArray(2)), ",")
                        If id = idID Then
                            foundit = True
                        Else
                            newPendingIDs = newPendingIDs + "," + idID
                        End If
                    Next
                    ' Mid from position 2 cuts the leading comma, turning ",A1" into "A1".
                    If InStr(newPendingIDs, ",") = 1 Then
                        newPendingIDs = Mid(newPendingIDs, 2, Len(newPendingIDs))
                    End If
                    newUsedIDs = currentRecordArray(3)
                    newStartTime = currentRecordArray(4)
                    newEndTime = currentRecordArray(5)
                    newAccountCode = currentRecordArray(6)
                End If
            End If
            iCounter = iCounter - 1
        Loop
        ' While any pending ID remains, the updated record goes back into the hold list. With none
        ' left and the ID found, a record whose used IDs contain callRec and that passes
        ' validateRecord is written to outputFile, and any other record is put back.
        If Len(Replace(newPendingIDs, ",", "")) > 0 Then
            Call addElementToHoldArray(getHoldFileString())
        Else
            If foundit Then
                If (InStr(newUsedIDs, "callRec") > 0 And validateRecord()) Then
                    writeOutCurrentRecord(outputFile, False)
                Else
                    Call addElementToHoldArray(getHoldFileString())
                End If
            End If
        End If
        Return foundit
    End Function


    '' ****** SHOW CURRENT RECORD  ******
    Public Sub showCurrentRecord()
        ' The seven current-record fields are shown with labels, one per line, for inspection.
        MsgBox("CONNECTION IDS: " + newConnectionIDs + vbCrLf + "FEATURE CODES: " + newFeatureCodes + vbCrLf + "PENDING IDS: " + newPendingIDs + vbCrLf + "USED IDS: " + newUsedIDs + vbCrLf + "START TIME: " + newStartTime + vbCrLf + "END TIME: " + newEndTime + vbCrLf + "ACCOUNT CODE: " + newAccountCode, , "CURRENT RECORD")
    End Sub
    '' **********************************
	
    '' ****** SHOW HOLD ARRAY  ******
    Public Sub showHoldArray()
        Dim element, e As Object
        e = ""
        For Each element In holdFileArray
            ' Each entry is preceded by a line of asterisks, and cleared entries show as empty
            ' blocks.
            e = e + vbCrLf + "*************" + vbCrLf + element
        Next element
        MsgBox(e, , "HOLD ARRAY")
    End Sub
    '' **********************************
End Class
