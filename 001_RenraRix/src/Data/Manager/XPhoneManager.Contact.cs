/*
 * Serves the page's requests for a device's contacts, contact groups, call history, messages,
 * bookmarks and notes. Each category is an ItemStore that pairs the device's category name with an
 * XML reader and writer. The generic list, update, delete, export and import helpers therefore
 * work for any category, and each PostResponse method only picks an answer key and a store. All
 * work goes through PostDevice, which finds the device by the page's ID on a background worker and
 * answers with whatever the work returns. Page list requests return NoAnswer instead and are
 * answered later by the info notifier. Group renames and deletions are also written into every
 * contact that lists the group, because contacts carry their own copies of their groups.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Newtonsoft.Json.Linq;
using RenraRix.Data.Type;
using RenraRix.Util.Extension;
using XPhoneLib;
using Zenvitor.Infrastructure.Extension;

namespace RenraRix.Data.Manager
{
    /// <summary>
    /// Contacts, groups, call history, messages, bookmarks and notes: item stores of the device,
    /// crossing as the XML documents of Info.cs and reaching the page as JSON.
    /// </summary>
    internal partial class XPhoneManager
    {
        /// <summary>
        /// An item category of the device and its document.
        /// </summary>
        private class ItemStore
        {
            /// <summary>
            /// Category is sent in every request as the device's name for this item kind; ItemType
            /// is the concrete class that PostItemUpdate converts the page's JSON Item into.
            /// </summary>
            public string Category;
            public System.Type ItemType;
            /// <summary>
            /// Read turns a device answer or a file's text into items and never returns null; Write
            /// turns items into the document text used both by the device and by export files.
            /// </summary>
            public Func<string, XPhoneBaseItem[]> Read;
            public Func<XPhoneBaseItem[], string> Write;
        }

        /// <summary>
        /// items pulls the item array out of a parsed document, and document wraps an array back
        /// into one. root, when given, renames the XML root element; ContactGroups needs this
        /// because its document is a bare array rather than a wrapper class.
        /// </summary>
        private static ItemStore Store<TDoc>(string category, System.Type itemType, Func<TDoc, XPhoneBaseItem[]> items, Func<XPhoneBaseItem[], TDoc> document, string root = null) where TDoc : class
        {
            return new ItemStore
            {
                Category = category,
                ItemType = itemType,
                Read = xml =>
                {
                    // Null or empty text parses to no document. With no document, or a document
                    // whose array is null, Read gives an empty array, so callers can enumerate the
                    // result without null checks.
                    var doc = FromXml<TDoc>(xml, root);
                    return (doc == null ? null : items(doc)) ?? new XPhoneBaseItem[0];
                },
                Write = list => ToXml(document(list), root)
            };
        }

        /// <summary>
        /// Contacts, bookmarks and notes wrap their array in a document class, while contact groups
        /// serialize the array itself under a Groups root. Call history and messages share
        /// XmlMessages and MsgInfo and differ only in Category.
        /// </summary>
        private static readonly ItemStore Contacts = Store<XmlContacts>("Contact", typeof(ContactInfo), d => d.Contacts, l => new XmlContacts { Contacts = l.Cast<ContactInfo>().ToArray() });
        private static readonly ItemStore ContactGroups = Store<ContactGroupInfo[]>("ContactGroup", typeof(ContactGroupInfo), d => d, l => l.Cast<ContactGroupInfo>().ToArray(), "Groups");
        private static readonly ItemStore CallHistory = Store<XmlMessages>("CallHistory", typeof(MsgInfo), d => d.Messages, l => new XmlMessages { Messages = l.Cast<MsgInfo>().ToArray() });
        private static readonly ItemStore Messages = Store<XmlMessages>("Message", typeof(MsgInfo), d => d.Messages, l => new XmlMessages { Messages = l.Cast<MsgInfo>().ToArray() });
        private static readonly ItemStore Bookmarks = Store<XmlBookmarkInfo>("BookMark", typeof(BookmarkInfo), d => d.Bookmarks, l => new XmlBookmarkInfo { Bookmarks = l.Cast<BookmarkInfo>().ToArray() });
        private static readonly ItemStore Notes = Store<XmlNotesInfo>("Notes", typeof(NotesInfo), d => d.Notes, l => new XmlNotesInfo { Notes = l.Cast<NotesInfo>().ToArray() });

        /// <summary>
        /// Lists the category synchronously, for handlers that need the items themselves; the
        /// page's own list requests go through PostItemList instead.
        /// </summary>
        private static XPhoneBaseItem[] ListItems(IXPhoneDevice device, ItemStore store)
        {
            return store.Read(Invoke(device, new { Op = "List", store.Category }));
        }

        /// <summary>
        /// Sends the items in one Update request and reads the device's answer back as items of the
        /// same store; this answer is what the update handlers pass back to the page.
        /// </summary>
        private static XPhoneBaseItem[] UpdateItems(IXPhoneDevice device, ItemStore store, XPhoneBaseItem[] items)
        {
            return store.Read(Invoke(device, new { Op = "Update", store.Category, Items = store.Write(items) }));
        }

        private void PostItemList(string key, JToken joValue, ItemStore store)
        {
            // The list answer comes later. InvokeList registers the request with the info notifier
            // and returns NoAnswer, and store.Read converts the notifier's XML into the items sent
            // to the page. The request is a JObject so that InvokeList can add the Param key to
            // it.
            PostDevice(key, joValue, (device, v) => InvokeList(device, key, v, new JObject { ["Op"] = "List", ["Category"] = store.Category }, store.Read));
        }

        /// <summary>
        /// Adds the page's Item, or changes the stored one with its ID; the answer is the stored item.
        /// </summary>
        private void PostItemUpdate(string key, JToken joValue, ItemStore store)
        {
            // The page's Item is converted to the store's item class and sent alone; the answer is
            // the first item the device returns, or null when it returns none.
            PostDevice(key, joValue, (device, v) => UpdateItems(device, store, new[] { (XPhoneBaseItem)v["Item"].ToObject(store.ItemType) }).FirstOrDefault());
        }

        private void PostItemDelete(string key, JToken joValue, ItemStore store)
        {
            // Items may be a single ID or an array. The answer is true when the device returned
            // any text, and a failing code becomes an error answer through XPhoneException.
            PostDevice(key, joValue, (device, v) => Invoke(device, new { Op = "Delete", store.Category, IDs = Strings(v["Items"]) }) != null);
        }

        /// <summary>
        /// Writes the items named in Items (all without) as the document into the file Path, under
        /// a free name; the answer is the file.
        /// </summary>
        private void PostItemExport(string key, JToken joValue, ItemStore store)
        {
            PostDevice(key, joValue, (device, v) =>
            {
                var ids = Strings(v["Items"]);
                // An empty Items selects everything. Example: Items ["3"] keeps only the item with
                // ID 3, while a missing Items keeps every listed item.
                var items = ListItems(device, store).Where(i => ids.Length == 0 || ids.Contains(i.ID)).ToArray();
                string file = Convert.ToString(v["Path"]).GetValidPath();
                // The folder is created first because File.WriteAllText does not create missing
                // directories.
                Directory.CreateDirectory(Path.GetDirectoryName(file));
                File.WriteAllText(file, store.Write(items));
                return file;
            });
        }

        /// <summary>
        /// Adds the items of the document in the file Path as new items; a file that is not the
        /// document is refused.
        /// </summary>
        private void PostItemImport(string key, JToken joValue, ItemStore store)
        {
            PostDevice(key, joValue, (device, v) =>
            {
                XPhoneBaseItem[] items;
                try
                {
                    // XmlSerializer reports text that is not this document as
                    // InvalidOperationException, which becomes an invalid-parameter answer here.
                    // Other failures, such as a missing file, reach PostWork's error path and are
                    // answered with the exception text.
                    items = store.Read(File.ReadAllText(Convert.ToString(v["Path"])));
                }
                catch (InvalidOperationException)
                {
                    throw new XPhoneException(XPhone_ErrorCode.ERROR_InvalidParam);
                }
                foreach (var item in items)
                {
                    // Every imported ID is set to -1 before the update, so the items are sent as
                    // new ones instead of under the IDs they had in the file.
                    item.ID = "-1";
                }
                return UpdateItems(device, store, items);
            });
        }

        #region Contact
        private void PostResponseContactGetGroup(JToken joValue)
        {
            PostItemList("ContactGetGroup", joValue, ContactGroups);
        }

        private void PostResponseContactAddGroup(JToken joValue)
        {
            // The group is sent with only a name and no ID; the answer is the group as the device
            // returns it.
            PostDevice("ContactAddGroup", joValue, (device, v) => UpdateItems(device, ContactGroups, new XPhoneBaseItem[] { new ContactGroupInfo { GroupName = Convert.ToString(v["Name"]) } }).FirstOrDefault());
        }

        /// <summary>
        /// The contacts of the groups follow them: with a name they are renamed, without they are
        /// taken out.
        /// </summary>
        private static void UpdateContactGroups(IXPhoneDevice device, string[] groupIds, string name)
        {
            // Only contacts in one of the given groups are touched; a contact whose Group list is
            // null is skipped.
            var contacts = ListItems(device, Contacts).Cast<ContactInfo>().Where(c => c.Group != null && c.Group.Any(g => groupIds.Contains(g.ID))).ToArray();
            foreach (var contact in contacts)
            {
                // Example: a contact is in groups A and B, and groupIds is [A]. Without a name its
                // list becomes [B]. With the name Work it becomes [A named Work, B], keeping A's
                // ID and position.
                contact.Group = name == null ? contact.Group.Where(g => !groupIds.Contains(g.ID)).ToArray()
                    : contact.Group.Select(g => groupIds.Contains(g.ID) ? new ContactGroupInfo { ID = g.ID, GroupName = name } : g).ToArray();
            }
            // No Update is sent when no contact belonged to the groups.
            if (contacts.Length > 0)
            {
                UpdateItems(device, Contacts, contacts);
            }
        }

        private void PostResponseContactDeleteGroup(JToken joValue)
        {
            PostDevice("ContactDeleteGroup", joValue, (device, v) =>
            {
                var ids = Strings(v["Items"]);
                // The groups are deleted first. If the device refuses, Invoke throws and the
                // contacts are left unchanged.
                Invoke(device, new { Op = "Delete", ContactGroups.Category, IDs = ids });
                UpdateContactGroups(device, ids, null);
                // The answer is true whenever both steps finished without an exception.
                return true;
            });
        }

        private void PostResponseContactUpdateGroupName(JToken joValue)
        {
            PostDevice("ContactUpdateGroupName", joValue, (device, v) =>
            {
                // The group is updated by ID with the new name. The contacts are then renamed
                // using the ID from the device's answer, not the page's GroupID.
                var group = UpdateItems(device, ContactGroups, new XPhoneBaseItem[] { new ContactGroupInfo { ID = Convert.ToString(v["GroupID"]), GroupName = Convert.ToString(v["Name"]) } }).FirstOrDefault();
                UpdateContactGroups(device, new[] { group.ID }, Convert.ToString(v["Name"]));
                return group;
            });
        }

        private void PostResponseContactGetList(JToken joValue)
        {
            PostItemList("ContactGetList", joValue, Contacts);
        }

        /// <summary>
        /// A head image on this computer larger than 514x514 is scaled down to fit first, into a
        /// temporary file deleted once the device has it.
        /// </summary>
        private void PostResponseContactUpdate(JToken joValue)
        {
            PostDevice("ContactUpdate", joValue, (device, v) =>
            {
                var contact = v["Item"].ToObject<ContactInfo>();
                string file = null;
                // Only a Head that names an existing local file is processed; any other Head value
                // is sent to the device unchanged.
                if (!string.IsNullOrEmpty(contact.Head) && File.Exists(contact.Head))
                {
                    using (var head = Image.FromFile(contact.Head))
                    {
                        // The ratio is capped at 1, so images are never enlarged. Example with a
                        // 514x514 limit: a 1028x771 image gives min(0.5, 0.667) = 0.5 and becomes
                        // 514x386, because Math.Round takes 385.5 to the even 386. A 300x200 image
                        // keeps ratio 1 and its size but is still re-saved as a PNG.
                        double ratio = Math.Min(1.0, Math.Min(MaxHeadSize.Width * 1.0 / head.Width, MaxHeadSize.Height * 1.0 / head.Height));
                        var size = new Size((int)Math.Round(head.Width * ratio), (int)Math.Round(head.Height * ratio));
                        file = ".png".GetTempFilePath();
                        using (var scaled = head.ScaleImage(size, ImageLayout.Stretch, InterpolationMode.HighQualityBicubic))
                        {
                            scaled.Save(file, ImageFormat.Png);
                        }
                        // The contact now points at the temporary PNG and is marked so that its
                        // head is updated.
                        contact.Head = file;
                        contact.UpdateHead = OperationType.Update;
                    }
                }
                try
                {
                    return UpdateItems(device, Contacts, new XPhoneBaseItem[] { contact }).FirstOrDefault();
                }
                finally
                {
                    // The temporary file is deleted whether the update succeeded or threw. A Head
                    // that was not processed leaves file null, so nothing is deleted.
                    if (file != null)
                    {
                        File.Delete(file);
                    }
                }
            });
        }

        private void PostResponseContactImport(JToken joValue)
        {
            PostItemImport("ContactImport", joValue, Contacts);
        }

        private void PostResponseContactExport(JToken joValue)
        {
            PostItemExport("ContactExport", joValue, Contacts);
        }

        private void PostResponseContactDeleteMul(JToken joValue)
        {
            PostItemDelete("ContactDeleteMul", joValue, Contacts);
        }

        /// <summary>
        /// Moves the contacts of Items out of group From (if given) into group Group.
        /// </summary>
        private void PostResponseContactMoveMul(JToken joValue)
        {
            PostDevice("ContactMoveMul", joValue, (device, v) =>
            {
                var ids = Strings(v["Items"]);
                string from = Convert.ToString(v["From"]);
                // The target group is looked up by ID in the device's full group list. If it is
                // not found, the answer is ERROR_NotFound before any contact changes.
                var group = ListItems(device, ContactGroups).Cast<ContactGroupInfo>().FirstOrDefault(g => g.ID == Convert.ToString(v["Group"]));
                if (group == null)
                {
                    throw new XPhoneException(XPhone_ErrorCode.ERROR_NotFound);
                }
                var contacts = ListItems(device, Contacts).Cast<ContactInfo>().Where(c => ids.Contains(c.ID)).ToArray();
                foreach (var contact in contacts)
                {
                    // Example: groups [A, B] with From A and Group C give [B, C]. A contact
                    // already in C still ends with C only once, because the target is filtered out
                    // before it is appended. A missing From becomes an empty string and removes
                    // only a group with an empty ID. A null Group list counts as empty.
                    contact.Group = (contact.Group ?? new ContactGroupInfo[0]).Where(g => g.ID != from && g.ID != group.ID).Concat(new[] { group }).ToArray();
                }
                // The answer is the contacts as the device returns them after the Update; IDs in
                // Items that match no contact are ignored.
                return UpdateItems(device, Contacts, contacts);
            });
        }
        #endregion

        #region Call history
        private void PostResponseCallHistoryGetList(JToken joValue)
        {
            PostItemList("CallHistoryGetList", joValue, CallHistory);
        }

        private void PostResponseCallHistoryDeleteMul(JToken joValue)
        {
            PostItemDelete("CallHistoryDeleteMul", joValue, CallHistory);
        }

        private void PostResponseCallMake(JToken joValue)
        {
            // The device's answer to Call is read as call history; its first entry, or null, is
            // the answer.
            PostDevice("CallMake", joValue, (device, v) => CallHistory.Read(Invoke(device, new { Op = "Call", CallHistory.Category, Phone = Convert.ToString(v["Phone"]) })).FirstOrDefault());
        }
        #endregion

        #region Message
        private void PostResponseMessageGetList(JToken joValue)
        {
            PostItemList("MessageGetList", joValue, Messages);
        }

        private void PostResponseMessageDeleteMul(JToken joValue)
        {
            PostItemDelete("MessageDeleteMul", joValue, Messages);
        }

        private void PostResponseMessageExport(JToken joValue)
        {
            PostItemExport("MessageExport", joValue, Messages);
        }

        /// <summary>
        /// The device reports the sent message through XPhoneNotifyAuto, which answers the page.
        /// </summary>
        private void PostResponseMessageSend(JToken joValue)
        {
            PostDevice("MessageSend", joValue, (device, v) =>
            {
                string param = GetStringParameter();
                // The pending request is registered under a fresh Param before the device is
                // called, so a report that arrives while Invoke is running already finds it. Its
                // ToValue reads the report as a message.
                MessageSendParaDict[param] = new PendingRequest { Key = "MessageSend", ID = Convert.ToString(v["ID"]), ToValue = xml => Messages.Read(xml).FirstOrDefault() };
                try
                {
                    Invoke(device, new { Op = "Send", Messages.Category, Phone = Convert.ToString(v["Phone"]), Content = Convert.ToString(v["Content"]), Param = param });
                }
                catch
                {
                    // When the call fails, the entry is removed so no stale request waits in the
                    // dictionary; the rethrow lets PostWork answer with the error.
                    MessageSendParaDict.Remove(param);
                    throw;
                }
                // NoAnswer keeps PostWork silent; the page gets its single answer from the
                // notifier.
                return NoAnswer;
            });
        }
        #endregion

        #region Bookmark
        /// <summary>
        /// Bookmarks use every generic helper: list, update, import, export and delete.
        /// </summary>
        private void PostResponseBookMarkGetList(JToken joValue)
        {
            PostItemList("BookMarkGetList", joValue, Bookmarks);
        }

        private void PostResponseBookMarkUpdate(JToken joValue)
        {
            PostItemUpdate("BookMarkUpdate", joValue, Bookmarks);
        }

        private void PostResponseBookMarkImport(JToken joValue)
        {
            PostItemImport("BookMarkImport", joValue, Bookmarks);
        }

        private void PostResponseBookMarkExport(JToken joValue)
        {
            PostItemExport("BookMarkExport", joValue, Bookmarks);
        }

        private void PostResponseBookMarkDeleteMul(JToken joValue)
        {
            PostItemDelete("BookMarkDeleteMul", joValue, Bookmarks);
        }
        #endregion

        #region Notes
        /// <summary>
        /// Notes support the same five operations as bookmarks. Messages have no update or import,
        /// and call history has only list, delete and the call itself.
        /// </summary>
        private void PostResponseNotesGetList(JToken joValue)
        {
            PostItemList("NotesGetList", joValue, Notes);
        }

        private void PostResponseNotesUpdate(JToken joValue)
        {
            PostItemUpdate("NotesUpdate", joValue, Notes);
        }

        private void PostResponseNotesImport(JToken joValue)
        {
            PostItemImport("NotesImport", joValue, Notes);
        }

        private void PostResponseNotesExport(JToken joValue)
        {
            PostItemExport("NotesExport", joValue, Notes);
        }

        private void PostResponseNotesDeleteMul(JToken joValue)
        {
            PostItemDelete("NotesDeleteMul", joValue, Notes);
        }
        #endregion
    }
}
