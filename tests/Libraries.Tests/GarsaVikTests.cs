/*
 * Tests the GarsaVik file operations, categories, workflows, fault translation and sign-on against
 * the content server that ContentServer.Program.Start runs over a private copy of content.xml. The
 * constructor copies the data, picks a free loopback port, starts the server and points the shared
 * CContext at it. Dispose stops the server and deletes the copy. xUnit makes a new instance for
 * each test, so each test starts from unchanged data. Stored rereads the copy after an operation
 * to check what the server wrote back.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Web.Services.Protocols;
using System.Xml;
using GarsaVik.DataProvider;
using GarsaVik.DataProvider.Data;
using GarsaVik.DataProvider.Transformers;
using GarsaVik.Helper;
using GarsaVik.Webservices;
using GarsaVik.WebserviceWrappers;
using GarsaVik.WSException;
using GarsaVik.WSOperationMgr;
using TalveRa.DataStructures;
using TalveRa.WSException;
using Xunit;

// The file operations of 004 against the content-server stand-in, started here on its sample
// data (a copy, which it writes back after each change).
public class GarsaVikTests : IDisposable
{
    /// <summary>
    /// A GUID in the name gives each instance its own data file, so tests running side by side do
    /// not change each other's data.
    /// </summary>
    readonly string data = Path.Combine(Path.GetTempPath(), "content-" + Guid.NewGuid().ToString("N") + ".xml");
    readonly HttpListener server;
    /// <summary>
    /// Passed by ref to every library call. The constructor fills in its server fields before any
    /// test runs.
    /// </summary>
    CContext ctx = new CContext();

    public GarsaVikTests()
    {
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "content.xml"), data);
        // Binding port 0 makes the OS choose a free loopback port. The probe is stopped at once so
        // that the server can bind the port that was read.
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        server = ContentServer.Program.Start(data, port);
        ctx.SRVURL = "http://127.0.0.1";
        ctx.PORT = port.ToString();
        ctx.SRVDIR = ctx.REMOVEWSPATH;
    }

    public void Dispose()
    {
        // Stops the server before deleting the file, so it is no longer writing back to the copy
        // when it goes.
        server.Stop();
        File.Delete(data);
    }

    XmlElement Stored(string path)
    {
        XmlDocument doc = new XmlDocument();
        // Loaded fresh on each call, so the result shows the server's latest write rather than a
        // cached tree.
        doc.Load(data);
        // Each non-empty path segment becomes an item step. For example, "/Projects/plan.doc"
        // splits to "", "Projects", "plan.doc" and gives
        // /content/item/item[@name='Projects']/item[@name='plan.doc']. When nothing matches, the
        // result is null, which the Assert.Null checks rely on.
        return (XmlElement)doc.SelectSingleNode("/content/item" + string.Concat(Array.ConvertAll(path.Split('/'), p => p.Length == 0 ? "" : "/item[@name='" + p + "']")));
    }

    [Fact]
    public void DiscoverFindsTheServices()
    {
        // Discovery is expected to return 0, unlike the file operations below, which are expected
        // to return 25000.
        Assert.Equal(0, new WSDiscovery().DiscoverWebService(ref ctx));
    }

    [Fact]
    public void HomeFolderIsTheUsersPersonalWorkspace()
    {
        string home = null;
        Assert.Equal(25000, new WSUserConfig().GetUserHomeFolder(ref ctx, ref home));
        Assert.Equal("/Users/jdoe", home);
    }

    [Fact]
    public void RenameGivesTheDocumentItsNewName()
    {
        // The destination comes first and the source second: afterwards the old name is gone and
        // id 11 sits under plan2.doc.
        Assert.Equal(25000, new WSFileOpsManager().Rename(ref ctx, "/Projects/plan2.doc", "/Projects/plan.doc"));

        Assert.Null(Stored("/Projects/plan.doc"));
        Assert.Equal("11", Stored("/Projects/plan2.doc").GetAttribute("id"));
    }

    [Fact]
    public void CopyPutsANewDocumentOfTheSameSizeBesideTheOriginal()
    {
        Assert.Equal(25000, new WSFileOpsManager().Copy(ref ctx, "/Users/jdoe/plan.doc", "/Projects/plan.doc"));

        Assert.NotNull(Stored("/Projects/plan.doc"));
        // The copy is a new item, so its id differs from the source's 11, and it carries the same
        // SIZE.
        Assert.NotEqual("11", Stored("/Users/jdoe/plan.doc").GetAttribute("id"));
        Assert.Equal("4096", Stored("/Users/jdoe/plan.doc").SelectSingleNode("v[@n='SIZE']").InnerText);
    }

    [Fact]
    public void MakeRecordFilesTheDocumentWithTheCategoryDefaultsOnce()
    {
        WSFileOpsManager ops = new WSFileOpsManager();
        Assert.Equal(25000, ops.MakeRecord(ref ctx, "/Projects/budget.xls"));
        Assert.Equal("true", Stored("/Projects/budget.xls").SelectSingleNode("v[@n='IS_RECORD']").InnerText);
        Assert.Equal("7 years", Stored("/Projects/budget.xls").SelectSingleNode("custom/v[@n='Retention']").InnerText);

        // A second MakeRecord on a document that is already a record returns 25009 rather than
        // 25000.
        Assert.Equal(25009, ops.MakeRecord(ref ctx, "/Projects/budget.xls"));
    }

    [Fact]
    public void SizeSumsTheFolderTreesDocumentsExactlyInKB()
    {
        // 4096 + 1500 + 900 + 2600 bytes: the KB of the sum, not whole KB per document.
        float size = 0;
        int count = 0;
        // size and count are passed by ref and come back filled in.
        Assert.Equal(25000, new WSFileOpsManager().CalculateSizeOnURL(ref ctx, "/Projects", ref size, ref count));
        // 9096 / 1024 = 8.8828125 KB. Both sides perform the same float division, so exact
        // equality holds.
        Assert.Equal(9096 / 1024f, size);
        Assert.Equal(4, count);

        // A document over 2 GB (5,000,000,000 bytes in place of 2600) counts in full, in both forms.
        WSManager.GetFileManager(ref ctx).updateDocument(14, WsUtil.newNamedValueArray(new object[,] { { "SIZE", 5000000000L } }), null);
        // size and count arrive still holding the first call's results. The expected values equal
        // the new sum alone, so each call sets them rather than adding to them.
        Assert.Equal(25000, new WSFileOpsManager().CalculateSizeOnURL(ref ctx, "/Projects", ref size, ref count));
        // 4096 + 1500 + 900 + 5,000,000,000 = 5,000,006,496 bytes, which is more than
        // Int32.MaxValue (2,147,483,647). An int total would overflow here.
        Assert.Equal(5000006496L / 1024f, size);
        // The static WSFileOpsUtility form must give the same totals as the WSFileOpsManager
        // instance method.
        Assert.Equal(25000, WSFileOpsUtility.CalculateSizeOnURL(ref ctx, "/Projects", ref size, ref count));
        Assert.Equal(5000006496L / 1024f, size);
        Assert.Equal(4, count);

        // A folder that does not resolve is a failure, not an empty folder.
        Assert.Equal(25001, WSFileOpsUtility.CalculateSizeOnURL(ref ctx, "/Nope", ref size, ref count));
    }

    static object Value(NamedValue[] values, string name)
    {
        // Returns the value of the first entry with the given name.
        return Array.Find(values, nv => nv.name == name).value;
    }

    [Fact]
    public void ADocumentsCategoriesLoadForTheirClassesWithTheirUnsetValues()
    {
        // invoice.doc's Invoice (260) and Review (261) categories; Invoice has a Customer, no Amount.
        CommonManagerServiceWrapper cm = WSManager.GetCommonManager(ref ctx);
        // The categories come back in the order their ids were asked for: 260 maps to class 300
        // and 261 to class 310.
        CategoryDataObject[] cats = CategoryDataObject.getCategories(ref cm, 41, new long[] { 260, 261 });

        Assert.Equal(300L, Value((NamedValue[])cats[0].getCategoryDef().value, TalveRa.Define.Options.CATEGORY_ID));
        Assert.Equal(310L, Value((NamedValue[])cats[1].getCategoryDef().value, TalveRa.Define.Options.CATEGORY_ID));
        ArrayList attrs = (ArrayList)cats[0].get(MetadataDataObject.ATTRIBUTES);
        Assert.Equal("Fabrikam", ((AttributeDataObject)attrs[0]).getAttributeValue());
        // The second attribute has no stored value, and it is still loaded, with a null value.
        Assert.Null(((AttributeDataObject)attrs[1]).getAttributeValue());
    }

    [Fact]
    public void WorkflowParametersComeFromTheSelectionsConfigurationWhereItHasOne()
    {
        // A conflict without info entries: the configuration is that of the selection, /Approvals.
        WorkflowConflictResolutionDataProvider provider = new WorkflowConflictResolutionDataProvider();
        // With no info entries, the provider has nothing in the conflict to read a configuration
        // from, so it uses the selection 30.
        provider.initialize(ref ctx, new FdkExceptionEntry { info = new NamedValue[0] }, new SessionCtx { OPERATION = "delete", SELECTIONID = 30 });
        Assert.Equal(400L, provider.getWorkflow().get(TalveRa.Define.Attributes.ID));
        Assert.Equal(5, provider.getWorkflow().getAttributes().Count);

        // /Projects has no workflow for deleting.
        Assert.Null(WorkflowDataObject.newWorkFlowConfig(ref ctx, null, new SessionCtx { OPERATION = "delete", SELECTIONID = 10 }));
    }

    [Fact]
    public void AnAttributeOverrideTargetsTheClassItIsMadeFor()
    {
        AttributeDataObject attr = AttributeDataObject.newAttribute();
        attr.setEffectivePrompt(false);
        // The override definition built for class 310 names 310 as its category class.
        Assert.Equal(310L, Value((NamedValue[])attr.getOverrideDef(310).value, TalveRa.Define.Attributes.ATTRIBUTE_OVERRIDE_CATEGORY_CLASS));
    }

    /// <summary>
    /// A minimal concrete DataObject, so that the test can call the base constructor with its own
    /// data and transforms list. The third argument is left null.
    /// </summary>
    sealed class Loaded : DataObject
    {
        public Loaded(HybridDictionary data, ArrayList transforms) : base(data, transforms, null) { }
    }

    [Fact]
    public void ATransformedAttributeReadsAsItsValue()
    {
        Loaded item = new Loaded(new HybridDictionary { { TalveRa.Define.Attributes.TYPE, "DOCUMENT" } }, new ArrayList { AttributeTransformers.IS_DOCUMENT });
        // The data holds only TYPE. "isDocument" is produced by the IS_DOCUMENT transform when it
        // is read.
        Assert.Equal(true, item.get("isDocument"));
    }

    [Fact]
    public void MoveTakesTheDocumentToTheOtherFolderUnderItsNewName()
    {
        Assert.Equal(25000, new WSFileOpsManager().Move(ref ctx, "/Users/jdoe/budget-2.xls", "/Projects/budget.xls"));

        Assert.Null(Stored("/Projects/budget.xls"));
        Assert.Equal("12", Stored("/Users/jdoe/budget-2.xls").GetAttribute("id"));
    }

    [Fact]
    public void DeleteIsRefusedForALockedItemAndWhereTheServerDenies()
    {
        WSFileOpsManager ops = new WSFileOpsManager();
        // A locked item gives a return code and no exception.
        Assert.Equal(25013, ops.Delete(ref ctx, "/Projects/locked.doc"));
        // The server's refusal for Archive comes out as a thrown WSFrameworkException carrying
        // 25891.
        Assert.Equal(25891, Assert.Throws<WSFrameworkException>(() => ops.Delete(ref ctx, "/Projects/Archive")).GetErrorCode());
        // The refused delete leaves the folder in the stored data.
        Assert.NotNull(Stored("/Projects/Archive"));
    }

    static SoapException Fault(System.Action call)
    {
        // Runs the server call and hands back its SoapException. The test fails if the call throws
        // nothing.
        return Assert.Throws<SoapException>(() => call());
    }

    [Fact]
    public void ConflictFaultsBecomeTheActionsThatResolveThem()
    {
        FileManagerServiceWrapper files = WSManager.GetFileManager(ref ctx);
        // One value set: the name plan.doc and destination folder 20, for copying item 11 there.
        NamedValueSet[] toInvoices = WsUtil.newNamedValueSetArray(WsUtil.newNamedValueArray(new object[,] { { "NAME", "plan.doc" }, { "OPT.DESTFOLDER", 20L } }));

        GarsaVik.WSException.Action metadata = WSFdkExceptionMgr.TranslateExceptionToAction(Fault(() => files.copy(new long[] { 11 }, null, toInvoices)));
        Assert.Equal(ActionID.OD_APPLY_METADATA, metadata.ACTION);
        // infoMap is keyed by info name. The missing-metadata entry lists the classes 300 and 310
        // that still need values.
        Assert.Equal(new long[] { 300, 310 }, ((FdkExceptionEntry)metadata.PARAM).infoMap()["ECM.EXCEPTIONINFO.MissingMetaData"]);

        GarsaVik.WSException.Action workflow = WSFdkExceptionMgr.TranslateExceptionToAction(Fault(() => files.delete(new long[] { 31 }, null, null)));
        Assert.Equal(ActionID.OD_APPLY_WRKFLWPARAM, workflow.ACTION);
        // The first info entry of the delete conflict carries the workflow id 400.
        Assert.Equal(400L, ((FdkExceptionEntry)workflow.PARAM).info[0].value);

        // Any other fault is no conflict: it is thrown as the framework's error.
        Assert.Equal(25551, Assert.Throws<WSFrameworkException>(() =>
            WSFdkExceptionMgr.TranslateExceptionToAction(Fault(() => files.delete(new long[] { 999 }, null, null)))).GetErrorCode());
    }

    [Fact]
    public void FailureReasonNamesWhatKeepsAnItemFromBeingDeleted()
    {
        // Starts from IS_RECORD false and then sets one key. For "IS_RECORD" the indexer replaces
        // the false, so each case tests exactly one condition.
        Func<string, object, int> reason = (name, value) =>
        {
            HybridDictionary attrs = new HybridDictionary { { "IS_RECORD", false } };
            attrs[name] = value;
            return ClientUtils.FailureReason(ref attrs);
        };
        Assert.Equal(25011, reason("IS_RECORD", true));
        Assert.Equal(25012, reason("CHECKED_OUT_BY", new Item()));
        // An empty LOCKS array still produces 25499.
        Assert.Equal(25499, reason("LOCKS", new Item[0]));
    }

    [Fact]
    public void SignOnReturnsTheSessionCookieTheSignInPageSets()
    {
        string cookie = null;
        Assert.Equal(0, new SSOMgr().GetSSOCookie(ref ctx, ref cookie, false));
        // The cookie must be a single name=value pair with no ';' attributes after it.
        Assert.Matches("^ODBSAMLToken1=[^;]+$", cookie);
    }

    [Fact]
    public void CannotUpdateItemFaultMapsToItsCode()
    {
        Assert.Equal(25556, TalveRa.Define.FdkErrorCodes.GetValue("ORACLE.FDK.CannotUpdateItem"));
    }
}
