// Stand-in for the document server (runs on this machine only): start-up, sessions, streaming and pages.
// Usage: dotnet Server.dll PORT STOREDIR   (listens on http://127.0.0.1:PORT only)
using System;
using System.IO;
using System.Net;
using System.ServiceModel.Channels;
using System.Threading.Tasks;
using System.Xml;
using Microsoft.AspNetCore.Builder;
using Microsoft.AspNetCore.Hosting;
using Microsoft.AspNetCore.Http;
using Microsoft.AspNetCore.Routing;
using Microsoft.AspNetCore.Server.Kestrel.Core;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using SoapCore;

namespace DocumentServerStandIn
{
    /// <summary>The DDCSession cookie and the user named in a SOAP call's AuthHeader.</summary>
    public static class Sessions
    {
        public const string Cookie = "DDCSession";
        const string ItemKey = "DDCSession";

        public static Session Current(HttpContext context) => context?.Items[ItemKey] as Session;

        /// <summary>
        /// Finds the caller's session by cookie, or gives a new one (except to DDCStream.axd, which
        /// is refused without a known session), then takes UserId from a SOAP AuthHeader.
        /// </summary>
        public static async Task Middleware(HttpContext context, Func<Task> next)
        {
            var store = context.RequestServices.GetRequiredService<Store>();
            var session = store.FindSession(context.Request.Cookies[Cookie]);
            if (session == null)
            {
                if (context.Request.Path.StartsWithSegments("/DDCStream.axd", StringComparison.OrdinalIgnoreCase))
                {
                    context.Response.StatusCode = StatusCodes.Status401Unauthorized;
                    return;
                }
                session = store.NewSession();
                context.Response.Cookies.Append(Cookie, session.Id, new CookieOptions { Path = "/", HttpOnly = true });
            }
            context.Items[ItemKey] = session;

            if (HttpMethods.IsPost(context.Request.Method) &&
                context.Request.Path.Value.EndsWith(".asmx", StringComparison.OrdinalIgnoreCase))
            {
                context.Request.EnableBuffering();
                string user = await ReadHeaderUser(context.Request.Body);
                context.Request.Body.Position = 0;
                if (!string.IsNullOrEmpty(user)) store.SetUser(session, user);
            }
            await next();
        }

        /// <summary>The UserId of the envelope's AuthHeader (namespace http://tempuri.org/), or null.</summary>
        static async Task<string> ReadHeaderUser(Stream body)
        {
            var settings = new XmlReaderSettings { Async = true, DtdProcessing = DtdProcessing.Prohibit, IgnoreWhitespace = true };
            try
            {
                using (var reader = XmlReader.Create(body, settings))
                {
                    while (await reader.ReadAsync())
                    {
                        if (reader.NodeType != XmlNodeType.Element) continue;
                        if (reader.LocalName == "Body") return null; // the header comes before the body
                        if (reader.LocalName == "AuthHeader" && reader.NamespaceURI == IDornenoDirect.Ns)
                        {
                            if (reader.IsEmptyElement) return null;
                            int depth = reader.Depth;
                            while (await reader.ReadAsync() && reader.Depth > depth)
                                if (reader.NodeType == XmlNodeType.Element && reader.LocalName == "UserId" && reader.Depth == depth + 1)
                                    return (await reader.ReadElementContentAsStringAsync()).Trim();
                            return null;
                        }
                    }
                }
            }
            catch (XmlException) { }
            return null;
        }
    }

    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args.Length != 2 || !int.TryParse(args[0], out int port) || port < 1 || port > 65535)
            {
                Console.Error.WriteLine("usage: dotnet Server.dll PORT STOREDIR");
                return 2;
            }
            var store = new Store(args[1]);

            var builder = WebApplication.CreateBuilder(new WebApplicationOptions { ContentRootPath = AppContext.BaseDirectory });
            builder.Logging.ClearProviders();
            builder.Logging.AddConsole(o => o.LogToStandardErrorThreshold = LogLevel.Trace);
            builder.Logging.SetMinimumLevel(LogLevel.Warning);
            builder.WebHost.UseKestrel(o =>
            {
                o.Listen(IPAddress.Loopback, port); // 127.0.0.1 only, whatever ASPNETCORE_URLS says
                o.Limits.MaxRequestBodySize = null; // documents can be large
            });
            builder.Services.AddSingleton(store);
            builder.Services.AddHttpContextAccessor();
            builder.Services.AddSoapCore();
            builder.Services.AddScoped<IDornenoDirect, DornenoDirect>();
            DDCServer.Register(builder.Services);

            var app = builder.Build();
            app.Use((context, next) => Sessions.Middleware(context, next));
            app.UseRouting();
            ((IEndpointRouteBuilder)app).UseSoapEndpoint<IDornenoDirect>(o =>
            {
                o.Path = "/DornenoDirect.asmx";
                o.CaseInsensitivePath = true; // the client lower-cases its URL
                o.SoapSerializer = SoapSerializer.XmlSerializer;
                o.EncoderOptions = new[] { new SoapEncoderOptions { MessageVersion = MessageVersion.Soap11 } };
            });

            DDCServer.Map(app, store);
            app.MapGet("/DDCStream.axd", context => Streaming.Get(context, store));
            app.MapPost("/DDCStream.axd", context => Streaming.Post(context, store));
            app.MapGet("/download/{name}", context => Streaming.Download(context, store));
            foreach (string page in new[] { "SingleLogon.aspx", "JoinNowStartup.aspx", "JoinNowApp.aspx" })
                app.MapGet("/" + page, context =>
                {
                    context.Response.ContentType = "text/html; charset=utf-8";
                    return context.Response.WriteAsync("<html><head><title>" + page + "</title></head><body><h1>" + page +
                        "</h1><p>Stand-in page of the document server.</p></body></html>");
                });

            app.StartAsync().GetAwaiter().GetResult();
            Console.WriteLine("listening on http://127.0.0.1:" + port);
            Console.Out.Flush();
            app.WaitForShutdownAsync().GetAwaiter().GetResult();
            return 0;
        }
    }

    /// <summary>DDCStream.axd (plain bytes in and out) and the packed files under /download.</summary>
    static class Streaming
    {
        public static async Task Get(HttpContext context, Store store)
        {
            string key = context.Request.Headers["item"];
            if (!store.IsStored(key) || !File.Exists(store.BinPath(key)))
            {
                context.Response.StatusCode = StatusCodes.Status404NotFound;
                return;
            }
            context.Response.ContentType = "application/octet-stream";
            await context.Response.SendFileAsync(store.BinPath(key));
        }

        /// <summary>
        /// Writes the body into the item. The "path" header, when given, must be an upload token from
        /// StartUpload for that item; without it the item itself must be known.
        /// </summary>
        public static async Task Post(HttpContext context, Store store)
        {
            string key = context.Request.Headers["item"];
            string token = context.Request.Headers["path"];
            bool withToken = !string.IsNullOrEmpty(token);
            if (withToken ? !store.IsUpload(token, key) : store.Find(key) == null)
            {
                context.Response.StatusCode = StatusCodes.Status404NotFound;
                return;
            }
            if (!withToken) token = store.StartUpload(key);
            try
            {
                using (var part = new FileStream(store.UploadPartPath(token), FileMode.Create, FileAccess.Write))
                    await context.Request.Body.CopyToAsync(part);
                store.FinishUpload(key, token, false);
            }
            catch (Exception ex)
            {
                store.DropUpload(token);
                Console.Error.WriteLine("DDCStream.axd POST " + key + ": " + ex.Message);
                context.Response.StatusCode = StatusCodes.Status500InternalServerError;
                return;
            }
            context.Response.StatusCode = StatusCodes.Status200OK;
        }

        public static async Task Download(HttpContext context, Store store)
        {
            string name = (string)context.Request.RouteValues["name"] ?? "";
            string file = Path.Combine(store.DownloadDir, Path.GetFileName(name));
            if (!name.EndsWith(".ddz", StringComparison.OrdinalIgnoreCase) || name != Path.GetFileName(name) || !File.Exists(file))
            {
                context.Response.StatusCode = StatusCodes.Status404NotFound;
                return;
            }
            context.Response.ContentType = "application/octet-stream";
            await context.Response.SendFileAsync(file);
        }
    }
}
