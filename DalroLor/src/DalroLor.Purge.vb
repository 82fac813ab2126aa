Imports System.IO

Partial Public Class DalroLor

   Public Function Lpad(arg, padchr, length)
      Dim count = 1
      ' If the trimmed arg already has length characters, the loop never runs and arg comes back
      ' untrimmed.
      Dim padUntil = length - Len(Trim(arg))
      While (count <= padUntil)
        arg = padchr & Trim(arg)
        count = count + 1
      End While
      Return arg
   End Function

   Function getTWCID(ids) 
      Dim currVal = ""
      Dim idArray
      idArray = Split(ids,",")
      For Each i in idArray
         If Len(i)>0 Then
           ' Empty entries are skipped, so "1,,2" becomes "TWC1,TWC2".
           currVal = currVal + "," + "TWC" + i
         Else
         End If
      Next
      currval = stripCommas(currval)
      Return currVal
   End Function

   Function stripCommas(csvString)
     If Left(csvString,1) = ",": csvString = Mid(csvString,2): End if
     If Right(csvString,1) = ",": csvString = Mid(csvString,1,Len(csvString)-1): End If
     Return csvstring
   End Function

Sub purgeHoldArray(targetDate, dateThreshold)
    Dim holdSnapshot
    holdSnapshot  = holdFileArray
    Dim writeOutList = ""
    Dim inTargetDate = False
    Dim ageInHours = 23999976
    Dim selectedElementArray 
    
    
    ReDim holdFileArray(0)    
     
    For Each i in holdSnapshot
        selectedElementArray = Split(i,"|")
   
        If UBound(selectedElementArray)>4 AND inTargetDate = False then
          ' A record without a valid date keeps the age of the record before it.
          If IsDate(stripSecondsFraction(selectedElementArray(5))) AND Len(targetDate)>0 Then
            ageInHours = DateDiff("h",stripSecondsFraction(selectedElementArray(5)),targetDate)
          Else
          End If

          ' The dateThreshold is in days and ageInHours is in hours, so a threshold of 2 means 48
          ' hours. The age test also needs at least two IDs in field 0 and three in field 1.
          If UBound(Split(selectedElementArray(0),",")) >= 1 AND UBound(Split(selectedElementArray(1),",")) >= 2 AND ageInHours >= (dateThreshold * 24) Then 
            writeOutList = writeOutList + vbcrlf + i
          Else
              ' Done records are written out here only when old too; a younger one is kept below.
              If InStr(selectedElementArray(3),"done") > 0 AND ageInHours >= (dateThreshold * 24) Then
                  writeOutList = writeOutList + vbcrlf + i
              End If
          End If

          If ageInHours < (dateThreshold * 24) Then
              For Each k in Split(writeOutList,vbcrlf)
                 addElementToHoldArray(k)
                 clearRecords()
                 Dim tempArray
                 tempArray = Split(Split(k,"|")(0),",")
                 lookUpID(tempArray(0))
                 If Len(newConnectionIDs)>10 Then
                   writeOutCurrentRecord(outputFile,True)    
                 End If
               Next
             inTargetDate = True
          End If
        End If
 
        ' Records are taken in order. Once the first record younger than the threshold is reached,
        ' it and every later non-empty record are kept without further checks.
        If Len(i)>0 AND inTargetDate = True Then
          addElementToHoldArray(i)
        End If
      
    Next

    ' If no record was added back, the snapshot is restored so a purge never empties the hold
    ' array.
    If Ubound(holdFileArray)= 0 Then
      ReDim holdFileArray(UBound(holdSnapshot))
      holdFileArray = holdSnapshot    
    End If
 
End Sub

Sub removeBlanksFromHoldArray()
  
 Dim myHoldArray
 myHoldArray    = holdFileArray
 ReDim holdFileArray(0)    
 
' --- Lets go through the array like last time...
 
 For Each i in myHoldArray
   If Len(i)>0 then addElementToHoldArray(i)
 Next
    
End Sub

Sub writeOutDoneHeldRecords()
  
 Dim myHoldArray
 myHoldArray    = holdFileArray
 Dim myRow    
 ReDim holdFileArray(0)   
 Dim tempArray
 
 For Each i in myHoldArray
   myRow = Split(i,"|")
   ' Records with fewer than six fields are dropped here.
   If Ubound(myRow) > 4 Then
     If InStr(myRow(3),"done") > 0 Then
        addElementToHoldArray(i)
        clearRecords()
        tempArray = Split(Split(i,"|")(0),",")
        lookUpID(tempArray(0))
        writeOutCurrentRecord(outputFile,True)
     Else
       If Len(i) > 0 Then addElementToHoldArray(i)
     End If
   End If
 Next    
End Sub

Function getBGUIDfromTWC(pendingTWC)
  Dim pendingBGUID = ""
  
  If Len(pendingTWC) > 0 Then
    Dim tempArray
    tempArray = Split(pendingTWC, ",")
    If UBound(tempArray) > 5 Then
      If Left(tempArray(6),5) = "fcid:" Then
        pendingBGUID = Mid(tempArray(6),6)
        ' The text after "fcid:" in the seventh field is padded with zeros to 32 characters, so
        ' "fcid:ab12" gives 28 zeros and then "ab12".
        pendingBGUID = Lpad(pendingBGUID,"0",32) 
      End If
    End If
  End If
 Return pendingBGUID
End Function

Sub renameAndAppend(sourceFile, destFile)
    Try
        ' --- If the source exists and the target file does not...
        ' --- Then rename the source to the target
        Dim sourceFileInfo As New FileInfo(sourceFile)
        Dim destFileInfo As New FileInfo(destFile)
    
        If sourceFileInfo.Exists = True And destFileInfo.Exists = False Then
            File.Move(sourceFile, destFile)
        ElseIf sourceFileInfo.Exists = True And destFileInfo.Exists = True Then
            ' The temp name is relative to the working directory and is deleted first so that
            ' MoveTo does not fail.
            File.Delete("seldarel_temp_xyz.txt")
            sourceFileInfo.MoveTo("seldarel_temp_xyz.txt")
            Dim content = File.ReadAllText("seldarel_temp_xyz.txt")

            ' --- file.append was tossing a file locking error first time thru after copy... So do it this way instead
            File.AppendAllText(destFile, vbcrlf & content)

            File.Delete("seldarel_temp_xyz.txt")
            File.Delete(sourceFile)
                      
        Else
            ' --- Source file doesn't exist...
        End If
    Catch ex As FileNotFoundException
        ' --- Fail silently, assuming this is some type of tmp file that just isn't always present and go on to the next one
    Catch ex As Exception
        MsgBox(ex.Message, , "Error Reading File")
    End Try
End Sub

End Class
