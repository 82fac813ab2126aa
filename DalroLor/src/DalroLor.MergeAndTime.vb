Option Explicit On
Partial Public Class DalroLor

    'used by lookupAndMerge
    Dim oldConnectionIDs, oldFeatureCodes, oldPendingIDs, oldStartTime, oldEndTime, _
    oldUsedIDs, oldAccountCode

    'used bylookupAndMerge
    Dim newConnectionIDs, newFeatureCodes, newPendingIDs, newStartTime, newEndTime, _
    newUsedIDs, newAccountCode


#Region "Lookup and Merge Text"

    ''' <summary>
    ''' Copies the current record into the old fields first. When there is no merge, those values
    ''' are copied back, so the only change is adding id to the connection IDs. Returns True only
    ''' when a merge happened.
    ''' </summary>
    Function lookUpAndMerge(ByVal id)
        'copys new variables to old variables
        oldConnectionIDs = newConnectionIDs
        oldFeatureCodes = newFeatureCodes
        oldPendingIDs = newPendingIDs
        oldStartTime = newStartTime
        oldEndTime = newEndTime
        oldUsedIDs = newUsedIDs
        oldAccountCode = newAccountCode

        'test for blank id and check/merge cases
        If Len(id) > 0 And lookUpID(id) = True Then
            'for merge cases
            newConnectionIDs = mergeAndSort(newConnectionIDs, oldConnectionIDs)
            newFeatureCodes = mergeAndSort(newFeatureCodes, oldFeatureCodes)

            ' The newer account code wins unless it is empty.
            If Len(newAccountCode) <= 0 Then newAccountCode = oldAccountCode

            Dim addedPendingIDs
            ' Old pending IDs carry over only if they are not already among the new used IDs.
            addedPendingIDs = idsToAdd(oldPendingIDs, newUsedIDs)

            If Len(addedPendingIDs) > 0 Then
                newPendingIDs = stripCommas(newPendingIDs + "," + addedPendingIDs)
            End If

            newUsedIDs = mergeAndSort(newUsedIDs, oldUsedIDs)

            Dim result_min
            result_min = SELDARELTimeCompare(oldStartTime, newStartTime)
            ' Result 2 means the old start is earlier, so the earliest start is kept. A new start
            ' under 5 characters counts as missing.
            If (result_min = 2 And Len(oldStartTime) > 0) Or Len(newStartTime) < 5 Then newStartTime = oldStartTime

            ' Result 1 means the old end is later, so the latest end is kept.
            If SELDARELTimeCompare(oldEndTime, newEndTime) = 1 And Len(oldEndTime) > 0 Then newEndTime = oldEndTime

            'reports that the merge was made
            Return True
        Else
            'if id is unique move oldmexs to new current marks
            newConnectionIDs = removeDupsInString(oldConnectionIDs & "," & id)
            newFeatureCodes = oldFeatureCodes
            newPendingIDs = oldPendingIDs
            newStartTime = oldStartTime
            newEndTime = oldEndTime
            newUsedIDs = oldUsedIDs
            newAccountCode = oldAccountCode

            'reports no merge
            Return False
        End If


    End Function

    '=============================================

    Function idsToAdd(ByVal newIds, ByVal alreadyProcessedIDs)
        'check is an id from newIds is already Id in allreadyProssed and remove them
        newIds = removeDupsInString(newIds)
        alreadyProcessedIDs = removeDupsInString(alreadyProcessedIDs)

        Dim newIdsArray, newId, newProcesedId
        ' Returns the entries of newIds that are not in alreadyProcessedIDs, in first-seen order
        ' and without duplicates. For example, "3,1,3" against "1" gives "3".
        newIdsArray = Split(newIds, ",")
        Dim alreadyFound
        newIds = ""

        For Each newId In newIdsArray
            alreadyFound = False
            For Each newProcesedId In Split(alreadyProcessedIDs, ",")
                If newId = newProcesedId Then
                    alreadyFound = True
                End If
            Next
            If alreadyFound = False Then
                newIds = newIds + "," + newId
            End If
        Next

        'remove the starting comma
        If Left(newIds, 1) = "," Then
            newIds = Mid(newIds, 2)
        End If

        Return newIds
    End Function


    '=============================================


    Function SELDARELTimeCompare(ByVal time1, ByVal time2)
        'Function to compare 2 strings that are formated in the SELDAREL time format

        'return values:
        'return 0 = time1 = time2
        'return 2 = time1 < time2
        'return 1 = time1 > time2

        If IsDate(stripSecondsFraction(time1)) And IsDate(stripSecondsFraction(time2)) Then
            'compare time if times are normal dates
            Dim answer
            ' This is positive when time2 is later. For example, 10:00:05 against 10:00:07 gives
            ' 2, so time1 ranks earlier and the result is 2.
            answer = DateDiff("s", stripSecondsFraction(time1), stripSecondsFraction(time2))
            If answer = 0 Then
                'returns time differance in miniseconds to differentate if times'
                If Right(time1, 3) < Right(time2, 3) Then Return 2
                If Right(time1, 3) > Right(time2, 3) Then Return 1
                Return 0
            ElseIf answer > 0 Then
                Return 2
            Else
                Return 1
            End If
        Else
            'compare time if it is not a datetime
            If IsDate(stripSecondsFraction(time1)) Then
                ' A parseable time ranks after an unparseable one, and two unparseable times
                ' compare equal.
                Return 1
            ElseIf IsDate(stripSecondsFraction(time2)) Then
                Return 2
            End If
            Return 0
        End If

    End Function

    '=============================================

    Function mergeAndSort(ByVal csvString1, ByVal csvString2)
        Dim stringArray, i, j, k, newString
        Dim newString2
        k = 0

        'merge the two string and remove dupblicate values
        newString = removeDupsInString(csvString1 + "," + csvString2)
        'split the string into array
        stringArray = Split(newString, ",")

        'bubble sort the array
        For i = 0 To UBound(stringArray)
            For j = i + 1 To UBound(stringArray)
                ' The first 19 characters cover "MM/DD/YYYY HH:MM:SS", and 23 add ".mmm", which
                ' matches the output of toStandardTime.
                If IsDate(Left(stringArray(j), 19)) And IsDate(Left(stringArray(i), 19)) Then
                    If SELDARELTimeCompare(Left(stringArray(i), 23), Left(stringArray(j), 23)) = 1 Then
                        k = stringArray(j)
                        stringArray(j) = stringArray(i)
                        stringArray(i) = k
                    End If
                Else
                    ' Non-date entries compare as text, so "10" sorts before "9". Pairs that mix a
                    ' date and a non-date also fall here.
                    If stringArray(j) <= stringArray(i) Then
                        k = stringArray(j)
                        stringArray(j) = stringArray(i)
                        stringArray(i) = k
                    End If

                End If
            Next
        Next

        newString2 = ""
        For Each entry In stringArray
            ' A blank entry, as from an empty input list, sorts to the front and is dropped here
            ' because newString2 is still empty.
            If newString2 = "" Then
                newString2 = entry
            Else
                newString2 = newString2 + "," + entry
            End If
        Next
        Return newString2
    End Function

    '*********************************************

    Function removeDupsInString(ByVal sList)
        Dim sArray
        'remove dupy items in csv string
        Dim newStr
        newStr = ""

        sArray = Split(sList, ",")

        Dim n1
        n1 = UBound(sArray)

        For i = 0 To n1
            ' Searching with a comma on both sides stops "1" from matching inside "12", so
            ' "12,1,12" becomes "12,1".
            If InStr("," & newStr, "," & sArray(i) & ",") <= 0 Then
                newStr = newStr & sArray(i) & ","
            End If
        Next

        'removie last comma
        Dim newString

        newString = ""
        If Right(newStr, 1) = "," Then
            newString = Left(newStr, Len(newStr) - 1)
        End If
        Return newString
    End Function


#End Region

#Region "Time format functions"

    Function toStandardTime(ByVal sTime)
        Dim hr, min, sec, milsec, newTime, mon, day, monthName, year

        newTime = ""
        hr = ""
        min = ""
        sec = ""
        milsec = ""
        day = ""
        monthName = ""
        mon = ""
        year = ""


        ' A leading "." or "*" marker is stripped, unless it is the only character.
        If (Left(sTime, 1) = "." Or Left(sTime, 1) = "*") And Len(sTime) > 1 Then sTime = Mid(sTime, 2) 'remove signs

        If InStr(sTime, "/") = 3 Then 'SELDAREL Time format: MM/DD/YYYY HH:MM:SS.SSS
            ' Characters 1-2 are the month, which goes through the month lookup, 4-5 the day,
            ' 7-10 the year, 12-13 the hour, 15-16 the minutes, 18-19 the seconds and 21-23 the
            ' milliseconds.
            monthName = Lpad(Mid(sTime, 1, 2), "0", 2)
            day = Lpad(Mid(sTime, 4, 2), "0", 2)
            year = Mid(sTime, 7, 4)
            hr = Lpad(Mid(sTime, 12, 2), "0", 2)
            min = Lpad(Mid(sTime, 15, 2), "0", 2)
            sec = Lpad(Mid(sTime, 18, 2), "0", 2)
            milsec = Lpad(Mid(sTime, 21, 3), "0", 3)
        ElseIf InStr(sTime, ":") = 3 Then 'Need to parse the format of output "DDD MMM  1 11:54:27.592 EDT 2012 CDT" DEFAULT OUTPUT FORMAT

            'get time zone and year
            year = Right(sTime, 4)
            ' Drops the space and the four-digit year.
            sTime = Mid(sTime, 1, Len(sTime) - 5)

            'get day
            day = Lpad(Right(sTime, 2), "0", 2)
            ' A single-digit day read as " 1" becomes "01".
            day = Replace(day, " ", "0")

            'get month
            ' RTrim drops the second space before a padded single-digit day.
            sTime = RTrim(Mid(sTime, 1, InStrRev(sTime, " ") - 1))
            ' The last three characters before the day are taken as the month abbreviation.
            monthName = Right(sTime, 3)

            'get hours, minutes, seconds and milliseconds
            hr = Lpad(Mid(sTime, 1, 2), "0", 2)
            min = Lpad(Mid(sTime, 4, 2), "0", 2)
            sec = Lpad(Mid(sTime, 7, 2), "0", 2)
            milsec = Lpad(Mid(sTime, 10, 3), "0", 3)

        End If


        'convert month into number
        Select Case monthName
            Case "Jan"
                mon = "01"
            Case "Feb"
                mon = "02"
            Case "Mar"
                mon = "03"
            Case "Apr"
                mon = "04"
            Case "May"
                mon = "05"
            Case "Jun"
                mon = "06"
            Case "Jul"
                mon = "07"
            Case "Aug"
                mon = "08"
            Case "Sep"
                mon = "09"
            Case "Oct"
                mon = "10"
            Case "Nov"
                mon = "11"
            Case "Dec"
                mon = "12"
            Case Else
                ' Text that matches no month name, such as a numeric month, passes through
                ' unchanged.
                mon = monthName
        End Select

        ' Gives "MM/DD/YYYY HH:MM:SS.mmm" when every field is filled. Input that matches neither
        ' branch yields "// ::.".
        newTime = mon & "/" & day & "/" & year & " " & hr & ":" & min & ":" & sec & "." & milsec

        Return newTime
    End Function

#End Region

End Class
