' Turns one comma-separated RADIUS voice accounting record into syslog-style VOIPAAA text.
' radiusToSyslog hands the record to QuoteSplit, which parses it into fields with quote-aware
' comma splitting. It then reads fixed field positions and chooses the output by the feature ID in
' field 112. TWC produces a call-history line plus a feature-history line, the other five
' supported features produce one feature-history line, and anything else yields an empty string.
Imports System.IO

Partial Public Class DalroLor
    
    Public Delegate Sub ParseCompleteEventHandler()
    Public Delegate Sub updateProgressBarEventHandler(ByVal value As Integer)

    ''' <summary>
    ''' Returns "" for records with 119 or fewer fields, records whose field 4 contains "0 0 0 0",
    ''' records other than TWC with fewer than 124 fields, and feature IDs other than TWC, CXFER,
    ''' CFNA, BXFER, CFBY and CFA.
    ''' </summary>
    Function radiusToSyslog(ByVal radiusString As String) As Object

        ' temp starts as "", so a record with 119 or fewer fields falls through to the final
        ' Return with an empty result.
        Dim temp As Object = ""
        Dim voiceArray

        ' A parse failure comes back as a one-element array, so UBound is 0 and the result is "".
        voiceArray = QuoteSplit(radiusString)

        '   Shift indicies up 1 due to leading comma

        If UBound(voiceArray) > 118 Then
            ' InStr returns 0 when the text is absent. Field 4 also becomes ConnectionId and fcid
            ' in the output.
            If InStr(voiceArray(4), "0 0 0 0") = 0 Then
                Dim connID
                Dim callOrigin
                Dim connectTime
                Dim peerAddress
                ' Field 113 is used only when it has at least 20 characters; a 16-character value
                ' falls back to field 7. Only the features other than TWC print connID.
                If Len(voiceArray(113)) >= 20 Then
                    connID = voiceArray(113)
                Else
                    connID = voiceArray(7)
                End If
                Dim featID = voiceArray(112)
                If featID = "TWC" Then
                    callOrigin = 2
                    ' CallOrigin is 2 by default. For example, an 8-character field 8 sets it to
                    ' 1, and so does field 13 equal to "originate".
                    If Len(voiceArray(8)) > 5 Or voiceArray(13) = "originate" Then
                        callOrigin = 1
                    End If
                    peerAddress = voiceArray(5)
                    ' Quote marks are removed before the length test, so a value made only of
                    ' quotes counts as empty. The address then comes from field 21 for origin 2
                    ' and field 22 for origin 1.
                    If Len(Replace(peerAddress, Chr(34), "")) = 0 Then
                        If callOrigin = 2 Then
                            peerAddress = voiceArray(21)
                        Else
                            peerAddress = voiceArray(22)
                        End If
                    End If
                    connectTime = voiceArray(7)
                    ' useConnectTime is compared as the string "1". Either way, field 9 is still
                    ' printed as ConnectTime.
                    If useConnectTime = "1" Then
                        connectTime = voiceArray(9)
                    End If
                    temp = "%VOIPAAA-5-VOIP_CALL_HISTORY: CallLegType 1, ConnectionId " & voiceArray(4) & ", SetupTime " & connectTime & ", PeerAddress " & peerAddress & ",,,, ConnectTime " & voiceArray(9) & ", DisconnectTime " & voiceArray(10) & ", CallOrigin " & callOrigin & ",,,,,,"
                    ' vbCrLf joins the two lines, so a TWC result spans two lines.
                    temp = temp & vbCrLf & "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:TWC,ft:" & voiceArray(7) & ",cgn:" & voiceArray(114) & ",cdn:" & voiceArray(115) & ",,fid:" & voiceArray(117) & ",fcid:" & voiceArray(4) & ",,bguid:" & voiceArray(118)
                Else
                    ' The other features read fields up to 123.
                    If UBound(voiceArray) < 123 Then Return ""
                    ' CXFER and BXFER share one field layout and differ only in the fn name. CFNA,
                    ' CFBY and CFA share another layout that reads fields 120 to 123.
                    If featID = "CXFER" Then
                        temp = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:CXFER,ft:" & connID & ",,fid:" & voiceArray(115) & ",xconsID:" & voiceArray(117) & ",fcid:" & voiceArray(4) & ",,,,Xor:" & voiceArray(121) & ",Xee:" & voiceArray(122) & ",Xto:" & voiceArray(123) & ",bguid:" & voiceArray(116)
                    Else
                        If featID = "CFNA" Then
                            temp = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:CFNA,ft:" & connID & ",,fid:" & voiceArray(115) & ",fcid:" & voiceArray(4) & ",,,,fwder:" & voiceArray(120) & ",fwdee:" & voiceArray(121) & ",fwdto:" & voiceArray(122) & ",frm:" & voiceArray(123) & ",bguid:" & voiceArray(116)
                        Else
                            If featID = "BXFER" Then
                                temp = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:BXFER,ft:" & connID & ",,fid:" & voiceArray(115) & ",xconsID:" & voiceArray(117) & ",fcid:" & voiceArray(4) & ",,,,Xor:" & voiceArray(121) & ",Xee:" & voiceArray(122) & ",Xto:" & voiceArray(123) & ",bguid:" & voiceArray(116)
                            Else
                                If featID = "CFBY" Then
                                    temp = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:CFBY,ft:" & connID & ",,fid:" & voiceArray(115) & ",fcid:" & voiceArray(4) & ",,,,fwder:" & voiceArray(120) & ",fwdee:" & voiceArray(121) & ",fwdto:" & voiceArray(122) & ",frm:" & voiceArray(123) & ",bguid:" & voiceArray(116)
                                Else
                                    If featID = "CFA" Then
                                        temp = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:CFA,ft:" & connID & ",,fid:" & voiceArray(115) & ",fcid:" & voiceArray(4) & ",,,,fwder:" & voiceArray(120) & ",fwdee:" & voiceArray(121) & ",fwdto:" & voiceArray(122) & ",frm:" & voiceArray(123) & ",bguid:" & voiceArray(116)
                                    Else
                                        ' Any other feature ID yields an empty result.
                                        Return ""
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                Return ""
            End If
            ' Only the six handled features reach this point. CXFER and CFNA are not substrings of
            ' the lookup text, so for those two, a field 8 shorter than 5 characters replaces the
            ' whole result with a TWC line built from fields 7, 115, 4 and 116.
            If Len(voiceArray(8)) < 5 And InStr(" TWC CFA BXFER CFBY", voiceArray(112)) <= 0 Then
                temp = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:TWC,ft:" & voiceArray(7) & ",cgn:,cdn:,,fid:" & voiceArray(115) & ",fcid:" & voiceArray(4) & ",,bguid:" & voiceArray(116)
            End If
            ' The account code is appended to the end of the last line, and a value of "0" is
            ' treated as absent.
            If Len(voiceArray(32)) > 0 And voiceArray(32) <> "0" Then
                temp = temp & "," & "AccountCode:" & voiceArray(32)
            End If
        End If
        Return temp
    End Function

    'Override to split on commas, accounting for commas in quotes

    Function QuoteSplit(ByVal parseString As String) As String()
        Try


            Dim datafields() As String
            Dim ascii_str As New System.Text.ASCIIEncoding

            ' ASCII encoding turns characters outside ASCII into "?" before parsing.
            Using buffer As New System.IO.MemoryStream(ascii_str.GetBytes(parseString))
                Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(buffer)
                    parser.SetDelimiters(",")
                    parser.HasFieldsEnclosedInQuotes = True

                    ' ReadFields reads only the first record, so text after an unquoted line break
                    ' is dropped. Enclosing quotes are stripped from the fields.
                    datafields = parser.ReadFields

                    Return datafields

                End Using
            End Using
        Catch
            ' Any exception, such as malformed quoting, yields a single empty field.
            Return {""}
        End Try
    End Function
End Class
