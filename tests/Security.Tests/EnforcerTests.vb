Imports System.IO
Imports Act.UI

''' <summary>The enforcing plug-in, as the example host loads it, applying what the administrator set.</summary>
Public Class EnforcerTests

    Private Shared Sub WriteSalesScheme()
        ' The asserts below show what each argument does. The first list holds fields that get
        ' disabled. The third names a tab that is left off. The fourth names a LayoutTextBox that
        ' is disabled, and the fifth one that is hidden but kept. The last pair maps Ann Lee to
        ' the Sales scheme, and bob gets no entry.
        Settings.Write("pw", "Sales", List("TBL_CONTACT.PHONE", "TBL_CONTACT.REFERREDBY", "TBL_COMPANY.REVENUE"), List("TBL_CONTACT.SPOUSE", "TBL_CONTACT.VIP", "TBL_CONTACT.CITY_UNUSED"), List("Contact.Salary"), List("0,LayoutTextBox,fxRating"), List("0,LayoutTextBox,fxRegion"), True, "Ann Lee", "Sales")
    End Sub

    <Fact>
    Public Sub SchemeIsAppliedAtLogonAndOnEachViewAndTraceLogIsClosedAtLogoff()
        Run.Fresh(Sub()
                      WriteSalesScheme()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "ann")
                      Assert.False(View.Field(App, "TBL_CONTACT.PHONE").Enabled)
                      Assert.False(View.Field(App, "TBL_CONTACT.REFERREDBY").Enabled)
                      Assert.True(View.Field(App, "TBL_CONTACT.BUSINESS_CITY").Enabled)
                      Assert.DoesNotContain("Salary", CType(View.Named(App, "Tabs"), TabControl).TabPages.Cast(Of TabPage).Select(Function(t) t.Text))
                      Assert.Equal(New Boolean() {False, False, False}, View.EditItemsEnabled(App))
                      Assert.False(View.Named(App, "fxRating").Enabled)
                      Assert.False(View.Named(App, "fxRegion").Visible)
                      ' Hidden is not removed: the control must still be among its parent's
                      ' controls.
                      Assert.True(View.Named(App, "fxRegion").Parent.Controls.Contains(View.Named(App, "fxRegion")))
                      ' Switching to companies and back to contacts checks that the scheme is
                      ' applied on each view shown, not only at logon.
                      App.UICompanyManager.ShowDetailView()
                      Assert.False(View.Field(App, "TBL_COMPANY.REVENUE").Enabled)
                      Assert.True(View.Field(App, "TBL_COMPANY.NAME").Enabled)
                      App.UIContactManager.ShowDetailView()
                      Assert.False(View.Field(App, "TBL_CONTACT.PHONE").Enabled)
                      App.Logoff()
                      ' The log is read after logoff. It must name the database and the scheme of
                      ' the user who logged on.
                      Dim Trace As String = File.ReadAllText(Path.Combine(Run.DataFolder, "Trace.log"))
                      Assert.Contains("sDBName=Test", Trace)
                      Assert.Contains("Scheme of current user: Sales", Trace)
                      ' The writer is a shared field read by reflection. A closed StreamWriter
                      ' gives Nothing for BaseStream, so this asserts that the log was closed at
                      ' logoff.
                      Dim Writer As Object = Type.GetType("Interop.SHReader.Module1, Interop.SHReader").GetField("swTraceFile").GetValue(Nothing)
                      Assert.Null(CType(Writer, StreamWriter).BaseStream)
                  End Sub)
    End Sub

    <Fact>
    Public Sub SchemeIsAppliedWhenTheTraceLogCannotBeWritten()
        Run.Fresh(Sub()
                      WriteSalesScheme()
                      Dim TraceLog As String = Path.Combine(Run.DataFolder, "Trace.log")
                      ' A folder at the log's path means the file cannot be opened for writing.
                      ' The host must still start and lock fields even though the trace log fails.
                      Directory.CreateDirectory(TraceLog)
                      Try
                          Dim App As ActApplication = ActHost.Host.Start(Run.Database, "ann")
                          Assert.False(View.Field(App, "TBL_CONTACT.PHONE").Enabled)
                          Assert.False(View.Named(App, "fxRating").Enabled)
                      Finally
                          Directory.Delete(TraceLog)
                      End Try
                  End Sub)
    End Sub

    <Fact>
    Public Sub UserWithoutEntryHasEveryPickListDisabled()
        Run.Fresh(Sub()
                      WriteSalesScheme()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "bob")
                      ' NotEmpty comes first because Assert.All passes on an empty set and would
                      ' then prove nothing.
                      Assert.NotEmpty(View.PickLists(App))
                      Assert.All(View.PickLists(App), Sub(c) Assert.False(c.Enabled))
                  End Sub)
    End Sub

    <Fact>
    Public Sub DifferingPasswordsLockTheLaterLogonsOfTheRun()
        Run.Fresh(Sub()
                      WriteSalesScheme()
                      ' Data.dat is opened for the Test database and its password is changed to
                      ' other. At start it therefore differs from the pw that WriteSalesScheme
                      ' stored.
                      Dim d As New Fenmelix.AdvFieldProtection.clsDataFileData(Path.Combine(Run.DataFolder, "Data.dat"), "Test")
                      d.Password = "other"
                      d.Save()
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "ann")
                      ' The password is set back to pw before the next logon. The later logons are
                      ' still expected to be locked, so the lock holds for the rest of the run.
                      d.Password = "pw"
                      d.Save()
                      App.Logoff()
                      App.Logon("ann")
                      Assert.All(View.PickLists(App), Sub(c) Assert.False(c.Enabled))
                      Assert.Equal(New Boolean() {False, False, False}, View.EditItemsEnabled(App))
                      App.UIGroupManager.ShowDetailView()
                      Assert.NotEmpty(View.PickLists(App))
                      Assert.All(View.PickLists(App), Sub(c) Assert.False(c.Enabled))
                  End Sub)
    End Sub

    <Fact>
    Public Sub ProtectIfNotBlankLocksAFieldOnceItHoldsAValue()
        Run.Fresh(Sub()
                      ' The second list names fields that the test expects to be open while blank
                      ' and locked once they hold a value.
                      Settings.Write("pw", "Init", List(), List("TBL_CONTACT.REFERREDBY", "TBL_CONTACT.VIP", "TBL_CONTACT.PHOTO", "TBL_GROUP.DESCRIPTION"), List(), List(), List(), False, "Ann Lee", "Init")
                      ' Picture values are joined to the database file's folder and give an Image
                      ' only if that file exists, so the photo is saved before the host starts.
                      Using Photo As New Drawing.Bitmap(8, 8)
                          Photo.Save(Path.Combine(Run.Bin, "photo.png"), Drawing.Imaging.ImageFormat.Png)
                      End Using
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "ann")
                      Dim Referred As Control = View.Field(App, "TBL_CONTACT.REFERREDBY")
                      Dim Vip As Control = View.Field(App, "TBL_CONTACT.VIP")
                      Dim Picture As Control = View.Field(App, "TBL_CONTACT.PHOTO")
                      Assert.True(Referred.Enabled)
                      ' The ticked check box is covered by a picture of its state, the picture by a disabled copy.
                      Assert.False(Vip.Visible)
                      Assert.Contains(Vip.Parent.Controls.OfType(Of PictureBox), Function(p) p.Visible AndAlso p.Location = Vip.Location)
                      Assert.False(Picture.Visible)
                      Assert.Contains(Picture.Parent.Controls.OfType(Of PictureBox), Function(p) p.Visible AndAlso Not p.Enabled AndAlso p.Image IsNot Nothing AndAlso p.Location = Picture.Location)
                      ' Typing a value and leaving the record makes the field non-blank, so coming
                      ' back must find it locked.
                      Referred.Text = "Dana Fox"
                      App.MoveRecord(1)
                      Assert.True(Referred.Enabled)
                      ' The covers leave the view once their fields open, and a field locked again has one.
                      Assert.True(Vip.Visible)
                      Assert.DoesNotContain(Vip.Parent.Controls.OfType(Of PictureBox), Function(p) p.Location = Vip.Location)
                      Assert.True(Picture.Visible)
                      ' p IsNot Picture keeps the field itself out of the check in case it is a
                      ' PictureBox.
                      Assert.DoesNotContain(Picture.Parent.Controls.OfType(Of PictureBox), Function(p) p IsNot Picture AndAlso p.Location = Picture.Location)
                      App.MoveRecord(-1)
                      Assert.Equal("Dana Fox", Referred.Text)
                      Assert.False(Referred.Enabled)
                      ' Single shows that locking VIP again adds one cover and does not stack a
                      ' second one at the same place.
                      Assert.Single(Vip.Parent.Controls.OfType(Of PictureBox), Function(p) p.Location = Vip.Location)
                      App.UIGroupManager.ShowDetailView()
                      Dim Description As Control = View.Field(App, "TBL_GROUP.DESCRIPTION")
                      ' The first group is expected to have a blank description and the next one a
                      ' filled one.
                      Assert.True(Description.Enabled)
                      App.MoveRecord(1)
                      Assert.False(Description.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub MyRecordFieldsAreLockedOnTheUsersOwnRecordOnly()
        Run.Fresh(Sub()
                      ' The asserts below expect the name, company and city fields to be locked
                      ' only on the second contact, the user's own record.
                      File.WriteAllText(Path.Combine(Run.DataFolder, "MyRecord.txt"), "")
                      Settings.Write("pw", "Init", List("TBL_CONTACT.BUSINESS_STATE"), List("TBL_CONTACT.REFERREDBY"), List(), List(), List(), False, "Ann Lee", "Init")
                      Dim App As ActApplication = ActHost.Host.Start(Run.Database, "ann")
                      Dim Names As String() = {"TBL_CONTACT.FULLNAME", "TBL_CONTACT.COMPANYNAME", "TBL_CONTACT.BUSINESS_CITY"}
                      Assert.All(Names, Sub(n) Assert.True(View.Field(App, n).Enabled))
                      ' A field the scheme protects stays so on the other records.
                      Assert.False(View.Field(App, "TBL_CONTACT.BUSINESS_STATE").Enabled)
                      App.MoveRecord(1)
                      Assert.All(Names, Sub(n) Assert.False(View.Field(App, n).Enabled))
                      Dim Name As Control = View.Field(App, "TBL_CONTACT.FULLNAME")
                      ' The name button is found by position: its left edge is two pixels past the
                      ' field's right edge and its top is level with the field. A field ending at
                      ' 200 puts the button at 202.
                      Dim NameButton As Button = Name.Parent.Controls.OfType(Of Button).Single(Function(b) b.Left = Name.Right + 2 AndAlso b.Top = Name.Top)
                      Assert.False(NameButton.Enabled)
                      ' PHONE stays open on the user's own record, so only the listed fields are
                      ' locked there.
                      Assert.True(View.Field(App, "TBL_CONTACT.PHONE").Enabled)
                      App.MoveRecord(1)
                      Assert.All(Names, Sub(n) Assert.True(View.Field(App, n).Enabled))
                      Assert.False(View.Field(App, "TBL_CONTACT.BUSINESS_STATE").Enabled)
                      ' A layout whose name button stands elsewhere still has the fields locked.
                      NameButton.Left += 1
                      ' The moved button no longer matches the position rule, yet the fields must
                      ' still lock. The lock therefore must not depend on finding the button.
                      App.MoveRecord(-1)
                      Assert.All(Names, Sub(n) Assert.False(View.Field(App, n).Enabled))
                  End Sub)
    End Sub
End Class
