''' <summary>
''' Hides and shows the fax numbers of one contact with each of HFN's methods, printing the
''' contact's fields after each step.
''' </summary>
Module Program
    Sub Main()
        Dim contact As New Outlook.ContactItem With {.FullName = "Ann Example", .GovernmentIDNumber = "ID 42", .BusinessFaxNumber = "+1 555 0100", .HomeFaxNumber = "+1 555 0199"}

        ' Sets the title that GetSetting and SaveSetting use as the application's name, so it must
        ' come before the Method is saved under it.
        CYSUtil.YSUtil_Initialize("ElnetoSoftware", "ElnetoSoftware")

        Console.WriteLine("Method setting ""Prefix"", label ""NOFAX "":")
        ' This saved Method is what the next two calls go by, since they pass no method of their
        ' own.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle(), HFN.m_section, "Method", "Prefix")
        Print(contact, "start", 0)
        Print(contact, "hide", HFN.ShowHideFaxOneContact(contact, False, "NOFAX "))
        Print(contact, "show", HFN.ShowHideFaxOneContact(contact, True, "NOFAX "))

        Console.WriteLine("methodOverride ""Hidden"":")
        ' The fifth argument names the method to use in place of the saved Method; the label is
        ' passed empty.
        Print(contact, "hide", HFN.ShowHideFaxOneContact(contact, False, "", "Hidden"))
        Print(contact, "show", HFN.ShowHideFaxOneContact(contact, True, "", "Hidden"))
    End Sub

    ''' <summary>
    ''' changed is the count ShowHideFaxOneContact returned for the step; the start step passes 0,
    ''' as no call was made.
    ''' </summary>
    Private Sub Print(ByVal contact As Outlook.ContactItem, ByVal stepName As String, ByVal changed As Integer)
        Console.WriteLine("  {0} ({1} changed): business fax ""{2}"", home fax ""{3}"", other fax ""{4}"", GovernmentIDNumber ""{5}""", stepName, changed, contact.BusinessFaxNumber, contact.HomeFaxNumber, contact.OtherFaxNumber, contact.GovernmentIDNumber)
    End Sub
End Module
