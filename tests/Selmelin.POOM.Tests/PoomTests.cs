/*
 * Tests an object model over a personal information store: logon, default folders, contacts,
 * appointments with recipients and recurrence, tasks, typed items, sorting, filtering, cities and
 * infrared. Each test gets its own OlApplication, logged on in the constructor and logged off and
 * disposed in Dispose. Items come from CreateItem, Items.Add or GetItemFromOid and are stored on
 * Save. Collections index from 1, and filters take the form [Property] operator "value".
 */
using System;
using System.Collections.Generic;
using Selmelin.CFCOM;
using Selmelin.POOM;
using Xunit;

public class PoomTests : IDisposable
{
    readonly OlApplication app = new OlApplication();

    public PoomTests() { app.Logon(); }

    public void Dispose()
    {
        app.Logoff();
        app.Dispose();
    }

    OlContact NewContact(string first, string last, string mail)
    {
        var c = (OlContact)app.CreateItem(OlItemType.olContactItem);
        c.FirstName = first;
        c.LastName = last;
        c.Email1Address = mail;
        c.Save();
        return c;
    }

    [Fact]
    public void LogoffClosesTheStore()
    {
        app.Logoff();
        // After Logoff, folder access throws until Logon is called again.
        Assert.Throws<ComException>(() => app.GetDefaultFolder(OlDefaultFolders.olFolderContacts));
        app.Logon();
        Assert.Equal("3.0", app.Version);
    }

    [Fact]
    public void OpensEachDefaultFolder()
    {
        var kinds = new Dictionary<OlDefaultFolders, OlItemType>
        {
            { OlDefaultFolders.olFolderCalendar, OlItemType.olAppointmentItem }, { OlDefaultFolders.olFolderContacts, OlItemType.olContactItem },
            { OlDefaultFolders.olFolderTasks, OlItemType.olTaskItem }, { OlDefaultFolders.olFolderCities, OlItemType.olCityItem },
        };
        foreach (var k in kinds)
            using (OlFolder f = app.GetDefaultFolder(k.Key)) Assert.Equal(k.Value, f.DefaultItemType);
    }

    [Fact]
    public void ContactIsSavedFoundCopiedAndDeleted()
    {
        NewContact("Ada", "Lovelace", "ada@example.org").Birthday = new DateTime(1815, 12, 10);
        OlItems items = app.GetDefaultFolder(OlDefaultFolders.olFolderContacts).Items;
        var found = (OlContact)items.Find("[LastName] = \"Lovelace\"");
        // FileAs is built as last name, comma, first name.
        Assert.Equal("Lovelace, Ada", found.FileAs);
        // The birthday was set after Save, yet the found contact has it.
        Assert.Equal(new DateTime(1815, 12, 10), found.Birthday);
        Assert.Null(items.FindNext());
        OlContact copy = found.Copy();
        copy.FirstName = "Augusta";
        copy.Save();
        // A count of 2 needs the contacts folder to hold only the original and its saved copy.
        Assert.Equal(2, items.Count);
        found.Delete();
        Assert.Equal("Augusta", ((OlContact)items[1]).FirstName);
    }

    [Fact]
    public void AppointmentWithRecipientsRecurrenceAndExceptions()
    {
        var a = (OlAppointment)app.GetDefaultFolder(OlDefaultFolders.olFolderCalendar).Items.Add();
        NewContact("Grace", "Hopper", "grace@example.org");
        a.Subject = "Review";
        a.Start = new DateTime(2024, 1, 1, 9, 0, 0);
        a.Duration = 30;
        // Duration is in minutes: a 9:00 start plus 30 gives a 9:30 end.
        Assert.Equal(new DateTime(2024, 1, 1, 9, 30, 0), a.End);
        OlRecipient r = a.Recipients.Add("Grace Hopper");
        // Resolve finds the contact saved above by its "first last" name and takes its e-mail
        // address.
        Assert.True(r.Resolve(false));
        Assert.Equal("grace@example.org", r.Address);
        OlRecurrencePattern p = a.GetRecurrencePattern();
        p.RecurrenceType = OlRecurrenceType.olRecursWeekly;
        p.DayOfWeekMask = OlDaysOfWeek.olMonday;
        a.Send();
        Assert.True(a.IsRecurring);
        Assert.Equal(OlMeetingStatus.olMeeting, a.MeetingStatus);
        // The day after the start has no weekly occurrence, so asking for it throws; the days one
        // and two weeks after the start do have occurrences.
        Assert.Throws<ComException>(() => p.GetOccurrence(new DateTime(2024, 1, 2)));
        OlAppointment moved = p.GetOccurrence(new DateTime(2024, 1, 8));
        moved.Location = "Room 2";
        moved.Save();
        p.GetOccurrence(new DateTime(2024, 1, 15)).Delete();
        OlRecurrenceExceptions ex = p.Exceptions;
        // The changed occurrence and the deleted one become exceptions, numbered in the order they
        // were made; the deleted one keeps its original date.
        Assert.Equal(2, ex.Count);
        Assert.Equal("Room 2", ex[1].AppointmentItem.Location);
        Assert.True(ex[2].Deleted);
        Assert.Equal(new DateTime(2024, 1, 15), ex[2].OriginalDate);
    }

    [Fact]
    public void TaskCompletesAndSkipsToItsNextOccurrence()
    {
        var t = (OlTask)app.CreateItem(OlItemType.olTaskItem);
        t.Subject = "Report";
        t.StartDate = new DateTime(2024, 3, 1);
        t.DueDate = new DateTime(2024, 3, 2);
        OlRecurrencePattern p = t.GetRecurrencePattern();
        p.RecurrenceType = OlRecurrenceType.olRecursMonthly;
        p.DayOfMonth = 1;
        t.Save();
        t.SkipRecurrence();
        // Skipping moves the task one month: the due date goes from the 2nd to the next month's
        // 2nd, and the start date from the 1st to the next month's 1st.
        Assert.Equal(new DateTime(2024, 4, 2), t.DueDate);
        t.Complete = true;
        t.DateCompleted = new DateTime(2024, 4, 2);
        // Re-reading by Oid shows Complete holding without another Save.
        var back = (OlTask)app.GetItemFromOid(t.Oid);
        Assert.True(back.Complete);
        Assert.Equal(new DateTime(2024, 4, 1), back.StartDate);
    }

    [Fact]
    public void FolderItemsComeTypedByKind()
    {
        var kinds = new List<Type>();
        foreach (object item in app.GetDefaultFolder(OlDefaultFolders.olFolderCities).Items) kinds.Add(item.GetType());
        // The cities folder is expected to hold exactly three items, each wrapped as OlCity.
        Assert.Equal(new[] { typeof(OlCity), typeof(OlCity), typeof(OlCity) }, kinds);
        Assert.IsType<OlAppointment>(app.CreateItem(OlItemType.olAppointmentItem));
        Assert.IsType<OlContact>(app.GetItemFromOid(NewContact("A", "B", "").Oid));
    }

    [Fact]
    public void SortAndRestrict()
    {
        NewContact("Carl", "Zeiss", "");
        NewContact("Anna", "Berg", "anna@example.org");
        NewContact("Bo", "Alm", "bo@example.org");
        OlItems items = app.GetDefaultFolder(OlDefaultFolders.olFolderContacts).Items;
        // True sorts in descending order, so the last name latest in the alphabet comes first.
        items.Sort("[LastName]", true);
        Assert.Equal("Zeiss", ((OlContact)items[1]).LastName);
        // Traced: the contact without an e-mail fails the first test and is not named Alm, so it
        // drops out; Berg has an e-mail and is not Bo; Alm fails the first-name test but matches
        // the last name. The results keep the descending order.
        OlItems some = items.Restrict("[Email1Address] <> \"\" AND [FirstName] <> \"Bo\" OR [LastName] = \"Alm\"");
        var names = new List<string>();
        foreach (OlContact c in some) names.Add(c.LastName);
        Assert.Equal(new[] { "Berg", "Alm" }, names);
        // A filter with no comparison throws.
        Assert.Throws<ComException>(() => items.Restrict("LastName"));
    }

    [Fact]
    public void HomeAndVisitingCity()
    {
        Assert.Equal("Seattle", app.HomeCity.Name);
        OlCity berlin = (OlCity)app.GetDefaultFolder(OlDefaultFolders.olFolderCities).Items.Find("[Name] = \"Berlin\"");
        app.VisitingCity = berlin;
        app.CurrentCityIndex = OlCurrentCity.olVisitingCity;
        Assert.Equal(OlCurrentCity.olVisitingCity, app.CurrentCityIndex);
        Assert.Equal(110, app.VisitingCity.TimezoneIndex);
    }

    [Fact]
    public void InfraredHasNoDevice()
    {
        OlFolder ir = app.GetDefaultFolder(OlDefaultFolders.olFolderInfrared);
        ir.AddItemToInfraredFolder(OlItemType.olContactItem, NewContact("Ir", "Da", ""));
        var e = Assert.Throws<ComException>(() => ir.SendToInfrared());
        // The failure must carry this exact HRESULT, not just any COM error.
        Assert.Equal(unchecked((int)0x80070015), e.ErrorCode);
        Assert.Throws<ComException>(() => app.ReceiveFromInfrared());
    }
}
