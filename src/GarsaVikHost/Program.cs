using System;
using TalveRa.DataStructures;
using TalveRa.Interface;
using GarsaVik.WSOperationMgr;

namespace GarsaVikHost
{
    /// <summary>
    /// Does the host program's part for the library: fills a CContext for the server, creates the
    /// library's objects as the host does and runs one job on the paths given (paths as the host's
    /// folder view shows them, "/Projects/plan.doc").
    ///     GarsaVikHost.exe http://127.0.0.1:8900 job [arguments]
    /// </summary>
    public static class Program
    {
        const string USAGE = "usage: GarsaVikHost.exe <server url, e.g. http://127.0.0.1:8900> <job> [arguments]\n"
            + "jobs: discover | home | rename <path> <new path> | copy <path> <to path> | move <path> <to path>\n"
            + "      delete <path> | metadata-upload <saved definition id> <path> | metadata-move <path> <to path>\n"
            + "      workflow-upload <saved definition id> <path> | workflow-move <path> <to path> | workflow-delete <path>\n"
            + "      record <path> | size <path> | sso [sign-in url] [hidden]";

        [STAThread]
        public static void Main(string[] args)
        {
            // The library's wait bar runs on a foreground thread, made for a host that keeps
            // running; a dialog closed before its data came leaves it running. This program hosts
            // the library for one job: it ends its process once the job has returned.
            Environment.Exit(Run(args));
        }

        static int Run(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine(USAGE);
                return 2;
            }
            Uri server = new Uri(args[0]);
            CContext ctx = new CContext();
            ctx.SRVURL = server.Scheme + "://" + server.Host;
            ctx.PORT = server.Port.ToString();
            // The host's paths are those of its WebDAV view; the library takes the server folder
            // off them again (CContext.REMOVEWSPATH).
            ctx.SRVDIR = ctx.REMOVEWSPATH;
            ctx.COOKIECNT = new System.Net.CookieContainer();
            ctx.LOGFILE = Environment.GetEnvironmentVariable("GARSAVIK_LOG");
            // The host names the server it is connected to; the dialogs show the path only then.
            ctx.SERVICENAME = server.Host;

            IWSFileOpsManager ops = new WSFileOpsManager();
            string arg2 = args.Length > 2 ? args[2] : null, arg3 = args.Length > 3 ? args[3] : null;
            int ret;
            try
            {
                switch (args[1])
                {
                    case "discover":
                        ret = new WSDiscovery().DiscoverWebService(ref ctx);
                        break;
                    case "home":
                        string home = null;
                        ret = new WSUserConfig().GetUserHomeFolder(ref ctx, ref home);
                        Console.WriteLine("home folder: " + home);
                        break;
                    case "rename": ret = ops.Rename(ref ctx, arg3, arg2); break;
                    case "copy": ret = ops.Copy(ref ctx, arg3, arg2); break;
                    case "move": ret = ops.Move(ref ctx, arg3, arg2); break;
                    case "delete": ret = ops.Delete(ref ctx, arg2); break;
                    case "metadata-upload": ret = ops.ResolveMetadataConflictOnUpload(ref ctx, long.Parse(arg2), arg3); break;
                    case "metadata-move": ret = ops.ResolveMetadataConflictOnMove(ref ctx, arg3, arg2); break;
                    case "workflow-upload": ret = ops.ResolveWorkflowConflictOnUpload(ref ctx, long.Parse(arg2), arg3); break;
                    case "workflow-move": ret = ops.ResolveWorkflowConflictOnMove(ref ctx, arg3, arg2); break;
                    case "workflow-delete": ret = ops.ResolveWorkflowConflictOnDelete(ref ctx, arg2); break;
                    case "record": ret = new WSFileOpsManager().MakeRecord(ref ctx, arg2); break;
                    case "size":
                        float size = 0;
                        int count = 0;
                        ret = ops.CalculateSizeOnURL(ref ctx, arg2, ref size, ref count);
                        Console.WriteLine("size: " + size + " KB in " + count + " documents");
                        break;
                    case "sso":
                        string cookie = null;
                        ISSOCookie sso = new SSOMgr();
                        bool show = arg3 != "hidden" && arg2 != "hidden";
                        ret = arg2 != null && arg2 != "hidden" ? sso.GetSSOCookieWithUrl(ref ctx, arg2, ref cookie, show)
                                                               : sso.GetSSOCookie(ref ctx, ref cookie, show);
                        Console.WriteLine("cookie: " + cookie);
                        break;
                    default:
                        Console.Error.WriteLine(USAGE);
                        return 2;
                }
            }
            catch (TalveRa.WSException.WSFrameworkException e)
            {
                Console.WriteLine("error: " + e.GetErrorCode() + " " + e.GetExceptionDetail());
                return 1;
            }
            Console.WriteLine("result: " + ret);
            return 0;
        }
    }
}
