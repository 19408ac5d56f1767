''' <summary>
''' Tests for the licensed site's licences list and its update and offline-save commands, using the
''' same collection fixture as the computers tests. The site's server refuses every request. So the
''' update and save tests check that the refusal is logged and that the database, the list and the
''' target folder stay unchanged. The list test adds one installation so the two module rows differ
''' in their used count.
''' </summary>
<Collection("licensed site")>
Public Class LicencesTests
    Private ReadOnly S As LicensedSite

    Public Sub New(ByVal fixture As LicensedSite)
        S = fixture
    End Sub

    <Fact>
    Public Sub ListShowsLicenceDetailsWithUsedCountAndLimit()
        ' One installation of module M2 under licence 1 is expected to raise module two's count
        ' from 0 to 1.
        Sql(S.Site.Name, "INSERT INTO Instalations(SiteID,ComputerName,ApplicationCode,ModuleCode,LicenceID) VALUES (1,'LICPC','TST','M2',1)")
        ' Each item is joined into one text from its second column on, and the rows are sorted so
        ' module one comes first.
        Dim rows As List(Of String) = S.Show("licences").Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Skip(1).Select(Function(x) x.Text))).OrderBy(Function(x) x).ToList()
        Assert.Equal(2, rows.Count)
        Assert.StartsWith("Test application|Module one|5|0|", rows(0))
        ' Module one's last column is expected to be empty, while module two's reads 100 000 and
        ' its row contains 2030.
        Assert.EndsWith("|", rows(0))
        Assert.StartsWith("Test application|Module two|1|1|", rows(1))
        Assert.EndsWith("|100 000", rows(1))
        Assert.Contains("2030", rows(1))
    End Sub

    <Fact>
    Public Sub UpdateStopsAtTheRefusedLicenceIdAndChangesNothing()
        S.Show("licences")
        S.Press("licences\update")
        Assert.Contains("refuses every request (licenceid.aspx)", S.Site.LogText)
        ' After the refused update the list still has its two rows and Licences still has one
        ' record.
        Assert.Equal(2, S.Site.Form.ListView.Items.Count)
        Assert.Equal(1, CInt(S.Scalar("SELECT COUNT(*) FROM Licences")))
    End Sub

    <Fact>
    Public Sub LicenceUpdateAtTheSchemaUpgradeLogsTheRefusal()
        ' UpdateDB's 2016.0.0 step runs Licences.Update before the applications plug-in exists.
        Assert.Contains("refuses every request (install.aspx)", S.StartLog)
    End Sub

    <Fact>
    Public Sub OfflineSaveLogsTheRefusalAndSavesNoFile()
        Dim folder As String = StandIns.Folder(S.Site.Name & "/licence")
        Using d As New Dialogs
            d.Expect(Of frmSaveLicence)(Sub(f)
                                            ' The path field starts at the configured offline
                                            ' files folder, and the password contains an
                                            ' ampersand.
                                            Assert.Equal(S.Site.Form.Config.OfflineFiles, f.txtPath.Text)
                                            f.TxtID.Text = "7"
                                            f.txtPassword.Text = "p&w"
                                            f.txtPath.Text = folder
                                            f.DialogResult = DialogResult.OK
                                        End Sub)
            S.Site.Form.Licences.SaveFile()
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Contains("refuses every request (install.aspx)", S.Site.LogText)
        ' The folder is created by the test and must still hold no file after the refusal.
        Assert.Empty(Directory.GetFiles(folder))
    End Sub
End Class
