using System;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Web.Services.Protocols;
using System.Xml;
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
    readonly string data = Path.Combine(Path.GetTempPath(), "content-" + Guid.NewGuid().ToString("N") + ".xml");
    readonly HttpListener server;
    CContext ctx = new CContext();

    public GarsaVikTests()
    {
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "content.xml"), data);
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
        server.Stop();
        File.Delete(data);
    }

    XmlElement Stored(string path)
    {
        XmlDocument doc = new XmlDocument();
        doc.Load(data);
        return (XmlElement)doc.SelectSingleNode("/content/item" + string.Concat(Array.ConvertAll(path.Split('/'), p => p.Length == 0 ? "" : "/item[@name='" + p + "']")));
    }

    [Fact]
    public void DiscoverFindsTheServices()
    {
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
        Assert.Equal(25000, new WSFileOpsManager().Rename(ref ctx, "/Projects/plan2.doc", "/Projects/plan.doc"));

        Assert.Null(Stored("/Projects/plan.doc"));
        Assert.Equal("11", Stored("/Projects/plan2.doc").GetAttribute("id"));
    }

    [Fact]
    public void CopyPutsANewDocumentOfTheSameSizeBesideTheOriginal()
    {
        Assert.Equal(25000, new WSFileOpsManager().Copy(ref ctx, "/Users/jdoe/plan.doc", "/Projects/plan.doc"));

        Assert.NotNull(Stored("/Projects/plan.doc"));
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

        Assert.Equal(25009, ops.MakeRecord(ref ctx, "/Projects/budget.xls"));
    }

    [Fact]
    public void SizeCountsTheFolderTreesDocumentsInWholeKB()
    {
        float size = 0;
        int count = 0;
        Assert.Equal(25000, new WSFileOpsManager().CalculateSizeOnURL(ref ctx, "/Projects", ref size, ref count));
        Assert.Equal(7f, size);
        Assert.Equal(4, count);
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
        Assert.Equal(25013, ops.Delete(ref ctx, "/Projects/locked.doc"));
        Assert.Equal(25891, Assert.Throws<WSFrameworkException>(() => ops.Delete(ref ctx, "/Projects/Archive")).GetErrorCode());
        Assert.NotNull(Stored("/Projects/Archive"));
    }

    static SoapException Fault(System.Action call)
    {
        return Assert.Throws<SoapException>(() => call());
    }

    [Fact]
    public void ConflictFaultsBecomeTheActionsThatResolveThem()
    {
        FileManagerServiceWrapper files = WSManager.GetFileManager(ref ctx);
        NamedValueSet[] toInvoices = WsUtil.newNamedValueSetArray(WsUtil.newNamedValueArray(new object[,] { { "NAME", "plan.doc" }, { "OPT.DESTFOLDER", 20L } }));

        GarsaVik.WSException.Action metadata = WSFdkExceptionMgr.TranslateExceptionToAction(Fault(() => files.copy(new long[] { 11 }, null, toInvoices)));
        Assert.Equal(ActionID.OD_APPLY_METADATA, metadata.ACTION);
        Assert.Equal(new long[] { 300, 310 }, ((FdkExceptionEntry)metadata.PARAM).infoMap()["ECM.EXCEPTIONINFO.MissingMetaData"]);

        GarsaVik.WSException.Action workflow = WSFdkExceptionMgr.TranslateExceptionToAction(Fault(() => files.delete(new long[] { 31 }, null, null)));
        Assert.Equal(ActionID.OD_APPLY_WRKFLWPARAM, workflow.ACTION);
        Assert.Equal(400L, ((FdkExceptionEntry)workflow.PARAM).info[0].value);

        // Any other fault is no conflict: it is thrown as the framework's error.
        Assert.Equal(25551, Assert.Throws<WSFrameworkException>(() =>
            WSFdkExceptionMgr.TranslateExceptionToAction(Fault(() => files.delete(new long[] { 999 }, null, null)))).GetErrorCode());
    }

    [Fact]
    public void FailureReasonNamesWhatKeepsAnItemFromBeingDeleted()
    {
        Func<string, object, int> reason = (name, value) =>
        {
            HybridDictionary attrs = new HybridDictionary { { "IS_RECORD", false } };
            attrs[name] = value;
            return ClientUtils.FailureReason(ref attrs);
        };
        Assert.Equal(25011, reason("IS_RECORD", true));
        Assert.Equal(25012, reason("CHECKED_OUT_BY", new Item()));
        Assert.Equal(25499, reason("LOCKS", new Item[0]));
    }

    [Fact]
    public void SignOnReturnsTheSessionCookieTheSignInPageSets()
    {
        string cookie = null;
        Assert.Equal(0, new SSOMgr().GetSSOCookie(ref ctx, ref cookie, false));
        Assert.Matches("^ODBSAMLToken1=[^;]+$", cookie);
    }

    [Fact]
    public void CannotUpdateItemFaultMapsToItsCode()
    {
        Assert.Equal(25556, TalveRa.Define.FdkErrorCodes.GetValue("ORACLE.FDK.CannotUpdateItem"));
    }
}
