// Example for 023 (Pocket Outlook wrappers): creates a contact and lists the Contacts folder.
// Usage: mono PoomExample.exe
using System;
using Selmelin.POOM;

static class Program
{
    static void Main()
    {
        using (var app = new OlApplication())
        {
            app.Logon();
            var contact = (OlContact)app.CreateItem(OlItemType.olContactItem);
            contact.FirstName = "Ada";
            contact.LastName = "Lovelace";
            contact.Email1Address = "ada@example.org";
            contact.Save();
            using (OlFolder contacts = app.GetDefaultFolder(OlDefaultFolders.olFolderContacts))
                foreach (OlContact c in contacts.Items)
                    Console.WriteLine("{0} ({1}) <{2}>", c.FileAs, c.Oid, c.Email1Address);
            app.Logoff();
        }
    }
}
