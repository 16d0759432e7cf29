namespace Galtarix.DBLookup { public class DBLookupMgr { public void Init(bool b) {} public string Lookup(string a, string b) { return ""; } } }
