/*
 * Defines XmlSerializer data classes for bookmarks, contacts, files, short messages and notes,
 * plus root wrapper types that each map an array to one XML document. All the items build on
 * XPhoneBaseItem, whose fields are written as XML attributes. Each default initializer matches its
 * [DefaultValue], so a newly built item writes no attribute or element for members still at their
 * defaults. When such a member is absent on read, the initializer value is kept. String fields
 * with no initializer start as null, and they are left out whether null or empty.
 */
using System;
using System.Xml.Serialization;
using System.ComponentModel;

namespace RenraRix.Data.Type
{
    using XPhoneLib;

    public class BookmarkInfo : XPhoneBaseItem
    {
        [XmlAttribute]
        [DefaultValue(1)]
        public int BookMark = 1;
        [XmlAttribute]
        [DefaultValue("")]
        public string ParentID;
        [XmlAttribute]
        [DefaultValue(1)]
        public int Position = 1;
        [DefaultValue("")]
        public string Title;
        [DefaultValue("")]
        public string WebSite;
    }

    /// <summary>
    /// Uses the same root and item names ("Notes"/"Note") as XmlNotesInfo, so the root element
    /// alone does not tell which of the two types a document was written from.
    /// </summary>
    [XmlRoot("Notes")]
    public class XmlBookmarkInfo
    {
        /// <summary>
        /// [XmlElement] on an array puts each Note directly under the root, with no wrapping list
        /// element.
        /// </summary>
        [XmlElement("Note")]
        public BookmarkInfo[] Bookmarks;
    }

    /// <summary>
    /// 联系人信息
    /// </summary>
    public class ContactInfo : ContactBaseItem
    {
        /// <summary>
        /// 账户名
        /// </summary>
        [DefaultValue("")]
        public string AcountName;

        /// <summary>
        /// 职称
        /// </summary>
        [DefaultValue("")]
        public string Job;

        /// <summary>
        /// 公司名称
        /// </summary>
        [DefaultValue("")]
        public string Company;

        /// <summary>
        /// 部门
        /// </summary>
        [DefaultValue("")]
        public string Department;

        /// <summary>
        /// 常用名
        /// </summary>
        [DefaultValue("")]
        public string FirstName;

        /// <summary>
        /// 姓氏
        /// </summary>
        [DefaultValue("")]
        public string LastName;

        /// <summary>
        /// 中间名
        /// </summary>
        [DefaultValue("")]
        public string Middle;

        /// <summary>
        /// 昵称
        /// </summary>
       [DefaultValue("")]
        public string NickerName;

        /// <summary>
        /// 联系人头像文件名
        /// </summary>
        [DefaultValue("")]
        public string Head;

        /// <summary>
        /// 联系人更新操作类型
        /// </summary>
        [XmlAttribute]
        [DefaultValue(OperationType.None)]
        public OperationType UpdateHead;

        /// <summary>
        /// [XmlArray] with [XmlArrayItem] nests items in a wrapper, e.g.
        /// &lt;AddressList&gt;&lt;Address City="..."/&gt;&lt;/AddressList&gt;. A null array writes
        /// no wrapper.
        /// </summary>
        [XmlArray("AddressList"), XmlArrayItem("Address")]
        public AddressInfo[] Address;

        [XmlArray("EmailList"), XmlArrayItem("Email")]
        public EmailInfo[] Email;

        [XmlArray("GroupList"), XmlArrayItem("GroupName")]
        public ContactGroupInfo[] Group;

        [XmlArray("IMList"), XmlArrayItem("IM")]
        public IMInfo[] IM;

        [XmlArray("PhoneList"), XmlArrayItem("Phone")]
        public PhoneInfo[] Phone;

        /// <summary>
        /// 备注
        /// </summary>
        [DefaultValue("")]
        public string Note;
    }

    [XmlRoot("Contacts")]
    public class XmlContacts
    {
        /// <summary>
        /// Each Contact element sits directly under the Contacts root.
        /// </summary>
        [XmlElement("Contact")]
        public ContactInfo[] Contacts;
    }

    public class XPhoneBaseItem
    {
        /// <summary>
        /// Held as a string. The "-1" default means an item that has not been given an ID.
        /// </summary>
        [XmlAttribute]
        [DefaultValue("-1")]
        public string ID = "-1";

        [XmlAttribute]
        [DefaultValue(1)]
        public int CanDeleteSelf = 1;

        [XmlAttribute]
        [DefaultValue(1)]
        public int Exist = 1;

        [XmlAttribute]
        [DefaultValue("")]
        public string ShowName;

        [XmlAttribute]
        [DefaultValue("")]
        public string Param;

        /// <summary>
        /// An enum attribute is written as the member's name, and is omitted while it equals None.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(OperationType.None)]
        public OperationType Operator;
    }

    public class ContactBaseItem : XPhoneBaseItem
    {
        [XmlAttribute]
        [DefaultValue("")]
        public string Label;

        [XmlAttribute]
        [DefaultValue(0)]
        public int LabelType;
    }

    /// <summary>
    /// 联系人分组信息
    /// </summary>
    public class ContactGroupInfo : ContactBaseItem
    {
        /// <summary>
        /// [XmlIgnore] keeps Account and Member out of the XML, so they stay null after a round
        /// trip.
        /// </summary>
        [XmlIgnore]
        public string Account;

        /// <summary>
        /// The group name becomes the element's text, e.g. &lt;GroupName
        /// Label="..."&gt;Friends&lt;/GroupName&gt;. This only works because every inherited field
        /// is an attribute; a text member cannot share an element with child elements.
        /// </summary>
        [XmlText]
        public string GroupName;

        [XmlIgnore]
        public int[] Member;
    }

    /// <summary>
    /// 联系人地址信息
    /// </summary>
    public class AddressInfo : ContactBaseItem
    {
        [XmlAttribute]
        [DefaultValue("")]
        public string City;

        [XmlAttribute]
        [DefaultValue("")]
        public string Country;

        [XmlAttribute]
        [DefaultValue("")]
        public string CountryCode; //国家代码

        [XmlAttribute]
        [DefaultValue("")]
        public string PostalCode;

        [XmlAttribute]
        [DefaultValue("")]
        public string State;

        [XmlAttribute]
        [DefaultValue("")]
        public string Street;
    }

    /// <summary>
    /// 联系人邮箱信息
    /// </summary>
    public class EmailInfo : ContactBaseItem
    {
        /// <summary>
        /// The address is the element text and the inherited Label/LabelType are attributes.
        /// PhoneInfo and IMInfo use the same shape.
        /// </summary>
        [XmlText]
        public string Name;
    }

    /// <summary>
    /// 联系人电话信息
    /// </summary>
    public class PhoneInfo : ContactBaseItem
    {
        [XmlText]
        public string Name;
    }

    /// <summary>
    /// 联系人即时通讯信息
    /// </summary>
    public class IMInfo : ContactBaseItem
    {
        [XmlText]
        public string Name;
    }

    public class MediaBaseItem : XPhoneBaseItem
    {
        /// <summary>
        /// A long, so file sizes above int's range still round-trip.
        /// </summary>
        [XmlAttribute]
        [DefaultValue(0)]
        public long Size = 0;

        /// <summary>
        /// Without [XmlAttribute], Path is written as a child element rather than an attribute.
        /// </summary>
        [DefaultValue("")]
        public string Path;

        [XmlAttribute]
        [DefaultValue(1)]
        public int MediaType = 1;
    }

    [CLSCompliant(false)]
    public class FileInfo : MediaBaseItem
    {
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to deserialize. Declaring the
        /// copy constructor removes the implicit one, so this one must stay.
        /// </summary>
        public FileInfo()
        {
        }
        /// <summary>
        /// Copies every field declared in XPhoneBaseItem, MediaBaseItem and FileInfo. Any field
        /// added to these classes must also be copied here, or copies will silently take its
        /// default. A null argument throws NullReferenceException on the first read.
        /// </summary>
        public FileInfo(FileInfo other)
        {
            this.ID = other.ID;
            this.ShowName = other.ShowName;
            this.Param = other.Param;
            this.CanDeleteSelf = other.CanDeleteSelf;
            this.Exist = other.Exist;
            this.Operator = other.Operator;

            this.MediaType = other.MediaType;
            this.Size = other.Size;
            this.Path = other.Path;
            this.FileType = other.FileType;
            this.ModifyTime = other.ModifyTime;
        }

        [XmlAttribute]
        [DefaultValue(XPhone_FileType.FileType_File)]
        public XPhone_FileType FileType = XPhone_FileType.FileType_File;

        /// <summary>
        /// Kept as raw text; no date parsing happens in these classes. The same applies to
        /// MsgInfo.Date and NotesInfo.CreateTime.
        /// </summary>
        [XmlAttribute]
        [DefaultValue("")]
        public string ModifyTime;
    }

    /// <summary>
    /// 短消息信息
    /// </summary>
    public class MsgInfo : XPhoneBaseItem
    {
        [DefaultValue("")]
        [XmlAttribute]
        public string Date;

        [XmlAttribute]
        [DefaultValue(0)]
        public int MsgType = 0;

        [XmlAttribute]
        [DefaultValue(0)]
        public int Read = 0;

        /// <summary>
        /// Phone and Content have no [XmlAttribute], so they become child elements of Message,
        /// while Date, MsgType and Read stay attributes.
        /// </summary>
        [DefaultValue("")]
        public string Phone;

        [DefaultValue("")]
        public string Content;
    }

    [XmlRoot("Messages")]
    public class XmlMessages
    {
        [XmlElement("Message")]
        public MsgInfo[] Messages;
    }

    /// <summary>
    /// 备忘录信息类
    /// </summary>
    public class NotesInfo : XPhoneBaseItem
    {
        [DefaultValue("")]
        [XmlAttribute]
        public string ContentType;

        [XmlAttribute]
        [DefaultValue("")]
        public string CreateTime;

        [DefaultValue("")]
        [XmlAttribute]
        public string ModifyTime;

        [DefaultValue("")]
        public string Author;

        [DefaultValue("")]
        public string Subject;

        [DefaultValue("")]
        public string Content;
    }

    [XmlRoot("Notes")]
    public class XmlNotesInfo
    {
        /// <summary>
        /// Each Note sits directly under the Notes root, the same layout XmlBookmarkInfo uses.
        /// </summary>
        [XmlElement("Note")]
        public NotesInfo[] Notes;
    }
}
