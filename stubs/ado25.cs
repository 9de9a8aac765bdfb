// Stand-in for the ADO type library's interop as CDO uses it (interop.ado25): the same fields on the
// stand-in store as ADODB's, and a text stream.
using Stubs;

namespace interop.ado25
{
    public enum ConnectModeEnum { adModeUnknown = 0, adModeRead = 1, adModeWrite = 2, adModeReadWrite = 3, adModeShareDenyRead = 4, adModeShareDenyWrite = 8, adModeShareExclusive = 12, adModeShareDenyNone = 16, adModeRecursive = 0x400000 }
    public enum RecordCreateOptionsEnum { adFailIfNotExists = -1, adCreateNonCollection = 0, adCreateCollection = 0x2000, adOpenIfExists = 0x2000000, adCreateOverwrite = 0x4000000, adCreateStructDoc = unchecked((int)0x80000000) }
    public enum RecordOpenOptionsEnum { adOpenRecordUnspecified = -1, adOpenSource = 0x800000, adOpenOutput = 0x800000, adOpenAsync = 0x1000, adDelayFetchStream = 0x4000, adDelayFetchFields = 0x8000, adOpenExecuteCommand = 0x10000 }

    public class Fields : ADODB.Fields
    {
        public Fields(StoreItem item) : base(item) { }
        /// <summary>A CDO object's Update commits to the object; its data source's Save writes the item.</summary>
        public new void Update() { }
    }

    public class Stream
    {
        string text;
        public Stream(string text) { this.text = text; }
        public string ReadText(int NumChars = -1) => NumChars < 0 || NumChars >= text.Length ? text : text.Substring(0, NumChars);
        public void Close() { }
    }
}
