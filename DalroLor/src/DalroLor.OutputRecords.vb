' Turns the current call record into an output line and either appends it to a text file or, when
' not writing, marks it done and queues it in holdFileArray. formatOutRecord reduces
' "start|end,entries|account" to the start and end, the first and last entry codes, the account
' code and a list of code#time changes. The methods read and update the object's new* fields,
' holdFileArray and lastTime. validateRecord separately judges whether newFeatureCodes holds
' enough distinct entries.
Partial Public Class DalroLor

    ''' <summary>
    ''' With actualWrite true, one formatted line is written to outFile. Otherwise newUsedIDs gets a
    ''' single "done" marker and the getHoldFileString text is queued through addElementToHoldArray.
    ''' </summary>
    Public Sub writeOutCurrentRecord(ByVal outFile, ByVal actualWrite)

        Dim frFilesystemObject, frF

        If (actualWrite) Then

            frFilesystemObject = CreateObject("Scripting.FileSystemObject")

            If (frFilesystemObject.FileExists(outFile)) Then
                ' In FileSystemObject, mode 8 opens the file for appending, so earlier lines are
                ' kept.
                frF = frFilesystemObject.OpenTextFile(outFile, 8, True)
            Else
                frF = frFilesystemObject.CreateTextFile(outFile)
            End If

            ' formatOutRecord depends on this layout: it cuts the account code at the last "|" and
            ' takes the start time from before the first "|".
            frF.WriteLine(formatOutRecord(newStartTime + "|" + newEndTime + "," + newFeatureCodes + "|" + newAccountCode))

            If debug Then MsgBox(newStartTime + "|" + newEndTime + "," + newFeatureCodes, , "WRITING TO OUTFILE")

            frF.Close()
            frFilesystemObject = Nothing
            frF = Nothing
        Else

            If (InStr(newUsedIDs, "done") <= 0) Then newUsedIDs = newUsedIDs & ",done"

            Me.addElementToHoldArray(Me.getHoldFileString)
            If debug Then MsgBox(newStartTime + "|" + newEndTime + "," + newFeatureCodes, , "FLAGGED FOR WRITTING")
        End If

    End Sub

    ''' <summary>
    ''' Returns True for three or more comma entries. For exactly two, it is True only when their
    ''' text from the last "#" onward differs, so "t1#x#A,t2#y#A" gives False. One entry gives
    ''' False.
    ''' </summary>
    Public Function validateRecord()
        Dim conFeatureArray
        Dim validRecord = False


        conFeatureArray = Split(newFeatureCodes, ",")

        If (UBound(conFeatureArray) >= 2) Then
            validRecord = True
        ElseIf (UBound(conFeatureArray) = 1) Then
            If (Mid(conFeatureArray(0), InStrRev(conFeatureArray(0), "#")) = Mid(conFeatureArray(1), InStrRev(conFeatureArray(1), "#"))) = False Then
                validRecord = True
            End If
        End If

        validateRecord = validRecord

    End Function

    Public Function formatOutRecord(ByVal outRecord)

        Dim tmpOutRecord
        Dim tmpFeatureCodePart
        Dim tmpListOfFeatureCodes
        Dim lastIndex
        Dim tmpTimeEndOfitem
        Dim lastFeatureCode
        Dim previousTime
        Dim lastEntryCode
        Dim previousCode
        Dim firstHash
        Dim lastHash
        Dim counter
        Dim uniqueFeatureCodes
        Dim featureItem
        Dim itemCode
        Dim itemTime
        Dim outStr
        Dim entryFields


        ' The account code after the last "|" is cut off, and the rest reads
        ' "start|end,entry,entry...".
        outRecord = Mid(outRecord, 1, InStrRev(outRecord, "|") - 1)

        outStr = ""


        tmpListOfFeatureCodes = Split(outRecord, ",")
        lastIndex = UBound(tmpListOfFeatureCodes)
        ' With no comma, there are no entries and the result is an empty string.
        If (lastIndex > 0) Then
            firstHash = InStr(tmpListOfFeatureCodes(1), "#")
            lastHash = InStrRev(tmpListOfFeatureCodes(1), "#")
            ' The record's start time is the starting timestamp for codes reported before any
            ' change.
            tmpTimeEndOfitem = Left(tmpListOfFeatureCodes(0), InStr(tmpListOfFeatureCodes(0), "|") - 1)
            ' Entries are read as "time#code1#code2". For "t##B" the hashes are adjacent, so the
            ' first code is "B". For "t#A#B" the first code is "A", and "B#start" seeds the list.
            If (firstHash = lastHash - 1) Then
                tmpFeatureCodePart = Right(tmpListOfFeatureCodes(1), Len(tmpListOfFeatureCodes(1)) - lastHash)
            Else
                tmpFeatureCodePart = Mid(tmpListOfFeatureCodes(1), firstHash + 1, lastHash - firstHash - 1)
                outStr = Right(tmpListOfFeatureCodes(1), Len(tmpListOfFeatureCodes(1)) - lastHash) & "#" & tmpTimeEndOfitem
            End If
            lastFeatureCode = Right(tmpListOfFeatureCodes(1), Len(tmpListOfFeatureCodes(1)) - lastHash)
            firstHash = InStr(tmpListOfFeatureCodes(lastIndex), "#")
            lastHash = InStrRev(tmpListOfFeatureCodes(lastIndex), "#")
            ' lastEntryCode is the text after the last "#" of the final entry.
            lastEntryCode = Right(tmpListOfFeatureCodes(lastIndex), Len(tmpListOfFeatureCodes(lastIndex)) - lastHash)
            ' Each later entry needs at least two "#" characters. code1 is listed with the time of
            ' the last change, and code2 with its own time. Empty codes, the first code and the
            ' current code are skipped. A listed code2 becomes the current code and time.
            For counter = 2 To lastIndex
                entryFields = Split(tmpListOfFeatureCodes(counter), "#")

                If (Len(entryFields(1)) > 0 And entryFields(1) <> lastFeatureCode) And (entryFields(1) <> tmpFeatureCodePart) Then
                    outStr = outStr & "," & entryFields(1) & "#" & tmpTimeEndOfitem
                End If

                If (Len(entryFields(2)) > 0 And entryFields(2) <> lastFeatureCode) And (entryFields(2) <> tmpFeatureCodePart) Then
                    outStr = outStr & "," & entryFields(2) & "#" & entryFields(0)
                    lastFeatureCode = entryFields(2)
                    tmpTimeEndOfitem = entryFields(0)
                End If
            Next


            outStr = stripCommas(outStr)


            previousTime = ""
            previousCode = ""

            ' The second pass drops consecutive repeats of a code. It also drops items whose time
            ' equals the previous item's time when that code already appears before the time in
            ' the built list.
            uniqueFeatureCodes = Split(outStr, ",")

            outStr = ""

            For Each featureItem In uniqueFeatureCodes
                If (Len(featureItem) > 0 And InStr(featureItem, "#") > 1) Then
                    itemTime = Mid(featureItem, InStr(featureItem, "#") + 1)
                    itemCode = Left(featureItem, InStr(featureItem, "#") - 1)
                    ' An item sharing the previous item's time is dropped if its code already
                    ' appears in outStr. A code equal to the last appended code is also dropped.
                    If (previousTime = itemTime) And (InStr(Left(outStr, InStr(outStr, itemTime)), itemCode & "#") > 0) Then
                    Else

                        If (previousCode = itemCode) Then
                        Else
                            outStr = outStr & "," & featureItem
                            previousCode = itemCode
                        End If
                    End If
                    previousTime = itemTime
                End If
            Next



            outStr = stripCommas(outStr)

            ' Example result: "s|e,A,C*acct*B#s,C#t3".
            tmpOutRecord = tmpListOfFeatureCodes(0) & "," & tmpFeatureCodePart & "," & lastEntryCode & "*" & newAccountCode & "*" & outStr


            ' Every occurrence of "anonymous" is removed from the whole line, not only from the
            ' account field.
            tmpOutRecord = Replace(tmpOutRecord, "anonymous", "")
        Else
            tmpOutRecord = ""
        End If


        formatOutRecord = tmpOutRecord

    End Function

    ''' <summary>
    ''' A line containing "|" must have at least six fields. When its sixth field is a date once the
    ''' fraction is stripped, lastTime is set to that value.
    ''' </summary>
    Public Sub addElementToHoldArray(ByVal newLine)
        Dim newLineArray

        newLineArray = Split(newLine, "|")

        If (UBound(newLineArray) > 0) Then
            If (IsDate(Me.stripSecondsFraction(newLineArray(5)))) Then
                Me.lastTime = Me.stripSecondsFraction(newLineArray(5))
            End If
        End If
        ' The array grows by one slot on every call, and ReDim Preserve keeps the earlier lines.
        ReDim Preserve holdFileArray(UBound(holdFileArray) + 1)

        holdFileArray(UBound(holdFileArray)) = newLine

    End Sub

    ''' <summary>
    ''' Cuts at the last ".", so "10:15:30.250" becomes "10:15:30". A dotted date such as
    ''' "01.02.2020" would also be cut, to "01.02".
    ''' </summary>
    Public Function stripSecondsFraction(ByVal dateTime)
        Dim result


        If (InStrRev(dateTime, ".") > 0) Then
            result = Left(dateTime, InStrRev(dateTime, ".") - 1)
        Else
            result = dateTime
        End If

        stripSecondsFraction = result
    End Function
End Class
