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

        idx1 = InStr(1, fullPropValues, userPropertyName, vbTextCompare)

        If idx1 <> 0 Then
            Dim tmp As Integer
            tmp = InStr(idx1 + 1, fullPropValues, ">", vbTextCompare)
            idx2 = InStr(tmp + 1, fullPropValues, "</", vbTextCompare)
            ' For example, "<Tag>7</Tag>" with name "Tag" gives idx1=2, tmp=5, idx2=7, so Mid(f,
            ' 6, 1) = "7".
            Dim s1 As String = Mid(fullPropValues, tmp + 1, idx2 - (tmp + 1))
            propValue = s1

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
        Dim fullPropValuesX As String
        Dim fullPropValuesY As String
        Dim s1 As String

        WriteProp = False

        fullPropValues = olContactItem.GovernmentIDNumber

        idx1 = InStr(1, fullPropValues, userPropertyName, vbTextCompare)

        If idx1 <> 0 Then
            Dim tmp As Integer
            tmp = InStr(idx1 + 1, fullPropValues, ">", vbTextCompare)
            idx2 = InStr(tmp + 1, fullPropValues, "</", vbTextCompare)
            s1 = Mid(fullPropValues, tmp + 1, idx2 - (tmp + 1))
            ' Replace swaps every occurrence of the old value text anywhere in the field.
            fullPropValuesX = Replace(fullPropValues, s1, userPropertyValue)
            fullPropValues = fullPropValuesX
        Else
            ' An absent name gets a new tag appended after whatever the field already holds.
            fullPropValuesY = fullPropValues + "<" + userPropertyName + ">" + userPropertyValue + "</" + userPropertyName + ">"
            fullPropValues = fullPropValuesY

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

    Private Sub WriteToLog(ByRef msg As String, ByRef buttons As MsgBoxStyle, ByRef title As String)
        Dim log As CLog = New CLog

        log.SaveMessage(m_section, title, msg, False)

        log = Nothing
    End Sub
End Module
