// Host side of parts 017 and 045 (SharePoint connector): the host creates the Connector, connects it to a site
// (the SharePoint server stand-in, ./run.sh SharePointServer) and calls it as 016, 023 and 046 do.
using System;
using System.Collections.Generic;
using System.Linq;
using Galtarix.SharePoint.Connector;
using Galtarix.SharePoint.ConnectorInterface;

namespace CaptureHost
{
    public static partial class Program
    {
        /// <summary>Connects a new connector; "--user U --password P --domain D" may come anywhere, the rest is returned.</summary>
        static Connector SharePointConnect(ref string[] args)
        {
            var rest = new List<string>();
            string user = null, password = null, domain = null;
            for (int i = 0; i < args.Length; i++)
            {
                if (args[i] == "--user") user = args[++i];
                else if (args[i] == "--password") password = args[++i];
                else if (args[i] == "--domain") domain = args[++i];
                else rest.Add(args[i]);
            }
            args = rest.ToArray();
            var connector = new Connector();
            connector.Connect(user, password, new Uri(args[0]), domain, string.IsNullOrEmpty(user), null, null, false);
            return connector;
        }

        static Uri LibraryUrl(string site, string library) => new Uri(site.TrimEnd('/') + "/" + Uri.EscapeDataString(library));

        /// <summary>The library's fields named (display or internal name) by "name=value" arguments, with the values set.</summary>
        static List<IBackendField> SharePointValues(Connector connector, Uri libraryUrl, IEnumerable<string> pairs)
        {
            if (!pairs.Any()) return new List<IBackendField>();
            var fields = connector.GetLibrary(libraryUrl).Fields;
            return pairs.Select(p =>
            {
                var name = p.Substring(0, p.IndexOf('='));
                var field = fields.First(f => f.DisplayName == name || f.Name == name);
                field.ValueString = p.Substring(p.IndexOf('=') + 1);
                return field;
            }).ToList();
        }

        /// <summary>Runs a command; a connector exception is printed with its type as the command's answer.</summary>
        static int SharePointRun(Func<int> command)
        {
            try { return command(); }
            catch (Exception e)
            {
                Console.WriteLine(e.GetType().Name + ": " + e.Message);
                return 1;
            }
        }

        static void PrintFields(string indent, IEnumerable<IBackendField> fields)
        {
            foreach (var f in fields.Where(f => !f.IsHidden))
                Console.WriteLine(indent + f.DisplayName + " (" + f.Name + ", " + f.Type + (f.IsRequired ? ", required" : "") + ")");
        }

        [Command("sp-browse", "<site url> [--user U --password P --domain D]: 045a site, sub-sites, libraries, folders, columns")]
        static int SharePointBrowse(string[] args)
        {
            return SharePointRun(() =>
            {
                var connector = SharePointConnect(ref args);
                var site = connector.GetSite(connector.SiteURL);
                Console.WriteLine("site " + site.Name + " " + site.Path);
                foreach (var web in connector.GetSiteCollection(connector.SiteURL))
                    Console.WriteLine("  sub-site " + web.Name + " " + web.Path);
                foreach (var library in connector.GetLibraryCollection(connector.SiteURL).Where(l => !l.Hidden))
                {
                    Console.WriteLine("  library " + library.Name + " (" + ((BackendLibrary)library).BaseType + ")");
                    foreach (var folder in connector.GetFolderCollection(connector.SiteURL, library.Name, null, "100"))
                        Console.WriteLine("    folder " + folder.Name + " " + folder.Path);
                    PrintFields("    column ", connector.GetLibraryColumnCollection(connector.SiteURL, library.Name));
                }
                PrintFields("  site column ", connector.GetSiteColumnCollection(connector.SiteURL));
                return 0;
            });
        }

        [Command("sp-contenttypes", "<site url> <library>: 045b content types, their fields, allowed types of document sets")]
        static int SharePointContentTypes(string[] args)
        {
            return SharePointRun(() =>
            {
                var connector = SharePointConnect(ref args);
                var libraryUrl = LibraryUrl(args[0], args[1]);
                foreach (var type in connector.GetDocumentContentTypes(libraryUrl).Concat(connector.GetFolderContentTypes(libraryUrl)))
                {
                    var contentType = type;
                    connector.GetContentTypeFields(libraryUrl, ref contentType);
                    Console.WriteLine("content type " + contentType.Name + " " + contentType.Id + (contentType.IsDocumentSet() ? " (document set)" : ""));
                    PrintFields("  ", contentType.Fields);
                    if (contentType.IsDocumentSet())
                        foreach (var allowed in connector.GetAllowedDocumentContentTypes(libraryUrl, contentType))
                            Console.WriteLine("  allowed " + allowed.Name + " " + allowed.Id);
                }
                foreach (var type in connector.GetSiteDocumentContentTypes(connector.SiteURL).Concat(connector.GetSiteFolderContentTypes(connector.SiteURL)))
                {
                    Console.WriteLine("site content type " + type.Name + " " + type.Id);
                    if (type.IsDocumentSet())
                        foreach (var allowed in connector.GetSiteAllowedDocumentContentTypes(connector.SiteURL, type))
                            Console.WriteLine("  allowed " + allowed.Name + " " + allowed.Id);
                }
                return 0;
            });
        }

        [Command("sp-folder", "<site url> <library> <parent folder path> <name> [column=value ...]: 045c create a folder")]
        static int SharePointFolder(string[] args)
        {
            return SharePointRun(() =>
            {
                var connector = SharePointConnect(ref args);
                var libraryUrl = LibraryUrl(args[0], args[1]);
                connector.CreateFolder(libraryUrl, libraryUrl, args[2], args[3], null, SharePointValues(connector, libraryUrl, args.Skip(4)));
                var folder = connector.GetFolder(connector.SiteURL, args[1], (args[2] + "/" + args[3]).Trim('/'));
                Console.WriteLine("folder " + folder.Name + " " + folder.ContainerType + " " + folder.Path);
                return 0;
            });
        }

        [Command("sp-docset", "<site url> <library> <parent folder path> <name> <content type name> [column=value ...]: 045d create a document set")]
        static int SharePointDocumentSet(string[] args)
        {
            return SharePointRun(() =>
            {
                var connector = SharePointConnect(ref args);
                var libraryUrl = LibraryUrl(args[0], args[1]);
                var type = connector.GetFolderContentTypes(libraryUrl).First(t => t.Name == args[4]);
                connector.CreateDocumentSet(libraryUrl, libraryUrl, args[2], args[3], type.Id, SharePointValues(connector, libraryUrl, args.Skip(5)));
                var docSet = connector.GetFolder(connector.SiteURL, args[1], (args[2] + "/" + args[3]).Trim('/'));
                Console.WriteLine("document set " + docSet.Name + " " + docSet.ContainerType + " " + docSet.Path);
                return 0;
            });
        }

        [Command("sp-metadata", "<site url> <library> column=value ...: 045e turn values into SharePoint metadata")]
        static int SharePointMetadata(string[] args)
        {
            return SharePointRun(() =>
            {
                var connector = SharePointConnect(ref args);
                var libraryUrl = LibraryUrl(args[0], args[1]);
                foreach (var pair in connector.ToAttributes(SharePointValues(connector, libraryUrl, args.Skip(2))))
                    Console.WriteLine(pair.Key + " = " + pair.Value);
                return 0;
            });
        }
    }
}
