''' <summary>
''' Tests for the site's computers list. Each test writes rows straight into the Computers table
''' with Sql, shows the list and drives the add, edit and delete commands through S.Press. Dialogs
''' opened along the way are answered inside a Dialogs scope. Results are checked in the database
''' through S.Scalar and in the list view through Row. The LicensedSite fixture is injected for the
''' whole "licensed site" collection, so each test uses its own computer names.
''' </summary>
<Collection("licensed site")>
Public Class ComputersTests
    Private ReadOnly S As LicensedSite

    Public Sub New(ByVal fixture As LicensedSite)
        S = fixture
    End Sub

    ''' <summary>
    ''' Every inserted row gets hash 'h', last login 'anna' and login time 2024-03-05 14:07, so the
    ''' displayed columns are predictable. siteId defaults to 1, the site whose computers the list
    ''' is expected to show.
    ''' </summary>
    Private Sub AddComputerRow(ByVal name As String, ByVal description As String, Optional ByVal siteId As Integer = 1)
        Sql(S.Site.Name, "INSERT INTO Computers(SiteID,ComputerName,SignedHash,Description,LastLoginName,LastLoginTime) VALUES (@p0,@p1,'h',@p2,'anna','2024-03-05 14:07:00')", siteId, name, description)
    End Sub

    Private Function Row(ByVal name As String) As String()
        ' Finds the item whose second column holds the name and returns its texts from that column
        ' on. So (0) is the name, (1) the description, (2) the login time and (3) the login name.
        ' Returns Nothing when no item matches.
        Return S.Site.Form.ListView.Items.Cast(Of ListViewItem).Where(Function(i) i.SubItems(1).Text = name).Select(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(x) x.Text).ToArray()).FirstOrDefault()
    End Function

    <Fact>
    Public Sub ListShowsTheSiteComputers()
        ' A description of two apostrophes is expected to show as an empty column.
        AddComputerRow("LST1", "''")
        AddComputerRow("LST2", "Office")
        AddComputerRow("LST3", "Other site", 2)
        S.Show("computers")
        ' The stored time 2024-03-05 14:07:00 is expected as 05.03.24 14:07, day first with a
        ' two-digit year.
        Assert.Equal({"LST1", "", "05.03.24 14:07", "anna"}, Row("LST1"))
        Assert.Equal("Office", Row("LST2")(1))
        ' LST3 belongs to site 2, so it must not appear in this site's list.
        Assert.Null(Row("LST3"))
    End Sub

    <Fact>
    Public Sub AddStopsAtTheRefusedSignedHash()
        S.Show("computers")
        Using d As New Dialogs
            d.Expect(Of frmAddUser)(Sub(f)
                                        ' The login name field is expected to be prefilled with
                                        ' this machine's name.
                                        Assert.Equal(SystemInformation.ComputerName, f.txtLoginName.Text)
                                        f.txtDisplayName.Text = "This one"
                                        f.DialogResult = DialogResult.OK
                                    End Sub)
            S.Press("computers\add")
            ' Pending is 0 only after the expected dialog was shown and handled.
            Assert.Equal(0, d.Pending)
        End Using
        ' The server refuses the signed hash request, so the add stops and no row with the typed
        ' description is written.
        Assert.Contains("refuses every request (getsignedhash.aspx)", S.Site.LogText)
        Assert.Equal(0, CInt(S.Scalar("SELECT COUNT(*) FROM Computers WHERE Description='This one'")))
    End Sub

    <Fact>
    Public Sub EditChangesTheDescription()
        AddComputerRow("EDT", "old")
        S.Show("computers")
        S.SelectItem("EDT")
        Using d As New Dialogs
            d.Expect(Of frmAddUser)(Sub(f)
                                        ' Editing reuses the add dialog, with the computer name
                                        ' locked and the current description prefilled.
                                        Assert.True(f.txtLoginName.ReadOnly)
                                        Assert.Equal("old", f.txtDisplayName.Text)
                                        f.txtDisplayName.Text = "new"
                                        f.DialogResult = DialogResult.OK
                                    End Sub)
            S.Press("computers\edit")
        End Using
        Assert.Equal("new", S.Scalar("SELECT Description FROM Computers WHERE ComputerName='EDT'"))
        ' The list is expected to show the new description without calling Show again.
        Assert.Equal("new", Row("EDT")(1))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheComputerAndItsInstallationsOnlyOnYes()
        AddComputerRow("DEL", "d")
        Sql(S.Site.Name, "INSERT INTO Instalations(SiteID,ComputerName,ApplicationCode,ModuleCode,LicenceID) VALUES (1,'DEL','TST','M1',1)")
        S.Show("computers")
        ' Deletes twice. Answering No must keep both the computer and its installation; answering
        ' Yes must remove both.
        For Each answer As DialogResult In {DialogResult.No, DialogResult.Yes}
            S.SelectItem("DEL")
            Using d As New Dialogs
                d.ExpectMessage(answer)
                S.Press("computers\delete")
            End Using
            Dim left As Integer = If(answer = DialogResult.No, 1, 0)
            Assert.Equal(left, CInt(S.Scalar("SELECT COUNT(*) FROM Computers WHERE ComputerName='DEL'")))
            Assert.Equal(left, CInt(S.Scalar("SELECT COUNT(*) FROM Instalations WHERE ComputerName='DEL'")))
        Next
        ' After the Yes pass the row must also be gone from the list.
        Assert.Null(Row("DEL"))
        ' with the server out of reach the delete shows the error and changes nothing
        AddComputerRow("DEL", "d")
        S.Show("computers")
        S.SelectItem("DEL")
        S.PressOutOfReach("computers\delete")
        Assert.Equal(1, CInt(S.Scalar("SELECT COUNT(*) FROM Computers WHERE ComputerName='DEL'")))
    End Sub
End Class
