''' <summary>Hiding and showing the fax numbers of one contact through HFN.ShowHideFaxOneContact.</summary>
Public Class HfnTests
    ''' <summary>
    ''' Business and other fax are set and home fax is left empty, so a hide or show of this contact
    ''' changes two numbers.
    ''' </summary>
    Private Shared Function NewContact() As ContactItem
        Return New ContactItem With {.FullName = "Ann Example", .GovernmentIDNumber = "ID 42", .BusinessFaxNumber = "555 0100", .OtherFaxNumber = "555 0199"}
    End Function

    ''' <summary>
    ''' The fields go business, home, other, the order of every expected array below.
    ''' </summary>
    Private Shared Function FaxNumbers(ByVal contact As ContactItem) As String()
        Return {contact.BusinessFaxNumber, contact.HomeFaxNumber, contact.OtherFaxNumber}
    End Function

    <Fact>
    Public Sub PrefixMethodIsTheDefaultAndShowingUndoesHiding()
        Dim contact As ContactItem = NewContact()
        ' A contact without fax numbers, to show that hiding changes none and leaves its
        ' GovernmentIDNumber as it was.
        Dim noFax As New ContactItem With {.GovernmentIDNumber = "ID 7"}

        ' A title of its own, under which no Method is saved.
        CYSUtil.YSUtil_Initialize("HfnTests", "HfnTests Prefix")
        Assert.Equal(2, HFN.ShowHideFaxOneContact(contact, False, "NOFAX "))
        Assert.Equal({"NOFAX 555 0100", "", "NOFAX 555 0199"}, FaxNumbers(contact))
        ' A second hide returns 0: numbers that already carry the label are not changed or counted
        ' again.
        Assert.Equal(0, HFN.ShowHideFaxOneContact(contact, False, "NOFAX "))
        ' Showing takes the label off both numbers and gives back the values they started with.
        Assert.Equal(2, HFN.ShowHideFaxOneContact(contact, True, "NOFAX "))
        Assert.Equal({"555 0100", "", "555 0199"}, FaxNumbers(contact))

        Assert.Equal(0, HFN.ShowHideFaxOneContact(noFax, False, "NOFAX "))
        Assert.Equal({"", "", ""}, FaxNumbers(noFax))
        Assert.Equal("ID 7", noFax.GovernmentIDNumber)
    End Sub

    <Fact>
    Public Sub HiddenMethodKeepsTheNumbersBesideTheIdAndPutsThemBack()
        Dim contact As ContactItem = NewContact()

        CYSUtil.YSUtil_Initialize("HfnTests", "HfnTests Hidden")
        ' With Hidden, the numbers are emptied from the fax fields and kept in GovernmentIDNumber,
        ' after the ID, which stays at its start.
        Assert.Equal(2, HFN.ShowHideFaxOneContact(contact, False, "NOFAX ", "Hidden"))
        Assert.Equal({"", "", ""}, FaxNumbers(contact))
        Assert.StartsWith("ID 42", contact.GovernmentIDNumber)
        Assert.Contains("555 0100", contact.GovernmentIDNumber)
        Assert.Contains("555 0199", contact.GovernmentIDNumber)

        ' Any saved Method but "Prefix" selects the hidden method.
        SaveSetting("HfnTests Hidden", HFN.m_section, "Method", "Hidden")
        ' No method is passed here, so the Method saved just above under this test's title decides
        ' how the numbers are shown.
        Assert.Equal(2, HFN.ShowHideFaxOneContact(contact, True, "NOFAX "))
        Assert.Equal({"555 0100", "", "555 0199"}, FaxNumbers(contact))
    End Sub

    <Fact>
    Public Sub HiddenMethodKeepsEachNumberUnderItsOwnName()
        ' The ID already holds an empty kept other fax, and business and home fax share one
        ' number.
        Dim contact As New ContactItem With {.FullName = "Ann Example", .GovernmentIDNumber = "ID 42<HFNOtherFaxNumber></HFNOtherFaxNumber>", .BusinessFaxNumber = "555 0100", .HomeFaxNumber = "555 0100", .OtherFaxNumber = "555 0199"}

        ' An empty kept number is written over, and a new number replaces only its own.
        CYSUtil.YSUtil_Initialize("HfnTests", "HfnTests Hidden")
        ' Three are counted though two numbers are equal, so each field is kept and put back on
        ' its own, not by its value.
        Assert.Equal(3, HFN.ShowHideFaxOneContact(contact, False, "", "Hidden"))
        Assert.Equal(3, HFN.ShowHideFaxOneContact(contact, True, "", "Hidden"))
        Assert.Equal({"555 0100", "555 0100", "555 0199"}, FaxNumbers(contact))
        ' After this change the next round gives 555 0111 for business fax only; home fax still
        ' shows 555 0100, the number the two once shared.
        contact.BusinessFaxNumber = "555 0111"
        Assert.Equal(3, HFN.ShowHideFaxOneContact(contact, False, "", "Hidden"))
        Assert.Equal(3, HFN.ShowHideFaxOneContact(contact, True, "", "Hidden"))
        Assert.Equal({"555 0111", "555 0100", "555 0199"}, FaxNumbers(contact))
    End Sub
End Class
