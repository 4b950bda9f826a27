Imports System.Data
Imports System.Windows.Forms
Imports NTFSAuditorCommon

''' <summary>Part 002: data folder, saved domain credentials, user profiles, evaluation domain list.</summary>
Public Class CommonTests

    ''' <summary>
    ''' The data folder is only named here, so the check can pass before any file is written to it.
    ''' </summary>
    <Fact>
    Public Sub DataFolderIsUnderApplicationData()
        ' Named only: the program's start makes it (ProgramStartTests), as on Windows.
        Dim folder As String = mGlob.CurrentPath("", True)
        ' An empty name gives the folder itself, and the path always ends in a backslash.
        Assert.EndsWith(mGlob.APPDATA_FOLDER & "\", folder)
        ' The path is passed as the failure message, so a failed run shows which folder was
        ' missing.
        Assert.True(Directory.Exists(mGlob.CommonAppDataPath), mGlob.CommonAppDataPath)
    End Sub

    <Fact>
    Public Sub DomainCredentialsAreSavedAndReadBackFromConnectionDetails()
        Dim settingsFile As String = Path.Combine(Path.GetTempPath(), "p002-ConnectionDetails.xml")
        ' DataTable.WriteXml throws on a table with no name, so the fresh table gets one; the
        ' fresh table also keeps rows from other tests out.
        ADConnectionManager.ConnectionTable = New DataTable("Profile Details")
        Assert.True(ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.example", 0, False, "CORP\auditor", True, "Connected", ""))
        ADConnectionManager.ConnectionTable.WriteXml(settingsFile)
        ' The table is replaced before the read, so any row found next can only come from the XML
        ' file.
        ADConnectionManager.ConnectionTable = New DataTable("Profile Details")

        ADConnectionManager.ReadExistingDomainConnections(settingsFile)

        ' Rows.Find works only with a primary key, so the read must key the table on the domain
        ' name.
        Dim row As DataRow = ADConnectionManager.ConnectionTable.Rows.Find("CORP")
        Assert.NotNull(row)
        Assert.Equal("CORP\auditor", row("User Name"))
        Assert.Equal("corp.example", row("Forest Name"))
        ' Saving the same domain again outside edit mode asks first; in edit mode the row is replaced.
        Assert.True(ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.example", 0, False, "CORP\other", True, "Connected", "", True))
        ' Still one row after the second save, so the edit-mode save replaced the CORP row instead
        ' of adding one.
        Assert.Equal(1, ADConnectionManager.ConnectionTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub MissingConnectionDetailsLeavesTheTableAsItIs()
        Dim table As New DataTable("Profile Details")
        ADConnectionManager.ConnectionTable = table
        ADConnectionManager.ReadExistingDomainConnections(Path.Combine(Path.GetTempPath(), "p002-none.xml"))
        ' Assert.Same checks that a missing file keeps the same table object in place.
        Assert.Same(table, ADConnectionManager.ConnectionTable)
    End Sub

    <Fact>
    Public Sub SavedProfilePasswordIsReadBack()
        Dim userName As String = "CORP\p002-profile"
        ' The GUID makes each run's password unique, so a password stored by an earlier run cannot
        ' match.
        Dim password As String = "S3cret-" & Guid.NewGuid().ToString("N")
        Dim expected As String = password
        Assert.True(ProfileManagment.AddProfile(userName, password))
        Assert.True(ProfileManagment.IsProfileExists(userName))
        Assert.Contains(userName, ProfileManagment.GetProfiles())
        Assert.Equal(expected, ProfileManagment.GetPasswordForProfile(userName))
    End Sub

    <Fact>
    Public Sub UnknownProfileHasNoPassword()
        Assert.False(ProfileManagment.IsProfileExists("CORP\p002-nobody"))
        ' An unknown profile gives an empty string, not Nothing.
        Assert.Equal("", ProfileManagment.GetPasswordForProfile("CORP\p002-nobody"))
    End Sub

    <Fact>
    Public Sub EvaluationDomainListAllowsOnlyItsDomains()
        ' Cleared first, so the count comes only from this update.
        mVariables.gvarAppEvaluationDomainList = Nothing
        mGlob.UpdateAppEvalDomainList(mVariables.gvarAppEvaluationDomainList, "CORP")
        Assert.Equal(mVariables.MAX_EVALUATION_DOMAINS, mVariables.giAppEvaluationDomainCount)

        ' The image key marks the node's kind: "computers" for a domain, "greencomputer" for a
        ' host.
        Dim domainNode As New TreeNode("corp") With {.ImageKey = "computers"}
        Dim hostNode As TreeNode = domainNode.Nodes.Add("FS01")
        hostNode.ImageKey = "greencomputer"
        Dim otherDomain As New TreeNode("SALES") With {.ImageKey = "computers"}
        ' "corp" passes against the listed "CORP", so the domain match ignores case.
        Assert.True(mGlob.IsValidHostSelection(domainNode))
        Assert.True(mGlob.IsValidHostSelection(hostNode))
        Assert.False(mGlob.IsValidHostSelection(otherDomain))
        ' A listed name with a "share" image is still refused, so the image key is checked as well
        ' as the text.
        Assert.False(mGlob.IsValidHostSelection(New TreeNode("CORP") With {.ImageKey = "share"}))
        Assert.False(mGlob.IsValidHostSelection(Nothing))
    End Sub

End Class
