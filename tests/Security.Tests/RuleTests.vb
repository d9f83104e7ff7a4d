Imports System.IO
Imports Microsoft.Win32
Imports Fenmelix.AdvFieldProtection

''' <summary>The rules the jobs rest on: the trial lock, the registration check, the settings
''' files, the data files per database, the password encoding and the tab names.</summary>
Public Class RuleTests

    ''' <summary>
    ''' Each lock is built from the two trial keys and its second argument: A, B and C stay separate
    ''' trials inside the same keys. The trial names below carry those letters. This lets one run
    ''' check all three cases.
    ''' </summary>
    <Fact>
    Public Sub TrialLockCountsDaysAndRefusesTamperingAndAClockSetBack()
        ' Run.Fresh gives this run a new HOME, and Mono keeps the registry there. So the keys
        ' start empty and the first lock for A finds no earlier run.
        Run.Fresh(Sub()
                      ' Names and values in these keys are written through Crypto.EncryptString,
                      ' as the lock reads them. Plain text written here would not count as a trial
                      ' date.
                      Dim FirstKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Identities\{E125C281-A491-4334-86C6-1F129166342O}\Software\Microsoft\Windows\CurrentVersion")
                      Dim LastKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Classes\Software\Microsoft\Windows\CurrentVersion\")
                      ' A first run starts the trial; a later run goes on counting from it.
                      Assert.Equal(0, New clsLock("App", "A").UsedDays)
                      ' The start date is moved ten days back. The next lock for A then reports
                      ' 10, so the count is whole days from the first-run date to now.
                      FirstKey.SetValue(Crypto.EncryptString("FirstRunA"), Crypto.EncryptString(Now.AddDays(-10).ToString))
                      Assert.Equal(10, New clsLock("App", "A").UsedDays)
                      ' The last run later than now: the clock went back.
                      LastKey.SetValue(Crypto.EncryptString("LastRunA"), Crypto.EncryptString(Now.AddDays(2).ToString))
                      ' Only the word "clock" is checked, not the whole message. The wording
                      ' around it can change without breaking the test.
                      Assert.Contains("clock", Assert.Throws(Of RegistrationException)(Function() New clsLock("App", "A")).Message)
                      ' Either date alone: the trial keys were tampered with.
                      LastKey.SetValue(Crypto.EncryptString("LastRunB"), Crypto.EncryptString(Now.ToString))
                      ' B has a last-run date but no first-run date.
                      Assert.Contains("tamper", Assert.Throws(Of RegistrationException)(Function() New clsLock("App", "B")).Message)
                      ' C is the opposite case: a first-run date with no last-run date. It must
                      ' fail the same way as B.
                      FirstKey.SetValue(Crypto.EncryptString("FirstRunC"), Crypto.EncryptString(Now.ToString))
                      Assert.Contains("tamper", Assert.Throws(Of RegistrationException)(Function() New clsLock("App", "C")).Message)
                  End Sub)
    End Sub

    <Fact>
    Public Sub RegistrationRefusesMissingAndWrongCodes()
        Run.Fresh(Sub()
                      ' The constructor arguments are passed as they stand. The test relies only
                      ' on what comes back from Registered.
                      Dim Info As New FenmelixRegistrationInfo(3, 11, 3, "1,?,5,8,4,?,2,6,7,3,?", "FIELDPROTECTION")
                      Info.Username = "Ann Lee"
                      Assert.False(Info.Registered)
                      ' The codes are too short (3 digits), too long (13), or the right count of
                      ' 11 digits made of one digit repeated. Every one must leave Registered
                      ' false.
                      For Each Code As String In {"123", "00000000000", "99999999999", "1234567890123"}
                          Info.RegCode = Code
                          Assert.False(Info.Registered)
                      Next
                  End Sub)
    End Sub

    <Fact>
    Public Sub IniReaderCreatesTheFileAndKeepsOneValueAKey()
        Run.Fresh(Sub()
                      Dim sFile As String = Path.Combine(Run.DataFolder, "test.ini")
                      Dim Ini As New IniReader(sFile)
                      ' The file does not exist yet at this point, and the reader still reports
                      ' itself loaded.
                      Assert.True(Ini.isLoaded)
                      ' A missing key gives back the default. The key name holds a space to check
                      ' that it is kept whole.
                      Assert.Equal("none", Ini.GetKeyValue("User", "a b", "none"))
                      Ini.SetKeyValue("User", "a b", "1")
                      Ini.SetKeyValue("User", "a b", "2")
                      Ini.SetKeyValue("User", "c", "3", True)
                      Ini = New IniReader(sFile)
                      ' Reopening from disk proves the sets reached the file. Setting "a b" twice
                      ' left a single key holding the last value.
                      Assert.Equal("2", Ini.GetKeyValue("User", "a b"))
                      Assert.Equal({"a b", "c"}, Ini.GetKeys("User"))
                      Ini.DeleteKey("User", "a b")
                      Assert.False(Ini.KeyExists("User", "a b"))
                      ' A section that is not there gives an empty list, not an error.
                      Assert.Empty(Ini.GetKeys("Scheme"))
                      ' A section named inside an earlier one's name is listed.
                      Ini.SetKeyValue("ExpoCtrlFull", "k", "1")
                      ' "Full" sits inside "ExpoCtrlFull". Both must still be listed on their own,
                      ' in the order they were made.
                      Ini.SetKeyValue("Full", "k", "1")
                      Assert.Equal({"User", "ExpoCtrlFull", "Full"}, Ini.GetSections)
                      ' Close saves only when asked to.
                      Ini.Close(False)
                      ' "a b" is still on disk after Close(False). So DeleteKey changes only the
                      ' reader's memory until something saves it.
                      Assert.Equal({"a b", "c"}, New IniReader(sFile).GetKeys("User"))
                      Ini = New IniReader(sFile)
                      Ini.DeleteKey("User", "a b")
                      ' Close(True) writes the pending delete, so only "c" is left.
                      Ini.Close(True)
                      Assert.Equal({"c"}, New IniReader(sFile).GetKeys("User"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub DataFilesKeepEachDatabaseApart()
        Run.Fresh(Sub()
                      Dim DataFile As String = Path.Combine(Run.DataFolder, "Data.dat")
                      Dim UsersFile As String = Path.Combine(Run.DataFolder, "Users.dat")
                      ' Both databases write into the same two files. Each data object reads and
                      ' writes only the part for the name it was given.
                      For Each Db As String In {"One", "Two"}
                          Dim d As New clsDataFileData(DataFile, Db)
                          d.AddScheme("S " & Db, List("T." & Db), List(), List("Contact.Tab " & Db), List(), List("0,LayoutTextBox,x"), True)
                          d.Password = "pw " & Db
                          d.Save()
                          Dim u As New clsUserFileData(UsersFile, Db)
                          u.UsersData("Ann Lee") = "S " & Db
                          u.Password = "pw " & Db
                          u.Save()
                      Next
                      Dim One As New clsDataFileData(DataFile, "One")
                      ' Only One's scheme is removed. Two's password, scheme and lists must come
                      ' back unchanged.
                      One.RemoveScheme("S One")
                      One.Save()
                      Dim Two As New clsDataFileData(DataFile, "Two")
                      Assert.Equal("pw Two", Two.Password)
                      Assert.Equal({"S Two"}, Two.SchemesData.Keys.Cast(Of String).ToArray)
                      Assert.Equal({"T.Two"}, Two.GetItemsToProtect("S Two", clsDataFileData.ProtectType.Full).ToArray)
                      Assert.Equal({"Contact.Tab Two"}, Two.GetItemsToProtect("S Two", clsDataFileData.ProtectType.Tabs).ToArray)
                      ' The sixth list given to AddScheme comes back under
                      ' ProtectType.ExpoCtrlInit.
                      Assert.Equal({"0,LayoutTextBox,x"}, Two.GetItemsToProtect("S Two", clsDataFileData.ProtectType.ExpoCtrlInit).ToArray)
                      Assert.True(Two.IsMenuHide("S Two"))
                      ' A scheme that does not exist gives an empty list, not an exception.
                      Assert.Empty(Two.GetItemsToProtect("_None", clsDataFileData.ProtectType.Full))
                      Assert.Empty(New clsDataFileData(DataFile, "One").SchemesData)
                      ' Removing One's only scheme leaves its password and its users file alone.
                      Assert.Equal("pw One", New clsUserFileData(UsersFile, "One").Password)
                      Assert.Equal("S Two", New clsUserFileData(UsersFile, "Two").UsersData("Ann Lee"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub CryptoRoundTripsTheSameWayEachTime()
        Run.Fresh(Sub()
                      ' Empty input comes back empty.
                      Assert.Equal("", Crypto.DecryptString(""))
                      ' The same input always gives the same output. The trial test relies on
                      ' this, because it encrypts the value names again to find them.
                      Assert.Equal(Crypto.EncryptString("FirstRunAFP"), Crypto.EncryptString("FirstRunAFP"))
                      Assert.NotEqual("pässwörd 1", Crypto.EncryptString("pässwörd 1"))
                      ' Text that is not ASCII must survive the round trip.
                      Assert.Equal("pässwörd 1", Crypto.DecryptString(Crypto.EncryptString("pässwörd 1")))
                  End Sub)
    End Sub

    <Fact>
    Public Sub TabPagesAreNamedByRecordTypeAndText()
        Run.Fresh(Sub()
                      Settings.Write("pw", "Sales", List(), List(), List(), List(), List(), False, "Ann Lee", "Sales")
                      ' The host is started with a user and settings already written, before any
                      ' layout tab page is made.
                      ActHost.Host.Start(Run.Database, "ann")
                      Assert.Equal("Contact.Personal", New Interop.SHReader.LayoutTabPage("Contact.Personal", Act.Framework.RecordType.Contact).FullName)
                      ' Made from a TabPage, the name is the record type followed by the tab's
                      ' text.
                      Assert.Equal("Group.Notes", New Interop.SHReader.LayoutTabPage(New TabPage("Notes"), Act.Framework.RecordType.Group).FullName)
                      ' A name with more than one dot is refused.
                      Assert.Throws(Of Interop.SHReader.clsLayoutControlsException)(Function() New Interop.SHReader.LayoutTabPage("Contact.A.B", Act.Framework.RecordType.Contact))
                      ' A name of the right shape can still be refused, as this Company tab called
                      ' Personal is.
                      Assert.Throws(Of Interop.SHReader.clsLayoutControlsException)(Function() New Interop.SHReader.LayoutTabPage("Company.Personal", Act.Framework.RecordType.Company))
                  End Sub)
    End Sub
End Class
