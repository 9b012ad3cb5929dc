Imports Microsoft.Office.Interop
Imports ElnetoShared

Partial Public Module HFN
    Public Const m_section As String = "HideFaxNumber"
    Public Const m_friendlyName As String = "Hide Fax Numbers"

    ''' <summary>
    ''' Tagged values are kept in GovernmentIDNumber as "&lt;name&gt;value&lt;/name&gt;". The name
    ''' match ignores case. Returns "" when the name is absent.
    ''' </summary>
    Private Function ReadProp(ByRef olContactItem As Outlook.ContactItem, ByRef userPropertyName As String) As String

        Dim idx1 As Integer
        Dim idx2 As Integer
        Dim fullPropValues As String
        Dim propValue As String

        propValue = ""
        fullPropValues = olContactItem.GovernmentIDNumber

        idx1 = InStr(1, fullPropValues, "<" + userPropertyName + ">", vbTextCompare)

        If idx1 <> 0 Then
            Dim tagEnd As Integer
            tagEnd = InStr(idx1 + 1, fullPropValues, ">", vbTextCompare)
            idx2 = InStr(tagEnd + 1, fullPropValues, "</", vbTextCompare)
            ' For example, "<Tag>7</Tag>" with name "Tag" gives idx1=1, tagEnd=5, idx2=7, so Mid(f,
            ' 6, 1) = "7".
            propValue = Mid(fullPropValues, tagEnd + 1, idx2 - (tagEnd + 1))

        End If

        Return propValue

    End Function

    ''' <summary>
    ''' Returns True after the field is written. On any error it shows a message box and returns
    ''' False.
    ''' </summary>
    Private Function WriteProp(ByRef olContactItem As Outlook.ContactItem, ByRef userPropertyName As String, ByRef userPropertyValue As String) As Boolean
        On Error GoTo ErrHandler

        Dim idx1 As Integer
        Dim idx2 As Integer
        Dim fullPropValues As String
        Dim oldValue As String

        WriteProp = False

        fullPropValues = olContactItem.GovernmentIDNumber

        idx1 = InStr(1, fullPropValues, "<" + userPropertyName + ">", vbTextCompare)

        If idx1 <> 0 Then
            Dim tagEnd As Integer
            tagEnd = InStr(idx1 + 1, fullPropValues, ">", vbTextCompare)
            idx2 = InStr(tagEnd + 1, fullPropValues, "</", vbTextCompare)
            oldValue = Mid(fullPropValues, tagEnd + 1, idx2 - (tagEnd + 1))
            ' Only the old value inside this tag is swapped, even where it is empty.
            fullPropValues = Left(fullPropValues, tagEnd) + userPropertyValue + Mid(fullPropValues, tagEnd + 1 + Len(oldValue))
        Else
            ' An absent name gets a new tag appended after whatever the field already holds.
            fullPropValues = fullPropValues + "<" + userPropertyName + ">" + userPropertyValue + "</" + userPropertyName + ">"

        End If

        olContactItem.GovernmentIDNumber = fullPropValues

        WriteProp = True

        Exit Function

ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "HideFaxNumber.WriteProp")
        Exit Function
    End Function

    Public Function ShowHideFaxOneContact(ByRef olContactItem As Outlook.ContactItem, ByRef fShow As Boolean, ByRef faxLabel As String, Optional ByRef methodOverride As String = "") As Integer
        Dim myMethod As String

        ' A non-empty override wins over the saved setting. The setting defaults to "Prefix", and
        ' any other value selects the hidden method.
        If methodOverride <> "" Then
            myMethod = methodOverride
        Else
            myMethod = GetSetting(CYSUtil.YSUtil_GetAppTitle(), m_section, "Method", "Prefix")
        End If

        If myMethod = "Prefix" Then
            Return ShowHideFaxOneContactMethodPrefix(olContactItem, fShow, faxLabel)
        Else
            Return ShowHideFaxOneContactMethodHidden(olContactItem, fShow, faxLabel)
        End If
    End Function

    ''' <summary>
    ''' The fax fields of a contact that both methods hide and show.
    ''' </summary>
    Private ReadOnly m_faxFields As String() = {"BusinessFaxNumber", "HomeFaxNumber", "OtherFaxNumber"}

    ''' <summary>
    ''' Hiding puts faxLabel in front of each non-empty fax number that does not already start with
    ''' it; showing takes it off again. Returns how many numbers changed.
    ''' </summary>
    Private Function ShowHideFaxOneContactMethodPrefix(ByRef olContactItem As Outlook.ContactItem, ByRef fShow As Boolean, ByRef faxLabel As String) As Integer
        Dim changed As Integer
        Dim field As String
        Dim number As String
        Dim newNumber As String

        changed = 0
        For Each field In m_faxFields
            number = CallByName(olContactItem, field, CallType.Get)
            newNumber = number
            If fShow Then
                If number.StartsWith(faxLabel) Then
                    newNumber = number.Substring(Len(faxLabel))
                End If
            ElseIf number <> "" And Not number.StartsWith(faxLabel) Then
                newNumber = faxLabel & number
            End If

            If newNumber <> number Then
                CallByName(olContactItem, field, CallType.Let, newNumber)
                changed = changed + 1
            End If
        Next

        SaveChanged(olContactItem, fShow, changed, "HideFaxNumber.MethodPrefix")
        Return changed
    End Function

    ''' <summary>
    ''' Hiding keeps each non-empty fax number in GovernmentIDNumber under a name of its own
    ''' ("HFN" and the field's name) and empties the field; showing puts each kept number back into
    ''' its empty field. Returns how many numbers changed.
    ''' </summary>
    Private Function ShowHideFaxOneContactMethodHidden(ByRef olContactItem As Outlook.ContactItem, ByRef fShow As Boolean, ByRef faxLabel As String) As Integer
        Dim changed As Integer
        Dim field As String
        Dim number As String
        Dim kept As String

        changed = 0
        For Each field In m_faxFields
            number = CallByName(olContactItem, field, CallType.Get)
            If fShow Then
                kept = ReadProp(olContactItem, "HFN" & field)
                If number = "" And kept <> "" Then
                    CallByName(olContactItem, field, CallType.Let, kept)
                    changed = changed + 1
                End If
            ElseIf number <> "" Then
                If WriteProp(olContactItem, "HFN" & field, number) Then
                    CallByName(olContactItem, field, CallType.Let, "")
                    changed = changed + 1
                End If
            End If
        Next

        SaveChanged(olContactItem, fShow, changed, "HideFaxNumber.MethodHidden")
        Return changed
    End Function

    ''' <summary>
    ''' Saves the contact when any fax number changed, and logs what was done.
    ''' </summary>
    Private Sub SaveChanged(ByRef olContactItem As Outlook.ContactItem, ByVal fShow As Boolean, ByVal changed As Integer, ByVal title As String)
        If changed > 0 Then
            olContactItem.Save()
        End If
        WriteToLog(IIf(fShow, "Showed ", "Hid ") & changed & " fax numbers of " & olContactItem.FullName, MsgBoxStyle.OkOnly, title)
    End Sub

    Private Sub WriteToLog(ByRef msg As String, ByRef buttons As MsgBoxStyle, ByRef title As String)
        Dim log As CLog = New CLog

        log.SaveMessage(m_section, title, msg, False)

        log = Nothing
    End Sub
End Module
