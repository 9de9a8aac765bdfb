// Stand-in for CDO for Exchange (the CDO library): messages, contacts (persons) and folders bound to
// items of the stand-in store, their fields being the item's fields.
using System;
using System.IO;
using System.Runtime.InteropServices;
using Stubs;

namespace CDO
{
    [ComImport, Guid("CD000020-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(MessageClass))]
    public interface Message : IMessage { }

    [ComImport, Guid("CD000106-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(PersonClass))]
    public interface Person : IPerson { }

    [ComImport, Guid("CD000132-8B95-11D1-82DB-00C04FB1625D"), CoClass(typeof(FolderClass))]
    public interface Folder : IFolder { }

    /// <summary>An object whose data source is an item of the store: opened by URL, over an ADO record, or over another object.</summary>
    public abstract class StoreObject : IDataSource
    {
        protected StoreItem Item;

        public IDataSource DataSource => this;
        public interop.ado25.Fields Fields => new interop.ado25.Fields(Item ?? throw Home.Fail("The object is not open."));

        public void Open(string SourceURL, object ActiveConnection, interop.ado25.ConnectModeEnum Mode, interop.ado25.RecordCreateOptionsEnum CreateOptions,
            interop.ado25.RecordOpenOptionsEnum Options, string UserName, string Password) => Item = StoreItem.Open(SourceURL, true);

        /// <summary>Over a record: bound to its item. Over another object: a copy of its content, bound to no item until saved.</summary>
        public void OpenObject(object Source, string InterfaceName)
        {
            if (Source is ADODB._Record record) { Item = StoreItem.Open(Convert.ToString(record.Source), true); return; }
            var other = ((StoreObject)Source).Item;
            Item = new StoreItem(other.Url);
            Item.Parse(other.Text);
        }

        public void Save() => Item.Save();

        /// <summary>Saves the content as a new item of the folder, which must exist, and binds to it.</summary>
        public void SaveToContainer(string ContainerURL, object ActiveConnection, interop.ado25.ConnectModeEnum Mode, interop.ado25.RecordCreateOptionsEnum CreateOptions,
            interop.ado25.RecordOpenOptionsEnum Options, string UserName, string Password)
        {
            if (!Directory.Exists(StoreItem.PathOf(ContainerURL))) throw Home.Fail("The folder does not exist: " + ContainerURL);
            var copy = new StoreItem(ContainerURL.TrimEnd('/') + "/" + Guid.NewGuid().ToString("N") + ".EML");
            copy.Parse(Item.Text);
            copy.Save();
            Item = copy;
        }

        public void SaveTo(string SourceURL, object ActiveConnection, interop.ado25.ConnectModeEnum Mode, interop.ado25.RecordCreateOptionsEnum CreateOptions,
            interop.ado25.RecordOpenOptionsEnum Options, string UserName, string Password) => throw new NotSupportedException();
        public void SaveToObject(object Source, string InterfaceName) => throw new NotSupportedException();
    }

    /// <summary>A message; its body part's stream is the whole message after two lines, as the store gives it.</summary>
    public class MessageClass : StoreObject, Message, IBodyPart
    {
        public IBodyPart BodyPart => this;
        public interop.ado25.Stream GetStream() => new interop.ado25.Stream("\r\n\r\n" + Item.Text);
        public object GetInterface(string Interface) => throw new NotSupportedException();
    }

    public class PersonClass : StoreObject, Person
    {
        public string Email => Item.Get("urn:schemas:contacts:email1");
        public string Email2 => Item.Get("urn:schemas:contacts:email2");
        public string Email3 => Item.Get("urn:schemas:contacts:email3");
    }

    public class FolderClass : StoreObject, Folder { }
}
