Imports App.About
Imports App.Data
Imports Telerik.WinControls.UI
Imports Xunit

''' <summary>
''' Tests the generated table adapters for appointments, their links and records, the contacts page
''' of the main form, and whether scheduler appointments survive reopening the form. The tests work
''' against the per-test database copy that DatabaseTest sets up as |DataDirectory|. Each adapter
''' test checks a row count after every Insert, Update and Delete. It then reads the table back with
''' GetData or Fill to confirm what the database now holds. The .Single() and Assert.Empty checks
''' expect each copied table to start empty.
''' </summary>
Public Class DataTests
    Inherits DatabaseTest

    <Fact>
    Public Sub CalendarAdaptersStoreAppointmentsAndTheirResources()
        Dim adapter As New EventStatusTableAdapter()
        Dim start As New Date(2030, 5, 6, 10, 0, 0)
        ' Insert returns the number of rows written, so 1 means exactly one appointment row was
        ' added.
        Assert.Equal(1, adapter.Insert("Review", start, start.AddHours(1), Nothing, Nothing, Nothing, Nothing, Nothing, 2, Nothing, Nothing, False))
        Dim row As EventDataSet.EventStatusRow = adapter.GetData().Single()
        Assert.Equal("Review", row.firstText)
        Assert.True(row.IssecondTextNull() AndAlso row.IsMasterEventIDNull())
        Assert.Equal(2, row.StatusID)
        ' The new values come first, then the row's stored values. The update must match those
        ' stored values to change one row; a stale value would make the count 0.
        Assert.Equal(1, adapter.Update("Review 2", start, start.AddHours(2), "notes", Nothing, Nothing, Nothing, Nothing, 2, Nothing, Nothing, True,
                                       row.ID, row.firstText, row.startDate, row.endDate, Nothing, Nothing, Nothing, Nothing, Nothing, 2, Nothing, Nothing, False))
        Dim data As New EventDataSet()
        ' Fill loads into the Appointments table of a fresh dataset, whose rows are
        ' EventStatusRow, so the same row type serves GetData and Fill.
        adapter.Fill(data.Appointments)
        row = data.Appointments.Single()
        Assert.Equal("notes", row.secondText)
        Assert.True(row.flag)
        row.firstText = "Review 3"
        ' Adds an unsaved row with a null title, so the next Update(data) has to send one change
        ' and one insert.
        data.Appointments.AddEventStatusRow(Nothing, start, start, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False)
        ' Update(data) writes every pending change of the table: the edited title plus the added
        ' row gives 2.
        Assert.Equal(2, adapter.Update(data))
        ' A null column can't be read through its typed property, so IsfirstTextNull maps it to
        ' Nothing first. The expected order is the edited row, then the added one.
        Assert.Equal(New String() {"Review 3", Nothing}, adapter.GetData().Select(Function(r) If(r.IsfirstTextNull(), Nothing, r.firstText)).ToArray())
        Dim added As EventDataSet.EventStatusRow = data.Appointments(1)
        ' After Update(data) the added row holds its key from the database, which the next Delete
        ' relies on.
        Assert.True(added.ID > 0)
        added.Delete()
        ' Update on a single row marked deleted sends just that delete.
        Assert.Equal(1, adapter.Update(added))
        Assert.Equal(1, adapter.Delete(row.ID, row.firstText, row.startDate, row.endDate, row.secondText, Nothing, Nothing, Nothing, Nothing, 2, Nothing, Nothing, True))
        Assert.Empty(adapter.GetData())

        Dim links As New EventTableAdapter()
        Assert.Equal(1, links.Insert(1, 2))
        ' Arguments are the new pair (1, 3) followed by the stored pair (1, 2) the row is matched
        ' on.
        Assert.Equal(1, links.Update(1, 3, 1, 2))
        Dim table As EventDataSet.EventTable = links.GetData()
        Assert.Equal(3, table.Single().secondValue)
        table.Single().secondValue = 4
        table.AddEventRow(5, 6)
        Assert.Equal(2, links.Update(table))
        ' Deletes by the stored pair: 4 was written by the Update(table) just before.
        Assert.Equal(1, links.Delete(1, 4))
        Assert.Equal(5, links.GetData().Single().firstValue)
    End Sub

    ''' <summary>
    ''' Uses separate adapter instances for GetData and Update, so saving must work on an adapter
    ''' that was never called before.
    ''' </summary>
    <Fact>
    Public Sub RecordAdapterSavesAnEditedTableWithoutADirectCallFirst()
        Dim adapter As New RecordTableAdapter()
        Assert.Equal(1, adapter.Insert("mail-1", "a.txt", 7))
        Dim table As EventDataSet.RecordTable = New RecordTableAdapter().GetData()
        table.Single().FileName = "b.txt"
        table.AddRecordRow("mail-2", "c.txt", 8)
        Assert.Equal(2, New RecordTableAdapter().Update(table))
        Dim data As New EventDataSet()
        adapter.Fill(data.EmailAttachments)
        Assert.Equal(New String() {"b.txt", "c.txt"}, data.EmailAttachments.Select(Function(r) r.FileName).ToArray())
        Dim first As EventDataSet.RecordRow = data.EmailAttachments(0)
        ' New values (mail-1, d.txt, Nothing), then the key and the stored mail and file name that
        ' pick the row.
        Assert.Equal(1, adapter.Update("mail-1", "d.txt", Nothing, first.ID, "mail-1", "b.txt"))
        Assert.Equal(1, adapter.Delete(first.ID, "mail-1", "d.txt"))
        Assert.Equal("c.txt", adapter.GetData().Single().FileName)
    End Sub

    <Fact>
    Public Sub ContactsPageAddsEditsDeletesAndSavesWithThePendingEdit()
        ' The contacts grid is on the third page of the page view. DoEvents lets the page switch
        ' and its binding take effect before rows are added.
        Using form As New SchedulerForm()
            form.Show()
            form.RadPageView1.SelectedTab = form.RadPageViewPage3
            Application.DoEvents()
            ' AddNew leaves the row as a pending edit. The save click at 75 must commit that edit,
            ' or the read below finds nothing.
            Dim contact As System.Data.DataRowView = CType(form.Sheet1BindingSource.AddNew(), System.Data.DataRowView)
            contact("FirstName") = "Ada"
            contact("LastName") = "Lovelace"
            form.Sheet1BindingNavigatorSaveItem.PerformClick()
            ' Reads back through a new adapter, so the check sees the database, not the form's
            ' in-memory table.
            Dim saved As RecordSet.Sheet1DataTable = New Global.DataAccess.VistaDbTableAdapter().GetData()
            Assert.Equal("Lovelace", saved.Single().LastName)

            ' The navigator's add button appends a second row and moves the position to it.
            ' RemoveCurrent then drops it unsaved so the later Single() still holds.
            form.Sheet1BindingNavigator.AddNewItem.PerformClick()
            Assert.Equal(2, form.RadGridView1.Rows.Count)
            Assert.Equal(1, form.Sheet1BindingSource.Position)
            form.Sheet1BindingSource.RemoveCurrent()

            form.Sheet1BindingSource.Position = 0
            CType(form.Sheet1BindingSource.Current, System.Data.DataRowView)("Title") = "Countess"
            form.Sheet1BindingNavigatorSaveItem.PerformClick()
            Assert.Equal("Countess", New Global.DataAccess.VistaDbTableAdapter().GetData().Single().Title)

            ' Removing the only row and saving must delete it from the database too.
            form.Sheet1BindingSource.RemoveCurrent()
            form.Sheet1BindingNavigatorSaveItem.PerformClick()
            Assert.Empty(New Global.DataAccess.VistaDbTableAdapter().GetData())
        End Using
    End Sub

    <Fact>
    Public Sub AppointmentsAreThereAfterARestart()
        ' The appointments are plain EventBase objects with the same times; only their text tells
        ' them apart after the reload.
        Dim kept As New EventBase()
        kept.Text = "Kept"
        kept.BeginDate = New Date(2030, 5, 6, 9, 0, 0)
        kept.EndDate = New Date(2030, 5, 6, 10, 0, 0)
        Dim dropped As New EventBase()
        dropped.Text = "Dropped"
        dropped.BeginDate = kept.BeginDate
        dropped.EndDate = kept.EndDate
        Using form As New SchedulerForm()
            form.Show()
            form.RadScheduler1.Appointments.Add(kept)
            form.RadScheduler1.Appointments.Add(dropped)
            kept.Description = "edited"
            ' UpdateAppointment after the edit is what must carry the new description to the
            ' database.
            form.RadScheduler1.UpdateAppointment(kept)
            form.RadScheduler1.Appointments.Remove(dropped)
        End Using
        ' A second form loads from the same database copy, standing in for a restart.
        Using form As New SchedulerForm()
            form.Show()
            ' Single() shows that the removal of dropped was stored as well as the add.
            Dim appointment As IEvent = form.RadScheduler1.Appointments.Single()
            Assert.Equal("Kept", appointment.Text)
            Assert.Equal("edited", appointment.Description)
            Assert.Equal(kept.BeginDate, appointment.BeginDate)
        End Using
    End Sub
End Class
