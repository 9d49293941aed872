// Stand-in for the DDC server (runs on this machine only): its web service DDCServer/Service.asmx,
// which answers as a licence server that refuses every unlock code, and a WebDAV folder
// (GET, PUT, PROPFIND) on the store.
using System;
using System.IO;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Routing;
using Microsoft.Extensions.DependencyInjection;
using SoapCore;

namespace DocumentServerStandIn
{
    [ServiceContract(Namespace = Ns)]
    public interface IDDCServer
    {
        public const string Ns = "http://tempuri.org/";

        /// <summary>A token for a valid unlock code; "" refuses the code.</summary>
        [OperationContract(Action = Ns + "Token")]
        [return: MessageParameter(Name = "TokenResult")]
        string Token(string sUnlockCode);

        /// <summary>Whether the unlock code allows the operation that follows.</summary>
        [OperationContract(Action = Ns + "TearDown")]
        [return: MessageParameter(Name = "TearDownResult")]
        bool TearDown(string UnlockCode);
    }

    /// <summary>No unlock code is valid here: no key is known to this stand-in, so every code is refused.</summary>
    public sealed class DDCServer : IDDCServer
    {
        public string Token(string sUnlockCode) => "";

        public bool TearDown(string UnlockCode) => false;

        public static void Register(IServiceCollection services) => services.AddScoped<IDDCServer, DDCServer>();

        public static void Map(WebApplication app, Store store)
        {
            ((IEndpointRouteBuilder)app).UseSoapEndpoint<IDDCServer>(o =>
            {
                o.Path = "/DDCServer/Service.asmx";
                o.CaseInsensitivePath = true;
                o.SoapSerializer = SoapSerializer.XmlSerializer;
                o.EncoderOptions = new[] { new SoapEncoderOptions { MessageVersion = MessageVersion.Soap11 } };
            });
            string root = Path.Combine(store.Root, "webdav");
            Directory.CreateDirectory(root);
            app.MapMethods("/webdav/{**path}", new[] { "GET", "PUT", "PROPFIND" }, context => WebDav(context, root));
        }

        /// <summary>STORE/webdav as a WebDAV folder: GET a file, PUT one (folders made as needed), PROPFIND either.</summary>
        static async Task WebDav(HttpContext context, string root)
        {
            string path = Path.GetFullPath(Path.Combine(root, (string)context.Request.RouteValues["path"] ?? ""));
            if (!(path + "/").StartsWith(root + "/", StringComparison.Ordinal))
            {
                context.Response.StatusCode = StatusCodes.Status403Forbidden;
                return;
            }
            bool exists = File.Exists(path) || Directory.Exists(path);
            switch (context.Request.Method)
            {
                case "PUT":
                    if (Directory.Exists(path))
                    {
                        context.Response.StatusCode = StatusCodes.Status405MethodNotAllowed;
                        return;
                    }
                    Directory.CreateDirectory(Path.GetDirectoryName(path));
                    using (var file = new FileStream(path, FileMode.Create, FileAccess.Write))
                        await context.Request.Body.CopyToAsync(file);
                    context.Response.StatusCode = exists ? StatusCodes.Status200OK : StatusCodes.Status201Created;
                    return;
                case "GET" when File.Exists(path):
                    context.Response.ContentType = "application/octet-stream";
                    await context.Response.SendFileAsync(path);
                    return;
                case "PROPFIND" when exists:
                    context.Response.StatusCode = StatusCodes.Status207MultiStatus;
                    context.Response.ContentType = "application/xml; charset=utf-8";
                    await context.Response.WriteAsync("<?xml version=\"1.0\" encoding=\"utf-8\"?><D:multistatus xmlns:D=\"DAV:\"><D:response><D:href>" +
                        System.Security.SecurityElement.Escape(context.Request.Path.Value) + "</D:href><D:propstat><D:prop><D:resourcetype>" +
                        (Directory.Exists(path) ? "<D:collection/>" : "") + "</D:resourcetype></D:prop><D:status>HTTP/1.1 200 OK</D:status></D:propstat></D:response></D:multistatus>");
                    return;
                default:
                    context.Response.StatusCode = StatusCodes.Status404NotFound;
                    return;
            }
        }
    }
}
