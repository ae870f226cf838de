/*
 * Checks the record kinds of Phone1: contacts with their groups and head images, calls, messages,
 * bookmarks and notes. Each kind is added, listed, exported, imported and deleted through page
 * commands. Export first fills the target path, so every export must choose a new name, and it
 * then checks that the result parses as XML. Answers are read by field names such as ID, ShowName
 * and GroupName.
 */
using System.Drawing;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;
using static RenraRix.Tests.App;

namespace RenraRix.Tests
{
    /// <summary>
    /// Contacts, call history, messages, bookmarks and notes on Phone1.
    /// </summary>
    public class ItemTests
    {
        private static string Export(string key)
        {
            string file = Path.Combine(App.Root, key + ".xml");
            // Because the path is taken, the program must write beside it; ContactExport.xml
            // becomes ContactExport (1).xml.
            File.WriteAllText(file, "already here");
            string exported = (string)Value(key, new { ID = "Phone1", Path = file });
            // Load throws if the export is not well-formed XML, which fails the test.
            new System.Xml.XmlDocument().Load(exported);
            return exported;
        }

        [Fact]
        public void ContactsAndGroups()
        {
            App.Ensure();
            string friends = (string)Value("ContactAddGroup", new { ID = "Phone1", Name = "Friends" })["ID"];
            string work = (string)Value("ContactAddGroup", new { ID = "Phone1", Name = "Work" })["ID"];
            // Renaming a group ID that does not exist answers ERROR_NotFound.
            Assert.Equal("ERROR_NotFound", (string)Value("ContactUpdateGroupName", new { ID = "Phone1", GroupID = "99", Name = "None" }));

            string head = Path.Combine(App.Root, "head.png");
            // A 1028×600 head is stored at 514×300, as checked below.
            using (var big = new Bitmap(1028, 600))
            {
                big.Save(head);
            }
            var ann = Value("ContactUpdate", new { ID = "Phone1", Item = new { ShowName = "Ann", Head = head, Phone = new[] { new { Name = "555-1" } } } });
            using (var stored = Image.FromFile(Path.Combine(App.PhonesDir, "Phone1", (string)ann["Head"])))
            {
                Assert.Equal(new Size(514, 300), stored.Size);
            }
            // An item without an ID makes a new contact, whose ID comes back in the answer.
            string bob = (string)Value("ContactUpdate", new { ID = "Phone1", Item = new { ShowName = "Bob" } })["ID"];
            Value("ContactUpdate", new { ID = "Phone1", Item = new { ID = bob, ShowName = "Bobby" } });
            // An item ID that is not there answers ERROR_NotFound and adds no contact.
            Assert.Equal("ERROR_NotFound", (string)Value("ContactUpdate", new { ID = "Phone1", Item = new { ID = "55", ShowName = "Nobody" } }));
            Value("ContactMoveMul", new { ID = "Phone1", Items = new[] { bob }, Group = friends });
            Value("ContactMoveMul", new { ID = "Phone1", Items = new[] { bob }, Group = work });
            Value("ContactUpdateGroupName", new { ID = "Phone1", GroupID = friends, Name = "Family" });
            // After Friends is renamed Family and Work is deleted, Bob's group list holds only
            // Family.
            Value("ContactDeleteGroup", new { ID = "Phone1", Items = new[] { work } });
            Assert.Equal(new[] { "Family" }, Value("ContactGetGroup", new { ID = "Phone1" }).Select(g => (string)g["GroupName"]).ToArray());
            var list = Value("ContactGetList", new { ID = "Phone1" });
            Assert.Equal(new[] { "Ann", "Bobby" }, list.Select(c => (string)c["ShowName"]).ToArray());
            Assert.Equal(new[] { "Family" }, list[1]["Group"].Select(g => (string)g["GroupName"]).ToArray());
            // The stored head path is relative to the phone folder: heads/<contact ID>.png.
            Assert.Equal("heads/" + ann["ID"] + ".png", (string)list[0]["Head"]);
            Assert.Equal("555-1", (string)list[0]["Phone"][0]["Name"]);

            string file = Export("ContactExport");
            Assert.EndsWith("ContactExport (1).xml", file);
            Value("ContactDeleteMul", new { ID = "Phone1", Items = new[] { (string)ann["ID"], bob } });
            Assert.Empty(Value("ContactGetList", new { ID = "Phone1" }));
            // Importing the export brings back both contacts.
            Assert.Equal(2, Value("ContactImport", new { ID = "Phone1", Path = file }).Count());
            // The original file still holds "already here", which is not contact XML, so the
            // import answers ERROR_InvalidParam.
            Assert.Equal("ERROR_InvalidParam", (string)Value("ContactImport", new { ID = "Phone1", Path = Path.ChangeExtension(file, null).Replace(" (1)", "") + ".xml" }));
            Assert.Equal("ERROR_NotFound", (string)Value("ContactDeleteGroup", new { ID = "Phone1", Items = new[] { "99" } }));
            // An unknown phone gets the not-found text.
            Assert.Equal("ID不存在。", (string)Value("ContactGetList", new { ID = "NoPhone" }));
        }

        [Fact]
        public void CallsAreMadeListedAndDeleted()
        {
            App.Ensure();
            string first = (string)Value("CallMake", new { ID = "Phone1", Phone = "555-2" })["ID"];
            Value("CallMake", new { ID = "Phone1", Phone = "555-3" });
            Value("CallHistoryDeleteMul", new { ID = "Phone1", Items = new[] { first } });
            var calls = Value("CallHistoryGetList", new { ID = "Phone1" });
            Assert.Equal("555-3", (string)calls.Single()["Phone"]);
            // A call made here is listed with MsgType 2.
            Assert.Equal(2, (int)calls.Single()["MsgType"]);
        }

        [Fact]
        public void MessagesAreSentListedExportedAndDeleted()
        {
            App.Ensure();
            var sent = Value("MessageSend", new { ID = "Phone1", Phone = "555-4", Content = "Hello" });
            Assert.Equal("Hello", (string)sent["Content"]);
            Value("MessageSend", new { ID = "Phone1", Phone = "555-5", Content = "Bye" });
            Assert.Equal(2, Value("MessageGetList", new { ID = "Phone1" }).Count());
            // The export writes each message's content as a Content element.
            Assert.Contains("<Content>Bye</Content>", File.ReadAllText(Export("MessageExport")));
            Value("MessageDeleteMul", new { ID = "Phone1", Items = new[] { (string)sent["ID"] } });
            Assert.Equal("555-5", (string)Value("MessageGetList", new { ID = "Phone1" }).Single()["Phone"]);
        }

        [Fact]
        public void BookmarksAndNotes()
        {
            App.Ensure();
            foreach (var kind in new[] { "BookMark", "Notes" })
            {
                // Bookmarks and notes share the same commands; the item carries both Title and
                // Subject, so either kind finds its field.
                string first = (string)Value(kind + "Update", new { ID = "Phone1", Item = new { Title = "One", Subject = "One", WebSite = "http://one.example/" } })["ID"];
                Value(kind + "Update", new { ID = "Phone1", Item = new { Title = "Two", Subject = "Two" } });
                string file = Export(kind + "Export");
                Value(kind + "DeleteMul", new { ID = "Phone1", Items = new[] { first } });
                Assert.Single(Value(kind + "GetList", new { ID = "Phone1" }));
                Value(kind + "Import", new { ID = "Phone1", Path = file });
                // Import adds to what is already there: 1 left plus 2 from the export gives 3, and
                // the second "Two" is kept.
                Assert.Equal(3, Value(kind + "GetList", new { ID = "Phone1" }).Count());
            }
            // The website survives the round trip through export and import.
            Assert.Contains(Value("BookMarkGetList", new { ID = "Phone1" }), b => (string)b["WebSite"] == "http://one.example/");
        }
    }
}
